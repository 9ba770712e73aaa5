' Shows every patronal contribution account row in the grid gc and opens a detail control to
' create or edit one, acting as a line-list page driven by a zendaVex.ApLineas host. The host must
' first hand over its ApLineas through EstableceApLin and create the context through
' ObtieneContexto, because loading, permissions and the open calls all read ApLineas or bd.
' EstableceDataContext starts the load, which either runs the query on a worker thread with the
' container disabled or runs it inline behind a splash screen. Both Nuevo and the Enlazar handler
' open ucCuentaCotizacionPatronal through Comun.AbrirUcCL, passing Nothing for a new record or the
' selected row's id for an existing one.
Imports System.Windows
Imports System.Windows.Controls
Imports bdParlamento
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports zendaVex

Public Class ucCuentasCotizacionPatronal
    Implements zendaVex.IApLineas
    Private bd As parlamentoEntities
    Private WithEvents ApLineas As zendaVex.ApLineas

    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Cuentas Cotizacion Patronal"
        End Get
    End Property

    ''' <summary>
    ''' Any exception thrown after the first Await inside ObtieneRegistrosAsync is not caught by
    ''' this Try, because an Async Sub returns at its first Await.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Try
            ObtieneRegistrosAsync(BackGround)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the query raises InvalidOperationException, with no message shown, and
    ''' also returns Nothing after showing the message for any other exception, so the grid is then
    ''' bound to Nothing.
    ''' </summary>
    Private Function ObtieneRegistros() As List(Of CUENTASCOTIZACIONPATRONAL)
        Try
            Dim ccps = (From c In bd.CUENTASCOTIZACIONPATRONAL
                      Select c).ToList
            Return ccps
        Catch ex As InvalidOperationException
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function


    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApLineas.NombreTablaBase
        Get
            Return "CUENTASCOTIZACIONPATRONAL"
        End Get
    End Property

    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo
        Dim CL As New ucCuentaCotizacionPatronal
        Dim vp As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(CL, vp.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        Me.ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        ' Replaces bd on every call, so later queries and permission checks use the context
        ' created most recently.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements zendaVex.IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Me.ApLineas.dsc.IdUsuario)
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return Me.gc
    End Function

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Needs at least one selected row and reads the id late-bound, so a missing property or an
        ' empty selection throws here.
        Dim idCuenta As Integer = CInt(Me.gc.SelectedItems(0).idCuentaCotizacionPatronal)
        Dim CL As New ucCuentaCotizacionPatronal
        Dim vp As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(CL, vp.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idCuenta, True)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements zendaVex.IApLineas.ObtieneCampoIndice
        Return "IDCUENTACOTIZACIONPATRONAL"
    End Function

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Async Sub ObtieneRegistrosAsync(Background As Boolean)
        Try
            Dim ccps As New List(Of CUENTASCOTIZACIONPATRONAL)
            If Background Then
                ' The container stays disabled while the worker thread queries, and the Finally
                ' re-enables it whichever path ran.
                ApLineas.ContenedorL.IsEnabled = False
                Await Task.Run(Sub() ccps = ObtieneRegistros())
            Else
                ' Reuses a splash that is already open rather than stacking a second one, and the
                ' Finally closes it.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Obteniendo cuentas cotización patronal...")
                ccps = ObtieneRegistros()
            End If
            ' Both assignments run back on the caller's context after the Await, so the grid is
            ' touched only from the UI thread.
            gc.DataContext = ccps
            gc.ItemsSource = ccps
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ApLineas.ContenedorL.IsEnabled = True
        End Try
    End Sub

End Class
