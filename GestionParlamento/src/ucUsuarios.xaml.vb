' A user control that lists user records in a grid for a host that drives it through IApLineas.
' The host hands it an ApLineas object through EstableceApLin and calls ObtieneContexto, which
' opens the bd context. EstableceDataContext and ObtienePermisos both read bd, so that call must
' come first. Nuevo and Enlazar open the same ucUsuario editor; Nuevo passes no id, and Enlazar
' passes the id of the selected row.
Imports System.Windows

Public Class ucUsuarios
    Implements zendaVex.IApLineas
    Private bd As bdParlamento.parlamentoEntities
    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Usuarios"
        End Get
    End Property
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Try
            ' The query is handed both to the caller through the ByRef DataContext argument and to
            ' the grid, so both share one query object.
            Dim u = From usuario In bd.USUARIOS
            DataContext = u
            gc.ItemsSource = u
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApLineas.NombreTablaBase
        Get
            Return "USUARIOS"
        End Get
    End Property
    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo
        Dim p As New GestionParlamento.ucUsuario
        Dim Padre = CType(Window.GetWindow(Me), GestionParlamento.dxwInicio)
        ' The editor opens in the parent window's document group, and this cast needs the control
        ' to sit inside a dxwInicio window.
        Comun.AbrirUcCL(p, Padre.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub
    Private WithEvents ApLineas As zendaVex.ApLineas
    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        Me.ApLineas = ApLin
    End Sub
    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        ' Only the first database in the connection data is used.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function
    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        ' Permissions are looked up under the "AP.ADMINISTRATIVOS" key for the session's user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function
    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return Me.gc
    End Function
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Dim IdU As Integer
        ' This reads the first selected row, so at least one row must be selected.
        IdU = Me.gc.SelectedItems(0).idUsuario
        Dim p As New GestionParlamento.ucUsuario
        Dim Padre = CType(Window.GetWindow(Me), GestionParlamento.dxwInicio)
        Comun.AbrirUcCL(p, Padre.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, IdU, True)
    End Sub
    Public Function ObtieneCampoIndice() As String Implements zendaVex.IApLineas.ObtieneCampoIndice
        ' The key field named here is the column whose value Enlazar passes to the editor.
        Return "IDUSUARIO"
    End Function
End Class
