' Lists every user group, with no filter or ordering, inside the generic list host defined by
' zendaVex.IApLineas. The host calls ObtieneContexto to create the database context and
' EstableceApLin to supply its ApLineas controller before EstableceDataContext fills the grid.
' Creating or activating a row opens the ucGrupoUsuarios editor in the main window's document
' group, passing the controller's configuration and session data.
Imports bdParlamento
Imports zendaVex
Imports DevExpress.Xpf.Grid
Imports GestionParlamento.ControlesBasicos
Imports System.Windows

Public Class ucGruposUsuarios
    Implements zendaVex.IApLineas
#Region "Variables"
    ''' <summary>
    ''' Created in ObtieneContexto and needed by EstableceDataContext and ObtienePermisos.
    ''' </summary>
    Private bd As parlamentoEntities
#End Region
#Region "Propiedades"
    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Grupos Usuarios"
        End Get
    End Property
    Private WithEvents ApLineas As zendaVex.ApLineas
#End Region
#Region "Interface"
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' Deferred query over all user groups, evaluated when the grid enumerates it.
            Dim grupos = From g In bd.GRUPOSUSUARIOS
            DataContext = grupos
            gc.ItemsSource = grupos
        Catch ex As Exception : MsgBox(ex.Message)
        End Try
    End Sub
    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "GRUPOSUSUARIOS"
        End Get
    End Property
    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucGrupoUsuarios
        Dim ventana = DirectCast(Window.GetWindow(Me), dxwInicio)
        ' Nothing as the id opens the editor for a new group.
        AbrirUcCL(uc, ventana.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function
    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function
    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gc
    End Function
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Ignores Celda and Defecto and always takes the first selected row's idGrupo by late
        ' binding, so a row must be selected.
        Dim ID As Integer = gc.SelectedItems(0).idGrupo
        Dim uc As New ucGrupoUsuarios
        Dim ventana = DirectCast(Window.GetWindow(Me), dxwInicio)
        AbrirUcCL(uc, ventana.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, ID, True)
    End Sub
    Public Function ObtieneCampoIndice() As String Implements zendaVex.IApLineas.ObtieneCampoIndice
        Return "IDGRUPO"
    End Function

#End Region

End Class
