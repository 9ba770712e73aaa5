' Shows every row of the SESIONES table in the grid gc and lets the zendaVex host drive the screen
' through IApLineas. The host must call ObtieneContexto first, because it sets bd, which
' EstableceDataContext and ObtienePermisos read. EstableceApLin must run before Nuevo,
' ObtienePermisos or a double-click, since they read settings from ApLineas. Nuevo and Enlazar
' both open a ucSesion editor in the main window's document group. Nuevo passes Nothing as the
' session, and Enlazar passes the IDSESION of the current row.
Imports System.Data.Objects
Imports bdParlamento
Imports DevExpress.Xpf.Grid
Imports zendaVex

Public Class ucSesiones
    Implements IApLineas

    Private bd As parlamentoEntities

    'Inicio<IApLineas>-------------------------------------------------------------------------------------------------
    Private WithEvents ApLineas As zendaVex.ApLineas

#Region "Properties"
    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Sesiones Parlamentarias"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The same list becomes both the caller's DataContext and the grid source. On failure a
    ''' message box shows the error and neither is set.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Try
            Dim Datos = bd.SESIONES.ToList()

            DataContext = Datos
            gc.ItemsSource = Datos
        Catch exc As Exception
            MsgBox(exc.Message)
        End Try

    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApLineas.NombreTablaBase
        Get
            Return "SESIONES"
        End Get
    End Property

    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo
        Dim nv As New ucSesion
        ' The host window must be a dxwInicio. Passing Nothing here, where Enlazar passes an id,
        ' opens the editor on a new session.
        Comun.AbrirUcCL(nv, DirectCast(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing,
                ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        Me.ApLineas = ApLin
    End Sub

    ''' <summary>
    ''' Opens a new context on the connection's first database and keeps it in bd, replacing any
    ''' earlier one.
    ''' </summary>
    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Debug, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        ' Looks up permissions under the fixed key "AP.ADMINISTRATIVOS" for the session user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' The current grid item must be a SESIONES entity, and its key picks the session the
        ' editor loads.
        Dim idsesion = DirectCast(gc.CurrentItem, SESIONES).IDSESION
        Dim nv As New ucSesion

        Comun.AbrirUcCL(nv, DirectCast(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing,
                ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idsesion, True)
    End Sub

    Public Sub New()
        InitializeComponent()

    End Sub

    'Fin----------------------------------------------------------------------------------------------------------------

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDSESION"
    End Function

End Class
