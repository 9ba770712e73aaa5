' Shows every VALORESNOMINA row in the grid gc as the list part of an ApLineas screen, and opens
' ucValorNomina to create or edit one record. The host passes its ApLineas through EstableceApLin
' and calls ObtieneContexto before EstableceDataContext, since loading reads the bd context that
' call creates. Loading runs either on a worker thread with the list container disabled or on the
' UI thread behind a splash screen, and both paths bind the result to the grid. Nuevo and Enlazar
' open the editor in the main window's document group and differ only in the key they pass.
Imports System.ComponentModel
Imports System.Data.Objects
Imports System.Windows
Imports System.Windows.Controls
Imports bdParlamento
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.Model
Imports zendaVex
Imports zendaVex.Utilidades

Public Class ucValoresNomina
    Implements IApLineas

    Private bd As parlamentoEntities

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Valores Nómina"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' The DataContext argument is not used, because the rows always come from the whole
            ' table.
            Me.ObtieneRegistrosAsync(BackGround)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Function ObtieneRegistros() As List(Of VALORESNOMINA)
        Try
            ' Reads the whole table with no filter. An InvalidOperationException is swallowed and
            ' the function returns Nothing, while any other error is shown first and also returns
            ' Nothing.
            Dim registros = (From c In bd.VALORESNOMINA Select c).ToList()

            Return registros
        Catch exVO As InvalidOperationException
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "VALORESNOMINA"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucValorNomina
        ' DirectCast requires the hosting window to be a dxwInicio, whose grupodoc receives the
        ' editor tab.
        Dim dx = DirectCast(Window.GetWindow(Me), dxwInicio)
        ' Passes Nothing as the key where Enlazar passes the selected IDVALNOMINA.
        Comun.AbrirUcCL(uc, dx.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing)
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        Me.ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return Me.gc
    End Function

    Private WithEvents ApLineas As ApLineas

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Only the first selected row is used, and its IDVALNOMINA is read late-bound.
        Dim idvalnomina As Integer = Me.gc.SelectedItems(0).IDVALNOMINA
        Dim uc As New ucValorNomina
        Dim dx = DirectCast(Window.GetWindow(Me), dxwInicio)
        Comun.AbrirUcCL(uc, dx.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idvalnomina)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDVALNOMINA"
    End Function


    Private Async Sub ObtieneRegistrosAsync(Background As Boolean)
        Dim lst As New List(Of VALORESNOMINA)
        Try
            If Background Then
                ' The container stays disabled until the Finally block re-enables it, which blocks
                ' input while the query runs off the UI thread.
                ApLineas.ContenedorL.IsEnabled = False
                ' The lambda assigns lst on the worker thread, and once the Await returns the list
                ' is ready for binding.
                Await Task.Run(Sub() lst = ObtieneRegistros())
            Else
                ' A splash that is already open is reused, and only its message changes.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Obteniendo valores nóminas...")
                lst = ObtieneRegistros()
            End If

            ' The grid's DataContext and ItemsSource get the same list, so a Nothing result leaves
            ' the grid with no rows.
            gc.DataContext = lst
            gc.ItemsSource = lst
        Finally
            ' This runs on both paths, so the splash closes and the container is re-enabled even
            ' when loading throws.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ApLineas.ContenedorL.IsEnabled = True
        End Try
    End Sub
End Class
