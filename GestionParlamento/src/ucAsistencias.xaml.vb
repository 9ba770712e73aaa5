' Lists attendance records in a grid and filters them by a date range and a department, inside a
' host line-editing framework reached through the IApLineas interface. The host passes its
' ApLineas object to EstableceApLin and gets an entity context from ObtieneContexto. It then calls
' EstableceDataContext, which sets up today's date range and the department list and runs the
' first query. After that, every change to either date editor or to the department combo runs the
' same query again on the UI thread. The context held in bd is shared by the query, the permission
' lookup and the department list, and its connection is closed on unload.
Imports System.Windows
Imports System.Windows.Controls
Imports bdParlamento
Imports DevExpress.Xpf.Grid
Imports zendaVex
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Layout.Core
Imports System.Data.Objects
Imports norbeno.Datos
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Buttons
Imports DevExpress.Xpf.Editors.ComboBox

Public Class ucAsistencias
    Implements IApLineas
    Private bd As parlamentoEntities

#Region "Datos propios de la clase"
    ''' <summary>
    ''' Declared WithEvents so the Cargado and Enlazar handlers below attach; they can fire only
    ''' after EstableceApLin has assigned it.
    ''' </summary>
    Dim WithEvents ApLineas As ApLineas
#End Region

#Region "Constructores"
#End Region

#Region "Propiedades públicas implementadas de interfaces"
    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Asistencias"
        End Get
    End Property


#End Region

#Region "Eventos del ApLineas"
    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado

        ' Hides the container's new button once the host has loaded; the interface's Nuevo method
        ' stays callable.
        ApLineas.ContenedorL.btNuevo.IsVisible = False


    End Sub

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' The field name is lowercased so the column match ignores case; only the idasistencia
        ' column opens a detail view.
        Dim campo = Celda.Column.FieldName.ToLower
        Select Case campo
            Case "idasistencia"

                Dim id = DirectCast(Celda.RowData.Row, bdParlamento.ASISTENCIAS).IDASISTENCIA
                Dim uc As New GestionParlamento.ucAsistencia
                ' Opens the detail control for this row's id in the document group of the hosting
                ' window, which must be a dxwInicio for the cast to succeed.
                Comun.AbrirUcCL(uc, DirectCast(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
        End Select
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' ObtieneRegistrosAsync is Async Sub, so its exceptions do not reach this Try; it shows
            ' them itself.
            ObtieneRegistrosAsync(BackGround)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "ASISTENCIAS"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        ' Prefills IDPERSONA from the selected row; with no row selected the ?. operator gives
        ' Nothing. Passing Nothing as the id opens the detail control for a new record.
        Dim uc As New GestionParlamento.ucAsistencia With {.IDPERSONA = CType(gcAsistencias.CurrentItem, bdParlamento.ASISTENCIAS)?.IDPERSONA}
        Comun.AbrirUcCL(uc, DirectCast(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcAsistencias
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub


    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Replaces bd with a new context on the first database in the connection data;
        ' EstableceDataContext and ObtienePermisos both read bd, so this must run first.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function


    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Permissions are looked up under the fixed key AP.ADMINISTRATIVOS for the current user.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
    End Function


    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDASISTENCIA"
    End Function
#End Region

#Region "Eventos UserControl"
    Private Sub uc_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

        Try
            ' Errors here are ignored, including the case where bd was never created.
            bd.Connection.Close()
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Rutinas Generales"


    ''' <summary>
    ''' Stays False until the first load, so ObtieneRegistros returns an empty list while
    ''' ObtieneRegistrosAsync is still setting the editors and raising their change events.
    ''' </summary>
    Dim datacontextestablecido As Boolean

    ''' <summary>
    ''' Each filter is optional: an empty date drops that bound, and a department of 0 or less means
    ''' all departments. Both bounds are inclusive, so 00:00:00 to 23:59:59 on one day covers that
    ''' whole day.
    ''' </summary>
    Private Function ObtieneRegistros(Background As Boolean, FechaInicial As Nullable(Of DateTime), FechaFinal As Nullable(Of DateTime), Departamento As Integer) As List(Of bdParlamento.ASISTENCIAS)
        Try

            If Not Background Then
                ' The splash screen is used only for foreground loads; background loads run on a
                ' worker thread through Task.Run.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Obteniendo asistencias...")
            End If

            Dim registros As New List(Of bdParlamento.ASISTENCIAS)
            If datacontextestablecido Then
                Dim sql As IQueryable(Of bdParlamento.ASISTENCIAS) = bd.ASISTENCIAS
                If FechaInicial.HasValue Then
                    sql = sql.Where(Function(p) p.FECHAOCURRENCIA >= FechaInicial)
                End If
                If FechaFinal.HasValue Then
                    sql = sql.Where(Function(p) p.FECHAOCURRENCIA <= FechaFinal)
                End If
                If Departamento > 0 Then
                    sql = sql.Where(Function(x) x.PERSONAS.IDDEPARTAMENTO = Departamento)
                End If
                ' The Where clauses only narrow a deferred query, which runs against the database
                ' here.
                registros = sql.ToList
            End If

            Return registros
        Catch ex1 As InvalidOperationException

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not Background AndAlso DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Function

#End Region

    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        ' EditValue is an Object; an empty editor converts to Nothing, which drops that bound.
        Dim fechainicial As Nullable(Of Date) = teFechaInicial.EditValue
        Dim fechafinal As Nullable(Of Date) = teFechaFinal.EditValue
        Dim dpto As Integer = cbDepartamento.EditValue
        gcAsistencias.ItemsSource = ObtieneRegistros(False, fechainicial, fechafinal, dpto)
        Me.DataContext = gcAsistencias.ItemsSource
    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        Dim fechainicial As Nullable(Of Date) = teFechaInicial.EditValue
        Dim fechafinal As Nullable(Of Date) = teFechaFinal.EditValue
        Dim dpto As Integer = cbDepartamento.EditValue
        gcAsistencias.ItemsSource = ObtieneRegistros(False, fechainicial, fechafinal, dpto)
        Me.DataContext = gcAsistencias.ItemsSource
    End Sub

    Private Sub cbDepartamento_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles cbDepartamento.EditValueChanged
        Dim fechainicial As Nullable(Of Date) = teFechaInicial.EditValue
        Dim fechafinal As Nullable(Of Date) = teFechaFinal.EditValue
        Dim dpto As Integer = cbDepartamento.EditValue
        gcAsistencias.ItemsSource = ObtieneRegistros(False, fechainicial, fechafinal, dpto)
        Me.DataContext = gcAsistencias.ItemsSource
    End Sub

    Private Async Sub ObtieneRegistrosAsync(Background As Boolean)
        Try
            If Not datacontextestablecido Then
                ' Runs only on the first call and sets the default range to today, from 00:00:00
                ' to 23:59:59.
                teFechaInicial.EditValue = New DateTime(Now.Year, Now.Month, Now.Day, 0, 0, 0)
                teFechaFinal.EditValue = New DateTime(Now.Year, Now.Month, Now.Day, 23, 59, 59)
            End If
            cbDepartamento.ItemsSource = Utilidades.ObtieneDepartamentos(bd, True)
            ' Resets the department to 0 (all) on every call. This raises
            ' cbDepartamento_EditValueChanged, which queries nothing on the first call because the
            ' flag is still False.
            cbDepartamento.EditValue = 0
            datacontextestablecido = True


            ' The editor values are copied into locals because WPF controls cannot be read from
            ' the Task.Run worker thread.
            Dim FechaInicial As Nullable(Of Date) = teFechaInicial.EditValue
            Dim FechaFinal As Nullable(Of Date) = teFechaFinal.EditValue
            Dim Departamento As Integer = cbDepartamento.EditValue
            Dim registros As New List(Of bdParlamento.ASISTENCIAS)
            If Background Then
                ' The host container is disabled during a background load; Finally re-enables it
                ' whether the load succeeds or fails.
                ApLineas.ContenedorL.IsEnabled = False
                Await Task.Run(Sub() registros = ObtieneRegistros(Background, FechaInicial, FechaFinal, Departamento))
            Else
                registros = ObtieneRegistros(Background, FechaInicial, FechaFinal, Departamento)
            End If

            ' Like the change handlers, this sets the same list as both DataContext and grid
            ' source.
            Me.DataContext = registros
            gcAsistencias.ItemsSource = registros
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ApLineas.ContenedorL.IsEnabled = True
        End Try
    End Sub

End Class
