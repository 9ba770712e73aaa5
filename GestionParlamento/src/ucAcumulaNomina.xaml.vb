' Shows the worker payroll headers of one payroll (idNomina) in gcNominas, filtered by the person
' type picked in cbTipoPersona, and offers a single ACUMULAR action on them. The zendaVex.ApLineas
' host is stored through EstableceApLin and the shared bd context is created in ObtieneContexto;
' loading, permissions and accumulation all rely on both being set first. When the action fires,
' the rows to use come either from the checked selection or from every visible data row. These
' rows, together with their NOMINAS record, go to AccionesNominas.AcumulaNominas.
Imports System.Windows
Imports GestionParlamento.EnumeracionesApp
Imports norbeno

Public Class ucAcumulaNomina
    Implements zendaVex.IApLineas

    ''' <summary>
    ''' The only database context of the control. It is assigned only in ObtieneContexto, and every
    ''' query below reads from it.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities

    Private WithEvents apLineas As zendaVex.ApLineas

    ' Helper para la selección
    Private ElementosSeleccionados As New zendaVex.SelectionHelper(Of Integer)

    ''' <summary>
    ''' The payroll whose headers are listed. It is read by apLineas_Cargado for the header text and
    ''' by ObtenerNominas for the grid query.
    ''' </summary>
    Friend idNomina As Integer

    Private Sub Acumula()
        Try
            Dim hon As bdParlamento.NOMINAS

            Dim NH As bdParlamento.NOMINATRABAJADORCABECERA
            'Lista del resultado
            Dim Lista As List(Of bdParlamento.NOMINATRABAJADORCABECERA) = ObtieneListaNominasSeleccionadas()
            ' The payroll record is looked up from the first row's IDNOMINA and is passed as the
            ' payroll for the whole list.
            NH = Lista(0)
            hon = bd.NOMINAS.Where(Function(x) x.IDNOMINAS = NH.IDNOMINA).First
            If Lista.Count = 0 Then Throw New Exception("Marque primero las personas de las que quiere Acumular")
            AccionesNominas.AcumulaNominas(bd, hon, Lista)

            ' The count is the number of rows passed on, e.g. three checked rows show "ACUMULADAS
            ' 3 PERSONAS".
            DevExpress.Xpf.Core.DXMessageBox.Show("ACUMULADAS " & Lista.Count.ToString & " PERSONAS", "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)

        Catch ex As Exception
            ' Any exception, including the empty-selection messages thrown while building the
            ' list, ends here as a message box instead of propagating.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

    Private Sub cbTipoPersona_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbTipoPersona.EditValueChanged
        Try
            ' A Nothing value leaves the grid as it was.
            If cbTipoPersona.EditValue IsNot Nothing Then
                ObtenerNominas()
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        ' First throws if no NOMINAS row has idNomina, and this handler has no Try to catch it.
        lgFiltro.Header = "Acumulacion Nómina: " & bd.NOMINAS.Where(Function(x) x.IDNOMINAS = idNomina).First.DESCRIPCION
        ' Showing these buttons exposes the checkbox selection mode that
        ' ObtieneListaNominasSeleccionadas checks.
        apLineas.ContenedorL.btSeleccionar.IsVisible = True
        apLineas.ContenedorL.btInvertir.IsVisible = True
    End Sub

    ''' <summary>
    ''' Establece el EnlazadorLineas que se utilizará en este control
    ''' </summary>
    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        ' Only id 1 is defined, matching the single action added in EstableceDataContext; any
        ' other id does nothing.
        Select Case idAccion
            Case 1
                Acumula()
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Establece el contexto de datos que se utilizará en el enlace WPF
    ''' </summary>
    ''' <param name="DataContext">Estado del DataContext (Sólo se debe rellenar cuando tipo = 0)</param>
    ''' <param name="BackGround">En el caso de rellenar el DataContext en segundo plano, Indica si se debe empezar la carga de datos directamente en el DataContext </param>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Try
            Dim lista As New List(Of zendaVex.Accion)
            ' Id 1 must stay in step with Case 1 in apLineas_EjecutarAccion.
            lista.Add(New zendaVex.Accion With {.idAccion = 1, .Descripcion = "ACUMULAR"})
            apLineas.ContenedorL.cbAcciones.ItemsSource = lista
            apLineas.ContenedorL.beAcciones.EditValue = lista.First.idAccion

            cbTipoPersona.ItemsSource = EnumeracionesApp.Utilidades.ListadoTipoPersonasExportar
            ' Setting this value raises EditValueChanged, which performs the first grid load
            ' through ObtenerNominas.
            cbTipoPersona.EditValue = 0

            ' With selection mode on, only checked rows are accumulated. The invert handler is
            ' then called directly with Nothing for both arguments.
            apLineas.ContenedorL.btSeleccionar.IsChecked = True
            apLineas.ContenedorL.btInvertir_ItemClick(Nothing, Nothing)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    Sub ObtenerNominas()
        Try
            If cbTipoPersona.EditValue IsNot Nothing Then
                Dim InfPersonas As EnumPersonasExportacion
                ' The combo values come from ListadoTipoPersonasExportar, so they are expected to
                ' cast to EnumPersonasExportacion.
                InfPersonas = CType(cbTipoPersona.EditValue, EnumPersonasExportacion)

                Dim listaNT As List(Of bdParlamento.NOMINATRABAJADORCABECERA) = FuncionesNominas.ObtieneNominaTrabajadorCabecera(bd, idNomina, InfPersonas, False)
                ' The grid source stays a List of headers, because
                ' ObtieneListaNominasSeleccionadas casts ItemsSource back to that exact type.
                gcNominas.ItemsSource = listaNT
            End If
        Catch ex As Exception
            ' Rethrows so the caller's handler shows the message.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve el nombre de la tabla principal del contexto
    ''' </summary>
    ReadOnly Property NombreTablaBase As String Implements zendaVex.IApLineas.NombreTablaBase
        Get
            Return "NOMINATRABAJADORCABECERA"
        End Get
    End Property

    ''' <summary>
    ''' Inicialización de modo nuevo
    ''' </summary>
    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo
    End Sub

    ''' <summary>
    ''' Devuelve el campo que hace el papel de Indice para los enlaces
    ''' </summary>
    Public Function ObtieneCampoIndice() As String Implements zendaVex.IApLineas.ObtieneCampoIndice
        ' The same key is used to look up checked rows in ObtieneListaNominasSeleccionadas.
        Return "IDNOMINATRABAJADOR"
    End Function

    ''' <summary>
    ''' Punto de entrada. Devuelve el contexto de datos del control
    ''' </summary>
    Public Function ObtieneContexto(ByVal dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto

        ' Uses the first database of the connection data, with logging level Registrar.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Registrar, "", "")

        Return bd

    End Function

    ''' <summary>
    ''' Devuelve los Permisos del programa sobre la zona
    ''' </summary>
    ''' <returns></returns>
    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        ' Rights come from the "AP.ADMINISTRATIVOS" zone for the current user. Delete and new are
        ' then switched off, since the control only lists and accumulates.
        Dim permisos As zendaVex.Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        permisos.Eliminar = False
        permisos.Nuevos = False

        Return permisos

    End Function

    ''' <summary>
    ''' Devuelve la REjilla principal del control
    ''' </summary>
    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gcNominas
    End Function

    ''' <summary>
    ''' Título del control
    ''' </summary>
    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Acumulación Nómina"
        End Get
    End Property

    Private Function ObtieneListaNominasSeleccionadas() As List(Of bdParlamento.NOMINATRABAJADORCABECERA)
        Dim Lista As List(Of bdParlamento.NOMINATRABAJADORCABECERA)
        Try

            If apLineas.ContenedorL.btSeleccionar.IsChecked Then
                ' Obtenemos los elementos seleccionados
                Lista = CType(gcNominas.ItemsSource, List(Of bdParlamento.NOMINATRABAJADORCABECERA)).ToList
                ' Keeps the rows whose IDNOMINATRABAJADOR the host's selection helper marks as
                ' selected. This works from the full source list, not from what the grid shows.
                Lista = Lista.Where(Function(n) apLineas.ElementosSeleccionados.GetIsSelected(n.IDNOMINATRABAJADOR)).Select(Function(n) n).ToList
                If Lista.Count = 0 Then Throw New Exception("Marque primero las nominas a las que quiere realizar la acción (Columna Seleccionar)")
            Else
                Lista = New List(Of bdParlamento.NOMINATRABAJADORCABECERA)
                ' Walks visible rows only, so filters apply and group rows are skipped. Rows
                ' inside collapsed groups are not visible and are left out. Example: two groups,
                ' one expanded with 4 rows and one collapsed, give VisibleRowCount 6 and a list of
                ' 4.
                For i = 0 To gcNominas.VisibleRowCount - 1
                    Dim rowHandle = gcNominas.GetRowHandleByVisibleIndex(i)
                    If Not gcNominas.IsGroupRowHandle(rowHandle) Then
                        Dim seleccion As bdParlamento.NOMINATRABAJADORCABECERA = CType(gcNominas.GetRow(rowHandle), bdParlamento.NOMINATRABAJADORCABECERA)
                        Lista.Add(seleccion)
                    End If
                Next
                If Lista.Count = 0 Then Throw New Exception("No hay nadie a quien realizar la acción. Si el listado está agrupado, debe expandir los grupos que desee")
            End If
        Catch ex As Exception
            Throw
        End Try

        Return Lista
    End Function

End Class
