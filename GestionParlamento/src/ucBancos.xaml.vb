' Presents the BANCOS table in an editable grid inside a host container that the control joins
' through the IApCabLin interface. The host passes itself in through EstableceApCabLin, then
' ObtieneContexto opens the entity context kept in bd. Both must happen before ObtienePermisos or
' ObtieneDataContext, which read bd and apCL. When the host raises Cargado, two toolbar buttons
' are hidden. ObtieneDataContext binds every bank row to the grid and puts the host in browsing
' state.
Imports zendaVex
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports bdParlamento
Imports System.ComponentModel
Imports norbeno.Datos
Imports System.Data
Imports System.Data.Entity
Imports System.Data.Objects
Public Class ucBancos
#Region "Cablin"

    Implements IApCabLin
    Dim bd As parlamentoEntities
    ''' <summary>
    ''' Declared WithEvents so that apCL_Cargado receives the host's Cargado event.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub
    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "BANCOS"
        End Get
    End Property


    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens the context on the first database in dcn.BasesDatos with full logging, and
        ' replaces any context opened earlier.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Completo, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are looked up under "AP.ADMINISTRATIVOS" for the host's current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return "Bancos"
    End Function

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Bancos"
        End Get
    End Property

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' First throws InvalidOperationException if the host's first bar has no link with this
        ' name.
        CType(CType(apCL.ContenedorCL.BarraBotones.Bars(0), DevExpress.Xpf.Bars.BarItemLinkHolderBase), DevExpress.Xpf.Bars.BarItemLinkHolderBase).ItemLinks.Where(function(it) it.Name="ilNuevo").First.IsVisible=false
        CType(CType(apCL.ContenedorCL.BarraBotones.Bars(0), DevExpress.Xpf.Bars.BarItemLinkHolderBase), DevExpress.Xpf.Bars.BarItemLinkHolderBase).ItemLinks.Where(function(it) it.Name="ilEstado").First.IsVisible=false
    End Sub

#End Region

#Region "Grid"

    Private Sub tvBancos_InitNewRow(sender As Object, e As InitNewRowEventArgs)
        ' New rows start with empty text fields and OBSOLETO set to False.
        gc.SetCellValue(e.RowHandle, "CODIGO", "")
        gc.SetCellValue(e.RowHandle, "NOMBRE", "")
        gc.SetCellValue(e.RowHandle, "BIC", "")
        gc.SetCellValue(e.RowHandle, "OBSOLETO", False)
    End Sub

#End Region
#Region "Datos"
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' The query has no filter, so every BANCOS row is shown; it runs when the grid enumerates
        ' it.
        Dim res = From b In bd.BANCOS
        gc.ItemsSource = res
        apCL.Estado = EstadosCablin.Navegando
        Return res
    End Function
#End Region
End Class
