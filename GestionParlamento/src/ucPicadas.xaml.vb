' Shows a grid of PICADAS rows filtered by a start date, an end date and a department, hosted by a
' zendaVex.ApLineas through the IApLineas interface. The host must call EstableceApLin and
' ObtieneContexto first, because loading, permissions and row opening all use ApLineas and the bd
' context. EstableceDataContext starts the first load, which sets the default filters and can run
' the query on a worker thread. After that, any change to the three filter editors re-queries on
' the UI thread and rebinds the grid. Opening or creating a punch entry is delegated to a ucPicada
' tab.
Imports bdParlamento
Imports System.Data.Objects
Imports zendaVex


Public Class ucPicadas : Implements IApLineas

    ''' <summary>
    ''' Created in ObtieneContexto and used for every query and permission lookup; its connection is
    ''' closed when the control unloads.
    ''' </summary>
    Private bd As parlamentoEntities

    ''' <summary>
    ''' Declared WithEvents so the Cargado and Enlazar handlers attach when EstableceApLin assigns
    ''' the host.
    ''' </summary>
    Private WithEvents ApLineas As zendaVex.ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Picadas"
        End Get
    End Property

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado

    End Sub

    ''' <summary>
    ''' Only the IDPICADA column reacts. It opens a ucPicada tab for that row's id, passing on the
    ''' host's configuration, connection and session data.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Dim nColumn As String = Celda.Column.FieldName.ToLower
        Select Case nColumn
            Case "idpicada"
                ' Assumes the grid rows are PICADAS instances.
                Dim idPicada As Integer = CType(Celda.RowData.Row, PICADAS).IDPICADA
                Dim newuc = New ucPicada
                ' The window hosting this control must be a dxwInicio, because its grupodoc is
                ' where the new tab is placed.
                Dim win As dxwInicio = System.Windows.Window.GetWindow(Me)
                AbrirUcCL(newuc, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idPicada, True)

        End Select

    End Sub

    '_____________________________________________________________________________________________
    ' Interface IApLineas

    Private datacontextestablecido As Boolean

    ''' <summary>
    ''' Returns as soon as the asynchronous load reaches its first Await.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ObtieneRegistrosAsync(BackGround)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty list until datacontextestablecido is set. This means the EditValueChanged
    ''' events raised while ObtieneRegistrosAsync fills in the default filters run no query.
    ''' </summary>
    Private Function ObtieneRegistros(Background As Boolean, FechaInicial As Date?, FechaFinal As Date?, Departamento As Integer) As List(Of PICADAS)

        Try
            If Not Background Then
                ' A splash that is already open is reused rather than shown twice.
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)(StartupLocation:=System.Windows.WindowStartupLocation.CenterScreen)
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Obteniendo picadas...")
            End If
            Dim l As New List(Of PICADAS)
            If datacontextestablecido Then
                l = RegistrosControlHorario.ObtienePicadas(bd, FechaInicial, FechaFinal, Departamento)
            End If
            Return l
        Catch cex As InvalidOperationException

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' In a background call the splash is left for the caller to manage.
            If Not Background Then If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Function

    Private Async Sub ObtieneRegistrosAsync(Background As Boolean)
        Try
            ' Defaults are applied only on the first load, covering the current day from 00:00:00
            ' to 23:59:59. Later reloads keep the user's range.
            If Not datacontextestablecido Then
                teFechaInicial.EditValue = New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0)
                teFechaFinal.EditValue = New Date(Now.Year, Now.Month, Now.Day, 23, 59, 59)
            End If
            ' The department list is reloaded on every call, and the selection returns to 0.
            cbDepartamento.ItemsSource = bdParlamento.Utilidades.ObtieneDepartamentos(bd, True)
            cbDepartamento.EditValue = 0
            ' Set before the filter values are read, so the query below actually runs.
            datacontextestablecido = True
            ' Filter values are copied on the UI thread because the Task.Run worker must not touch
            ' the editors.
            Dim f1 As Date? = teFechaInicial.EditValue
            Dim f2 As Date? = teFechaFinal.EditValue
            Dim iddepartamento As Integer = cbDepartamento.EditValue
            Dim l As New List(Of PICADAS)
            If Background Then
                ' The grid container stays disabled while the worker queries, and the Finally
                ' block re-enables it.
                ApLineas.ContenedorL.IsEnabled = False
                Await Task.Run(Sub() l = ObtieneRegistros(Background, f1, f2, iddepartamento))
            Else
                l = ObtieneRegistros(Background, f1, f2, iddepartamento)
            End If
            gcPicadas.DataContext = l
            gcPicadas.ItemsSource = l
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Runs on every path, so the splash is closed and the container enabled even after an
            ' error.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            ApLineas.ContenedorL.IsEnabled = True
        End Try
    End Sub

    ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "PICADAS"
        End Get
    End Property

    Sub Nuevo() Implements IApLineas.Nuevo

        ' With no focused row, the null-conditional access leaves IDPERSONA as Nothing.
        Dim newuc = New ucPicada With {.IDPERSONA = CType(gcPicadas.CurrentItem, PICADAS)?.IDPERSONA}
        Dim win As dxwInicio = System.Windows.Window.GetWindow(Me)
        ' Passing Nothing instead of an id opens the entry tab empty, for a new entry of the
        ' focused row's person.
        AbrirUcCL(newuc, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)

    End Sub

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcPicadas
    End Function

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApLineas.ObtienePermisos

        ' Permissions come from the "AP.ADMINISTRATIVOS" entry for the session user, with deleting
        ' then always disabled here.
        Dim p = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
        p.Eliminar = False
        Return p

    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDPICADA"
    End Function

    Private Sub uc_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        Try
            bd.Connection.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Re-queries synchronously with all three current filter values and rebinds both the grid and
    ''' this control's DataContext. The two handlers below do the same.
    ''' </summary>
    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged

        Dim f1 As Date? = teFechaInicial.EditValue
        Dim f2 As Date? = teFechaFinal.EditValue
        Dim iddepartamento As Integer = cbDepartamento.EditValue
        gcPicadas.ItemsSource = ObtieneRegistros(False, f1, f2, iddepartamento)
        Me.DataContext = gcPicadas.ItemsSource

    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        Dim f1 As Date? = teFechaInicial.EditValue
        Dim f2 As Date? = teFechaFinal.EditValue
        Dim iddepartamento As Integer = cbDepartamento.EditValue
        gcPicadas.ItemsSource = ObtieneRegistros(False, f1, f2, iddepartamento)
        Me.DataContext = gcPicadas.ItemsSource
    End Sub

    Private Sub cbDepartamento_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbDepartamento.EditValueChanged
        Dim f1 As Date? = teFechaInicial.EditValue
        Dim f2 As Date? = teFechaFinal.EditValue
        Dim iddepartamento As Integer = cbDepartamento.EditValue
        gcPicadas.ItemsSource = ObtieneRegistros(False, f1, f2, iddepartamento)
        Me.DataContext = gcPicadas.ItemsSource
    End Sub

End Class
