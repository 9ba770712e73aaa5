' Plugs into a host through IApCabLin to show and edit the FIESTAS table in a grid. The host
' passes its ApCabLin to EstableceApCabLin and asks ObtieneContexto for a context, which opens the
' connection kept in bd. ObtienePermisos and ObtieneDataContext both read bd, so the context must
' be created before either is called. When the host raises Cargado, the new and state toolbar
' buttons are hidden.
Imports System.Windows.Controls
Imports bdParlamento
Imports norbeno.Datos
Imports zendaVex

Public Class ucFiestas
    Implements zendaVex.IApCabLin
    ''' <summary>
    ''' Assigned only in ObtieneContexto and reused by the permission lookup and the data query.
    ''' </summary>
    Dim bd As parlamentoEntities
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public ReadOnly Property NombreTablaBase() As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return "FIESTAS"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so that apCL_Cargado runs when the instance set in EstableceApCabLin
    ''' raises Cargado.
    ''' </summary>
    WithEvents apCL As ApCabLin
    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto
        bd = NuevaConexion(dcn.BasesDatos(0), CType(2, NivelLogs), "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        ' Permissions come from the fixed key "AP.ADMINISTRATIVOS", not from this table's name,
        ' and are checked for the user held in apCL.dsc.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Return "Fiestas"
    End Function

    Public ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Fiestas"
        End Get
    End Property

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' First throws if the first toolbar bar has no link with this name, and the same holds for
        ' ilEstado.
        Dim il = Aggregate it In apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks Where it.Name = "ilNuevo" Into First()
        il.IsVisible = False
        il = Aggregate it In apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks Where it.Name = "ilEstado" Into First()
        il.IsVisible = False
    End Sub

    Private Sub tvFiestas_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs)
        gc.SetCellValue(e.RowHandle, "FECHA", "")
        gc.SetCellValue(e.RowHandle, "DESCRIPCION", "")
    End Sub

    Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As System.Object Implements zendaVex.IApCabLin.ObtieneDataContext
        Try
            ' The query is deferred and runs against bd only when the grid enumerates it.
            Dim q = From f In bd.FIESTAS
                    Select f
            gc.ItemsSource = q
            apCL.Estado = EstadosCablin.Navegacion
            Return q
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
