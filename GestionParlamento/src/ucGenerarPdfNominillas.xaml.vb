Imports System.Windows
Imports System.Windows.Controls
Imports bdParlamento
Imports System.Windows.Forms
Imports System.Threading.Thread
Imports DevExpress.Xpf.Grid
Imports zendaVex

Partial Public Class ucGenerarPdfNominillas
    Implements IApLineas

    ''' <summary>
    ''' Entity context used by every query in this class. It stays Nothing until ObtieneContexto
    ''' assigns it, so any member that reads it earlier will fail.
    ''' </summary>
    Private bd As parlamentoEntities
    ''' <summary>
    ''' Declared WithEvents so that the Cargado and EjecutarAccion handlers attach once
    ''' EstableceApLin assigns it. EstableceDataContext, ObtienePermisos and the selection logic all
    ''' read its ContenedorL, so EstableceApLin has to run before them.
    ''' </summary>
    Private WithEvents apLineas As ApLineas
    ''' <summary>
    ''' Nothing in this class assigns it. It is read by ObtenerNominas to filter the rows and by
    ''' apLineas_Cargado to build the header.
    ''' </summary>
    Friend idNomina As Integer
    ''' <summary>
    ''' Fixed at construction. It is passed to both the row query and the PDF generation, and it
    ''' collapses the filter group once the lines are loaded.
    ''' </summary>
    Private _EsLiquidacionDiputado As Boolean

    Public Sub New(EsLiquidacionDiputado As Boolean)
        InitializeComponent()
        _EsLiquidacionDiputado = EsLiquidacionDiputado
    End Sub

    ''' <summary>
    ''' Gets the chosen rows, looks up their run, then hands everything to
    ''' AccionesNominas.GeneraNominillas while a splash screen shows progress. Any failure along the
    ''' way ends up as a warning box.
    ''' </summary>
    Private Sub GenerarPdfs()
        Try

            Dim Seleccionados As List(Of NOMINATRABAJADORCABECERA) = ObtieneListaNominasSeleccionadas()

            If Seleccionados.Count = 0 Then
                Throw New Exception("Marque primero las personas de las que quiere generar el PDF Nominilla")
            End If

            ' The run is read from the first selected row only. The grid is loaded for idNomina
            ' alone, so all rows share it. First throws if no such run exists.
            Dim Nomina As NOMINAS = bd.NOMINAS.Where(Function(x) x.IDNOMINAS = Seleccionados(0).IDNOMINA).First

            ' The splash is shown only after selection and lookup succeed, so validation messages
            ' appear without it.
            DevExpress.Xpf.Core.DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando PDF de Nominillas")

            ' The lambda forwards each progress text that GeneraNominillas reports to the splash
            ' screen.
            AccionesNominas.GeneraNominillas(bd, Seleccionados, Nomina, _EsLiquidacionDiputado, Sub(t) DevExpress.Xpf.Core.DXSplashScreen.SetState(t))

            DevExpress.Xpf.Core.DXSplashScreen.Close()

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' Closes the splash screen when an exception skipped the Close call above.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        End Try
    End Sub

    Public Sub CalculaTotales()
    End Sub

    ''' <summary>
    ''' Starts False and is set True only as the last step of EstableceDataContext. If that setup
    ''' throws, the flag stays False and later combo changes never reload the grid.
    ''' </summary>
    Private DatacontextEstablecido As Boolean

    Private Sub cbTipoPersona_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbTipoPersona.EditValueChanged
        Try
            ' Setting EditValue in EstableceDataContext raises this event before
            ' DatacontextEstablecido is True. The guard stops that event from loading the grid,
            ' since EstableceDataContext loads it itself.
            If DatacontextEstablecido And cbTipoPersona.EditValue IsNot Nothing Then
                ObtenerNominas()
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the person type from the combo and queries rows for idNomina, that type and the
    ''' liquidation flag. It binds the result to the grid and returns that same list instance.
    ''' Errors are rethrown so the caller shows them.
    ''' </summary>
    Public Function ObtenerNominas() As List(Of NOMINATRABAJADORCABECERA)

        Dim TP As Integer

        Try
            If cbTipoPersona.EditValue Is Nothing Then
                Throw New Exception("Primero debe seleccionar un tipo de Persona")
            End If

            ' The combo's EditValue is converted implicitly to Integer. EstableceDataContext sets
            ' it to 0 before the first load.
            TP = cbTipoPersona.EditValue
            Dim Resultado As List(Of NOMINATRABAJADORCABECERA) = EnumeracionesApp.FuncionesNominas.ObtieneNominaTrabajadorCabecera(bd, idNomina, TP, _EsLiquidacionDiputado)
            gcNominas.ItemsSource = Resultado

            Return Resultado

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Runs when the line container finishes loading. First throws if no run matches idNomina.
    ''' </summary>
    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        lgFiltro.Header = "Generación PDF nominillas: " & bd.NOMINAS.Where(Function(x) x.IDNOMINAS = idNomina).First.DESCRIPCION
        ' These buttons drive the two selection modes read in ObtieneListaNominasSeleccionadas.
        apLineas.ContenedorL.btSeleccionar.IsVisible = True
        apLineas.ContenedorL.btInvertir.IsVisible = True

        ' gcNominas sits inside lgFiltro, so collapsing it also hides the grid.
        If _EsLiquidacionDiputado Then
            lgFiltro.Visibility = Visibility.Collapsed
        End If

    End Sub

    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Select Case idAccion
            ' The value 1 matches the only action registered in EstableceDataContext.
            Case 1
                GenerarPdfs()
        End Select
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    ''' <summary>
    ''' Registers the single action, fills and presets the person-type combo, and loads the grid.
    ''' The flag is set last so that the guarded event handler only reacts to later changes.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try

            Dim lstAcciones As New List(Of Accion)

            lstAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "CREAR FICHERO"})
            apLineas.ContenedorL.cbAcciones.ItemsSource = lstAcciones
            ' Preselects action 1 so that EjecutarAccion receives it without the user choosing it.
            apLineas.ContenedorL.beAcciones.EditValue = lstAcciones.First.idAccion

            cbTipoPersona.ItemsSource = EnumeracionesApp.Utilidades.ListadoTipoPersonasExportar
            cbTipoPersona.EditValue = 0

            ' ObtenerNominas has already bound this same list. Reassigning it keeps ItemsSource as
            ' the List instance that the selection cast expects.
            gcNominas.ItemsSource = ObtenerNominas()

            DatacontextEstablecido = True

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "NOMINATRABAJADORCABECERA"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub

    ''' <summary>
    ''' The same field is used as the key when ElementosSeleccionados is queried in
    ''' ObtieneListaNominasSeleccionadas.
    ''' </summary>
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDNOMINATRABAJADOR"
    End Function

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' bd is created here, and every other member uses it.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Bajo, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Stored permissions are looked up under the key "AP.ADMINISTRATIVOS" for the container's
        ' current user.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        ' Deleting and creating rows are always disabled, whatever the stored permissions allow.
        ObtienePermisos.Eliminar = False
        ObtienePermisos.Nuevos = False
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcNominas
    End Function

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Generación pdf Nominilla"
        End Get
    End Property

    ''' <summary>
    ''' With the selection toggle on, it returns the rows ticked in the selection column. Otherwise
    ''' it returns every visible data row. Both branches throw when nothing is found, so a returned
    ''' list is never empty.
    ''' </summary>
    Private Function ObtieneListaNominasSeleccionadas() As List(Of NOMINATRABAJADORCABECERA)
        Dim lst As List(Of NOMINATRABAJADORCABECERA)
        Try

            If apLineas.ContenedorL.btSeleccionar.IsChecked Then
                ' The cast relies on ItemsSource being the List set by ObtenerNominas.
                lst = CType(gcNominas.ItemsSource, List(Of NOMINATRABAJADORCABECERA)).Where(Function(n) apLineas.ElementosSeleccionados.GetIsSelected(n.IDNOMINATRABAJADOR)).Select(Function(n) n).ToList
                If lst.Count = 0 Then
                    Throw New Exception("Marque primero las nominas a las que quiere realizar la acción (Columna Seleccionar)")
                End If
            Else
                lst = New List(Of NOMINATRABAJADORCABECERA)
                Dim Reg As NOMINATRABAJADORCABECERA
                Dim RowHand As Integer
                ' Without the selection column, every visible data row is taken. Group rows are
                ' skipped, and rows inside collapsed groups are not visible, so they are left out.
                For Fila = 0 To gcNominas.VisibleRowCount - 1
                    RowHand = gcNominas.GetRowHandleByVisibleIndex(Fila)
                    If Not gcNominas.IsGroupRowHandle(RowHand) Then
                        ' GetRow returns Object, which is converted implicitly to the row type.
                        Reg = gcNominas.GetRow(RowHand)
                        lst.Add(Reg)
                    End If
                Next
                If lst.Count = 0 Then
                    Throw New Exception("No hay nadie a quien realizar la acción. Si el listado está agrupado, debe expandir los grupos que desee")
                End If
            End If

            Return lst

        Catch ex As Exception
            ' Rethrowing keeps the original stack. GenerarPdfs catches the exception and shows its
            ' message.
            Throw
        End Try

    End Function

End Class
