' Adapts a payroll editing screen to the zendaVex.ApCabLin header/line host through IApCabLin,
' supplying fixed table metadata, a title, a tab caption, a data context and permissions. The host
' first hands itself over through EstableceApCabLin. ObtieneContexto then creates the shared bd
' context, which ObtienePermisos reads, so both calls must come before permissions are requested.
' When the host raises Cargado, the control hooks new-row handlers onto the incidence and
' other-retribution lists. For a settlement it also hides two grids, and _EsLiquidacion drives
' both that and the title.
Imports bdParlamento
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.RichEdit
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports zendaVex

Partial Public Class ucNomina
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin
#Region "Declaraciones"
    Private bd As parlamentoEntities

    ''' <summary>
    ''' Chosen from _EsLiquidacion alone, and the setter discards assigned values, as do the setters
    ''' of CampoIndice and NombreTablaBase.
    ''' </summary>
    Property Titulo As String Implements IApCabLin.Titulo
        Get

            If _EsLiquidacion Then
                Return "Liquidación"
            Else
                Return "Nómina"
            End If
        End Get
        Set(value As String)

        End Set
    End Property
    Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDNOMINAS"
        End Get
        Set(value As String)

        End Set
    End Property

    Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "NOMINAS"
        End Get
        Set(value As String)

        End Set
    End Property

    Private WithEvents apCL As zendaVex.ApCabLin
    Private blnc As BindingList(Of NOMINATRABAJADORCABECERA)
    Private bli As BindingList(Of INCIDENCIAS)
    Private blo As BindingList(Of OTRASRETRIBUCIONES)

    Private _EsLiquidacion As Boolean

#End Region
#Region "Inicialización"
    Public Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto
        ' Opens the first database listed in the connection data and keeps the context in bd,
        ' where ObtienePermisos later reads it.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.SoloLectura, "", "")
        ObtieneContexto = bd
    End Function
    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        ' Needs apCL already set by EstableceApCabLin and bd already created by ObtieneContexto,
        ' since it reads the user id from apCL and queries through bd.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.NOMINA", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim Nomina As NOMINAS
        ' The host's DataContext must hold a NOMINAS record, or this conversion fails.
        Nomina = apCL.DataContext
        Return Nomina.DESCRIPCION
    End Function

#End Region
#Region "Eventos"

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' bli and blo must already hold lists when Cargado fires, and each firing adds one more
        ' subscription to each list.
        AddHandler bli.AddingNew, AddressOf IncidenciasAddingNew
        AddHandler blo.AddingNew, AddressOf OtraRetribucionAddingNew
        If _EsLiquidacion Then
            ' Hidden keeps the grids' layout space, whereas Collapsed would let the remaining
            ' content reflow.
            gcOtrasRetribuciones.Visibility = Visibility.Hidden
            gcEnfermedades.Visibility = Visibility.Hidden
        End If

    End Sub
#End Region

End Class
