' Shows DECLARACIONESDEVENGOS records in the grid gc and implements IApLineas for a host ApLineas
' object. The host must call ObtieneContexto, which sets bd, and EstableceApLin before
' EstableceDataContext, because loading uses both. Records load on a background task while the
' host container is disabled, or on the UI thread behind a splash screen. Creating and editing
' both open ucDeclaracionDevengos through AbrirUcCL.
Imports bdParlamento
Imports zendaVex
Imports System.Data.Objects
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports System.Data.Entity


Public Class ucDeclaracionesDevengos
    Implements zendaVex.IApLineas
    Private bd As bdParlamento.parlamentoEntities

    Public ReadOnly Property Titulo() As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Declaraciones Devengos"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Try
            ' This call starts an Async Sub without awaiting it, so this method returns before the
            ' rows arrive.
            ObtieneRegistrosAsync(BackGround)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Function ObtieneRegistros() As List(Of DECLARACIONESDEVENGOS)
        Try
            ' Sorts by AÑO descending, then MES ascending: rows (4,3), (5,2), (5,1) come out as
            ' (5,1), (5,2), (4,3).
            Dim lRegistros = (From c In bd.DECLARACIONESDEVENGOS.OrderByDescending(Function(x) x.AÑO).ThenBy(Function(x) x.MES)).ToList
            Return lRegistros
        Catch ex As InvalidOperationException

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Async Sub ObtieneRegistrosAsync(Background As Boolean)
        Try
            Dim lRegistros As New List(Of DECLARACIONESDEVENGOS)
            If Background Then
                ApLineas.ContenedorL.IsEnabled = False
                ' The query runs on a thread-pool thread and assigns the captured lRegistros. The
                ' grid is set only after the await resumes.
                Await Task.Run(Sub() lRegistros = ObtieneRegistros())
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Obteniendo declaraciones devengos...")
                lRegistros = ObtieneRegistros()
            End If
            gc.DataContext = lRegistros
            gc.ItemsSource = lRegistros
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ApLineas.ContenedorL.IsEnabled = True
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase() As String Implements zendaVex.IApLineas.NombreTablaBase
        Get
            Return "DECLARACIONES"
        End Get
    End Property

    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo
        Dim uc As New ucDeclaracionDevengos
        Dim wPadre = CType(Window.GetWindow(Me), dxwInicio)
        ' Passes Nothing where the Enlazar handler passes the current row's IDDECLARACION.
        AbrirUcCL(uc, wPadre.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub
    Private WithEvents ApLineas As zendaVex.ApLineas
    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        ' Replaces bd with a context on the first database of dcn. Later loads and permission
        ' checks use it.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), 2, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.GESTIONECONOMICA", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' This needs a current row. With none, the cast yields Nothing and reading IDDECLARACION
        ' throws.
        Dim idNota As Integer = CType(gc.CurrentItem, DECLARACIONESDEVENGOS).IDDECLARACION
        Dim uc As New ucDeclaracionDevengos
        Dim wPadre As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
        AbrirUcCL(uc, wPadre.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idNota, True)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDDECLARACION"
    End Function
End Class
