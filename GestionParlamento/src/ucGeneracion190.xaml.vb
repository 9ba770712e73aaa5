' Hosts a "Modelo 190" generation screen inside the ApCabLin header/lines framework, which drives
' it through the IApCabLin members. The host first obtains the entity context through
' ObtieneContexto, and ObtienePermisos later reads that context. When loading ends, the editing
' buttons are hidden and the year defaults to the current one. The only action offered is number
' 1, which runs Genera190 with the year typed in teAño.
Imports System.Data.Entity
Imports zendaVex
Imports bdParlamento
Imports norbeno.Datos
Imports System.Data.Objects
Imports DevExpress.Xpf.Editors
Imports System.Data.OleDb
Imports DevExpress.Xpf.Spreadsheet
Imports tsExcel
Imports DevExpress.Data.Filtering
Imports DevExpress.Doc
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports
Imports System.Data.SqlClient
Imports ListadosParlamento
Imports DevExpress.XtraReports.UI
Imports norbeno
Imports DevExpress.Xpf.Grid
Imports DevExpress.Drawing.Internal.Fonts

Partial Public Class ucGeneracion190
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


    ''' <summary>
    ''' Entity context created by ObtieneContexto; ObtienePermisos depends on it, so the host must
    ''' ask for the context before asking for permissions.
    ''' </summary>
    Private bd As parlamentoEntities

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Generación 190"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property
    Private WithEvents apCL As ApCabLin
    Dim ObtieneDataContextEstablecido As Boolean

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens the connection on the first database listed in the client connection data only,
        ' with detailed logging.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Detallado, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are looked up under the "AP.GESTIONECONOMICA" key for the user held in the
        ' host's connection data.
        Return Comun.ObtienePermisos(bd, "AP.GESTIONECONOMICA", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return "Generar Modelo 190"
    End Function

    ''' <summary>
    ''' No record is created, saved or deleted here, so save, delete, new and state are hidden.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False
        teAño.EditValue = Now.Year
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    ' Action 1 is the only one registered in EstableceOrigenDatosAuxiliares; the
                    ' editor value is converted to an integer year.
                    Genera190(CInt(teAño.EditValue))
                Catch ex As Exception

                End Try
        End Select
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim accs As New List(Of Accion)
        accs.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERACIÓN MODELO 190"})

        apCL.ContenedorCL.cbAcciones.ItemsSource = accs
        ' Preselects the single action so the user can run it straight away.
        apCL.ContenedorCL.beAcciones.EditValue = accs.First.idAccion
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' No record is bound to this screen, so refreshing is switched off and no data context is
        ' returned.
        apCL.DeshabilitarRefresco = True
        Return Nothing
    End Function


    Private Sub teAño_Validate(sender As Object, e As ValidationEventArgs)
        ' Both bounds are inclusive: 2015 and 2099 pass, while 2014 and 2100 are rejected.
        If CInt(e.Value) < 2015 Or CInt(e.Value) > 2099 Then
            e.IsValid = False
        Else
            e.IsValid = True
        End If
    End Sub
End Class
