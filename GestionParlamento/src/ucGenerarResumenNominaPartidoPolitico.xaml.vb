' Lets the user pick a political party from those found in one payroll, list that party's payslips
' and produce the party's payroll summary report. The host ApLineas hands in the database context
' through ObtieneContexto and itself through EstableceApLin. The permission, loading and action
' handlers all read the bd and apLineas fields set there, so both calls must come first. idNomina,
' set from outside, chooses the payroll for every query. Picking a party fills the grid, and the
' single action passes the grid's rows to the report.
Imports zendaVex
Imports norbeno
Imports System.Data.Objects
Imports System.Data.Entity
Imports bdParlamento
Imports DevExpress.Xpf.Core

Public Class ucGenerarResumenNominaPartidoPolitico
    Implements IApLineas
    ''' <summary>
    ''' Context created in ObtieneContexto; every query in this control goes through it.
    ''' </summary>
    Dim bd As parlamentoEntities

    Private WithEvents apLineas As ApLineas
    Dim ElementosSeleccionados As New SelectionHelper(Of Integer)
    ''' <summary>
    ''' Payroll whose description heads the filter and whose headers are listed; it must be set
    ''' before loading.
    ''' </summary>
    Friend idNomina As Integer
    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "NOMINATRABAJADORCABECERA"
        End Get
    End Property

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice

        Return "IDNOMINATRABAJADOR"
    End Function
    Public Sub Nuevo() Implements IApLineas.Nuevo


    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos

        Dim pm As Permisos

        ' Rights come from the administrative profile for the current user, then deleting and
        ' adding rows are turned off for this grid.
        pm = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)

        pm.Eliminar = False
        pm.Nuevos = False

        Return pm
    End Function


    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        ' First expects a payroll whose IDNOMINAS equals idNomina.
        lgFiltro.Header = "Generación Fichero Nóminas por Partido Político: " & (From x In bd.NOMINAS Where x.IDNOMINAS = idNomina Select x.DESCRIPCION).First

        apLineas.ContenedorL.btSeleccionar.IsVisible = False
        apLineas.ContenedorL.btInvertir.IsVisible = False
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext

        Dim lsAcciones As New List(Of zendaVex.Accion)

        ' Only one action is offered and it is preselected, so EjecutarAccion does not look at
        ' idAccion.
        lsAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERA FICHERO NÓMINAS PARTIDO POLÍTICO"})

        apLineas.ContenedorL.cbAcciones.ItemsSource = lsAcciones
        apLineas.ContenedorL.beAcciones.EditValue = lsAcciones.First.idAccion

        Dim ListaPartidoPolitico As New List(Of PARTIDOSPOLITICOS)

        ListaPartidoPolitico.AddRange(From cc In bd.PARTIDOSPOLITICOS Select cc)
        ' Parties come from the payroll's headers whose person is senior staff and which are not
        ' deputy settlements. Each person's party is read at the header's FECHA, so someone who
        ' changed party counts under the one held on that date. Filter and lookup run in memory
        ' after ToList.
        Dim ListaPartidoPoliticoNominas = (From x In bd.NOMINATRABAJADORCABECERA Where x.IDNOMINA = idNomina).Include("PERSONAS.PERSONASLEGISLATURAS").ToList.Where(Function(x) x.PERSONAS.TIPOPERSONAL.CODIGO = "TIPPER.ALTOCARGO" And x.ESLIQUIDACIONDIPUTADO = False).Select(Function(x) x.PERSONAS.IDPARTIDOPOLITICO(x.FECHA)).ToList

        ' The id list may hold repeats; Contains only tests membership, so each party still
        ' appears once.
        ListaPartidoPolitico = ListaPartidoPolitico.Where(Function(x) ListaPartidoPoliticoNominas.Contains(x.IDPARTIDOPOLITICO)).ToList
        cbPartidoPolitico.ItemsSource = ListaPartidoPolitico
        ' No party is chosen yet at this point, so the grid is not filled here.
        ObtieneNominaTrabajadorCabecera()

    End Sub

    Private Function ObtieneNominaTrabajadorCabecera() As List(Of NOMINATRABAJADORCABECERA)
        Dim lista As List(Of NOMINATRABAJADORCABECERA)

        Try
            Dim ListaConsulta As New List(Of NOMINATRABAJADORCABECERA)()
            Dim PartidoSeleccionado As Integer? = CType(cbPartidoPolitico.EditValue, Integer?)

            If PartidoSeleccionado IsNot Nothing Then
                ' The payslips of the party: ResumenPartidoPolitico.NominasDelPartido (this line, moved there unchanged).
                ListaConsulta = ResumenPartidoPolitico.NominasDelPartido(bd, idNomina, PartidoSeleccionado)
                gcNominas.ItemsSource = ListaConsulta
            End If
            ' Gives an empty list when no party is chosen, or Nothing after an error message.
            lista = ListaConsulta
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
            lista = Nothing
        End Try
        Return lista


    End Function
    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Generar Resumen Nóminas Partidos Políticos"
        End Get
    End Property

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gcNominas
    End Function

    Private Sub cbPartidoPolitico_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbPartidoPolitico.EditValueChanged
        ' Clearing the combo keeps the previous party's rows in the grid.
        If cbPartidoPolitico.EditValue IsNot Nothing Then ObtieneNominaTrabajadorCabecera()
    End Sub

    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Dim lsNomina = CType(gcNominas.ItemsSource, List(Of NOMINATRABAJADORCABECERA))
        ' All rows come from the same payroll, so the first row's NOMINAS stands for all of them.
        Dim Nomina = lsNomina.First.NOMINAS

        Informes.ResumenNominasPartidoPolitico(lsNomina, Nomina, bd, apLineas.GrupoDocumentos, zendaVex.Comun.dm.DockController)
    End Sub

End Class
