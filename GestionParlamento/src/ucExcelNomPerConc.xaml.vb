Imports System.Windows
Imports bdParlamento
Imports zendaVex

Public Class ucExcelNomPerConc
    Implements IApLineas
    ''' <summary>
    ''' Database context for this screen. It stays Nothing until ObtieneContexto assigns it; the
    ''' permission lookup, the loading of both grids and the Excel generation all read it
    ''' afterwards.
    ''' </summary>
    Dim bd As parlamentoEntities

#Region "Implementación Interfaz IApLineas"
    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            ' The same ENUMERACIONES table also supplies the staff-type list that
            ' EstableceDataContext builds.
            Return "ENUMERACIONES"
        End Get
    End Property

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' EstableceDataContext and ObtienePermisos use bd, so this must run before them.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDENUMERACION"
    End Function

    ''' <summary>
    ''' Left empty because ObtienePermisos turns off new records.
    ''' </summary>
    Public Sub Nuevo() Implements IApLineas.Nuevo
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ' Assigning the WithEvents field hooks up the Cargado and EjecutarAccion handlers below.
        ' ObtienePermisos and EstableceDataContext both read apLineas, so this must run before
        ' them.
        apLineas = ApLin
    End Sub

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim Permisos As Permisos
        ' New and delete are switched off because this screen only exports.
        Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        Permisos.Eliminar = False
        Permisos.Nuevos = False
        Return Permisos
    End Function
#End Region

    Private WithEvents apLineas As ApLineas

    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        ' These selection buttons are hidden on this screen.
        apLineas.ContenedorL.btSeleccionar.IsVisible = False
        apLineas.ContenedorL.btInvertir.IsVisible = False
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Dim lAcciones As New List(Of Accion)
        ' Id 1 is the only action offered, and it is the id that apLineas_EjecutarAccion matches
        ' to start generation. The line below preselects it.
        lAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR EXCEL CON LAS DISTINTAS PERSONAS Y CONCEPTOS"})
        apLineas.ContenedorL.cbAcciones.ItemsSource = lAcciones
        apLineas.ContenedorL.beAcciones.EditValue = lAcciones.First.idAccion

        Dim ltipo As New List(Of TipoPersonal)
        ' Only enumerations in the "TIPPER" group are loaded. ToList runs the query once, and each
        ' row becomes a TipoPersonal holding its id and description for the type grid.
        For Each Elemento In (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList
            Dim opt As New TipoPersonal With {.id = Elemento.IDENUMERACION, .Tipo = Elemento.DESCRIPCION}
            ltipo.Add(opt)
        Next

        gcTipo.ItemsSource = ltipo

        ' Payrolls are sorted by year descending, then month and type ascending. For example,
        ' every 2023 row comes before any 2022 row, and within one year month 1 comes before month
        ' 2.
        gcNominas.ItemsSource = ((From n In bd.NOMINAS Order By n.AÑO Descending, n.MES, n.IDTIPO)).ToList
    End Sub

    Private ElementosSeleccionados As New SelectionHelper(Of Integer)()

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Generacion EXCEL"
        End Get
    End Property

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcNominas
    End Function

    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        ' Any id other than 1 does nothing.
        Select Case idAccion
            Case 1
                GenerarFicheros()
        End Select
    End Sub

    Private Sub GenerarFicheros()
        Try
            ' Directory.Exists returns False for an empty or Nothing value, so a blank folder ends
            ' up here with the same message.
            If Not System.IO.Directory.Exists(beDirectorioManual.EditValue) Then Throw New Exception("No existe el directorio")
            Dim sDirectorio As String = beDirectorioManual.EditValue
            ' The file name is appended directly at the end, so the path must end in a separator.
            If Not sDirectorio.EndsWith("\") Then sDirectorio = sDirectorio & "\"
            ' Ids are taken from the rows the user selected in each grid. The type ids and payroll
            ' ids are passed to the generator separately.
            Dim tipos As List(Of Integer) = (From tip As TipoPersonal In gcTipo.ElementosSeleccionados Select tip.id).ToList
            Dim nominas As List(Of Integer) = (From x As NOMINAS In gcNominas.ElementosSeleccionados Select x.IDNOMINAS).ToList
            If tipos.Count = 0 OrElse nominas.Count = 0 Then Throw New Exception("Seleccione al menos una nómina y un tipo de personal")
            ' The folder is remembered only after the folder and selections have passed the checks
            ' above.
            My.Settings.UltimaRuta = sDirectorio
            My.Settings.Save()
            ' The result is not checked further. Failures arrive as exceptions rethrown by
            ' generaexcelnom and are handled in the Catch below.
            Dim resultado As Integer = generaexcelnom(bd, nominas, sDirectorio, tipos)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()

        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            ' Every failure, whether from validation or from generation, is shown to the user only
            ' as its exception message.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    Private Sub biVerDirectorio_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' This pushes the typed text into the bound source before validation, so the check
            ' works on the current value. The ?. operator skips the push when the editor has no
            ' binding.
            beDirectorioManual.GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)?.UpdateSource()
            beDirectorioManual.DoValidate()
            ' An empty folder is accepted here. GenerarFicheros rejects it later.
            If beDirectorioManual.EditValue <> "" Then
                If Not System.IO.Directory.Exists(beDirectorioManual.EditValue) Then Throw New Exception("No existe el directorio")
            End If
        Catch
            ' Any failure, including access errors, clears the field.
            DevExpress.Xpf.Core.DXMessageBox.Show("Directorio no válido o permiso denegado", "Error")
            beDirectorioManual.EditValue = ""
        End Try
    End Sub

    Private Sub beDirectorioManual_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim fld As New System.Windows.Forms.FolderBrowserDialog
        ' Cancelling the dialog leaves the current folder untouched.
        If fld.ShowDialog = Forms.DialogResult.OK Then
            beDirectorioManual.EditValue = fld.SelectedPath()
            beDirectorioManual.IsTextEditable = True
            beDirectorioManual.IsReadOnly = False
            ' Reuses the same validation on the chosen path. Nothing is passed because that
            ' handler ignores its arguments.
            biVerDirectorio_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Shared, so it needs only the context passed in. ns holds payroll ids, tp holds staff-type
    ''' ids, and it returns 1 on success.
    ''' </summary>
    Public Shared Function generaexcelnom(bd As parlamentoEntities, ns As List(Of Integer), sDirectorio As String, tp As List(Of Integer)) As Integer
        Try
            ' sDirectorio is overwritten with the path returned by GeneraExcel, and that path is
            ' what Process.Start opens.
            sDirectorio = ExcelNomPerConc.GeneraExcel(bd, ns, sDirectorio, tp)
            ' Opens the file with the application associated with .xlsx.
            Process.Start(sDirectorio)
            Return 1
        Catch ex As Exception
            ' Rethrows with the original stack so GenerarFicheros can report the message.
            Throw
        End Try
    End Function
End Class
