' Copies chosen incidences from a source payroll into one or more destination payrolls for chosen
' people. The constructor stores the payroll id and a mode string ("nominas", "segsoc" or
' "liquidaciones"). ObtieneContexto creates bd. EstableceOrigenDatosAuxiliares then fills both
' payroll combos and preselects the source. ObtieneDataContext loads that payroll's incidences,
' normal or liquidation depending on the mode, along with the people list filtered by the alto
' cargo type. Only after this first load does a change to the source combo trigger a reload. The
' checkbox switches the people grid between active staff and everyone.
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports System.Data.SqlTypes
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports bdParlamento.Utilidades
Imports bdParlamento.ModuloGeneracionInformacion
Imports System.IO.StringReader
Imports System.IO.StringWriter
Imports System.Data.Objects.DataClasses
Imports Oracle.ManagedDataAccess.Client
Imports DevExpress.Xpf

Public Class ucCopiasIncidenciasAPersonas : Implements zendaVex.IApCabLin

    ''' <summary>
    ''' Entity context set in ObtieneContexto and used by every query and by the copy routine.
    ''' </summary>
    Private bd As bdParlamento.parlamentoEntities
    Private WithEvents apCL As zendaVex.ApCabLin

    ''' <summary>
    ''' Current source payroll; it starts from the constructor and is replaced whenever the source
    ''' combo changes after the first load.
    ''' </summary>
    Friend _idNomina As Integer
    ''' <summary>
    ''' Compared in lowercase; a value other than the three known modes leaves gcIncidencias unbound
    ''' and lists all active people unfiltered.
    ''' </summary>
    Friend _NominaLiquidacion As String

    Public ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Copias Incidencias"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return "NOMINAS"
        End Get
    End Property

    Public Sub EstableceApCabLin(ByVal ApCabLin As zendaVex.ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(ByVal dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext _
        Implements zendaVex.IApCabLin.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), CType(2, bdParlamento.NivelLogs), "", "")

        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Return "Copia Incidencias"

    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        Dim btCopiarIncidenciasdeUnMesenOtro As New Bars.BarButtonItem
        btCopiarIncidenciasdeUnMesenOtro.Name = "btCopiarIncidenciasdeUnMesenOtro"
        btCopiarIncidenciasdeUnMesenOtro.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btCopiarIncidenciasdeUnMesenOtro.Hint = "Copiar Incidencias de una nomina en otra"
        btCopiarIncidenciasdeUnMesenOtro.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(btCopiarIncidenciasdeUnMesenOtro)
        Dim ilGenerar As New Bars.BarButtonItemLink
        ilGenerar.Name = "ilGenerar"
        ilGenerar.BarItemName = btCopiarIncidenciasdeUnMesenOtro.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilGenerar)
        AddHandler btCopiarIncidenciasdeUnMesenOtro.ItemClick, AddressOf CopiarIncidenciasdeUnMesenOtro_ItemClick

    End Sub

    ''' <summary>
    ''' Each validation failure throws, and the message is shown in the Catch. Nothing is copied
    ''' unless a source, at least one destination, at least one incidence and at least one person
    ''' are selected.
    ''' </summary>
    Private Sub CopiarIncidenciasdeUnMesenOtro_ItemClick(sender As Object, e As Bars.ItemClickEventArgs)
        Try
            If cbNominaOrigen.EditValue Is Nothing Or cbNominaDestino Is Nothing Then Throw New Exception("La nómina de origen y las nóminas de destino son obligatorias")
            Dim Destinos As New List(Of Object)
            ' The destination combo's EditValue is treated as a list of payroll ids, so the
            ' multi-select value replaces the empty list created just above.
            Destinos = cbNominaDestino.EditValue
            If Destinos Is Nothing OrElse Destinos.Count = 0 Then Throw New Exception("La nómina de origen y las nóminas de destino son obligatorias")
            Dim nominaActual As Integer = cbNominaOrigen.EditValue
            Dim ListaIncidencias As List(Of bdParlamento.INCIDENCIAS) = gcIncidencias.ElementosSeleccionados.Cast(Of bdParlamento.INCIDENCIAS)().ToList
            If ListaIncidencias.Count = 0 Then Throw New Exception("No hay incidencias nada que copiar")
            Dim ListaPersonasDestino As List(Of bdParlamento.PERSONAS) = gcPersonas.ElementosSeleccionados.Cast(Of bdParlamento.PERSONAS)().ToList
            If ListaPersonasDestino.Count = 0 Then Throw New Exception("No hay personas destino que copiar")

            ' One copy call is made per destination and person pair, each receiving every selected
            ' incidence. For example, 2 destinations × 3 people gives 6 calls, yet the message
            ' below reports only the incidence count.
            For Each Nominas As Integer In Destinos
                For Each persona In ListaPersonasDestino
                    CopiarIncidenciasAPersonas(bd, nominaActual, Nominas, ListaIncidencias, persona.IDPERSONA)
                Next
            Next
            DevExpress.Xpf.Core.DXMessageBox.Show(ListaIncidencias.Count.ToString + " incidencias de " + cbNominaOrigen.Text + " copiadas en " + cbNominaDestino.Text)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares
        ' When the box was previously checked, this raises Unchecked, which restores the
        ' active-only people list.
        cbPersonalBaja.IsChecked = False

        ' Newest year first, then month ascending, then the description of the related
        ' enumeration.
        Dim Nominas = From x In bd.NOMINAS
                      Order By x.AÑO Descending, x.MES, x.ENUMERACIONES1.DESCRIPCION

        ' The same materialised list instance feeds both combos.
        Dim nom As List(Of bdParlamento.NOMINAS) = Nominas.ToList
        cbNominaOrigen.ItemsSource = nom
        cbNominaDestino.ItemsSource = nom

        ' Preselecting here does not reload, because ObtieneDataContextEstablecido is still False
        ' until the first ObtieneDataContext finishes.
        cbNominaOrigen.EditValue = _idNomina
    End Sub

    ''' <summary>
    ''' Guards cbNominaOrigen_EditValueChanged so that combo changes reload only after the initial
    ''' data load.
    ''' </summary>
    Dim ObtieneDataContextEstablecido As Boolean
    Public Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext

        ' First throws when _idNomina matches no payroll, which aborts the whole load.
        Dim datosNomina = (From x In bd.NOMINAS
                           Where x.IDNOMINAS = _idNomina).First()

        ' Starts from active people, meaning those with no FECHABAJA.
        Dim Personas As List(Of bdParlamento.PERSONAS) = (From x In bd.PERSONAS
                                                          Where x.FECHABAJA.HasValue = False).ToList

        ' The "nominas" and "segsoc" modes show non-liquidation incidences, and "segsoc" also
        ' drops alto cargo people. The "liquidaciones" mode shows liquidation incidences and keeps
        ' only alto cargo people.
        If _NominaLiquidacion.ToLower = "nominas" OrElse _NominaLiquidacion.ToLower = "segsoc" Then

            Dim consulta = From x In bd.INCIDENCIAS
                           Where x.IDNOMINA = _idNomina AndAlso x.ESDELIQUIDACION = False

            Dim gastos As List(Of bdParlamento.INCIDENCIAS) = consulta.ToList
            ' Sorting by the person's name happens in memory after the query runs.
            gcIncidencias.ItemsSource = gastos.OrderBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE).ToList

            If _NominaLiquidacion.ToLower = "segsoc" Then
                ' Id of the TIPPER.ALTOCARGO enumeration; First throws if that code is missing.
                Dim idautomatico As Integer = (From x In bd.ENUMERACIONES
                                               Where x.CODIGO = "TIPPER.ALTOCARGO"
                                               Select x.IDENUMERACION).First
                Personas = Personas.Where(Function(x) x.IDTIPO <> idautomatico).ToList
            End If

        ElseIf _NominaLiquidacion.ToLower = "liquidaciones" Then

            Dim consulta = From x In bd.INCIDENCIAS
                           Where x.IDNOMINA = _idNomina AndAlso x.ESDELIQUIDACION = True

            Dim gastos As List(Of bdParlamento.INCIDENCIAS) = consulta.ToList
            gcIncidencias.ItemsSource = gastos.OrderBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE).ToList

            Dim idautomatico As Integer = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "TIPPER.ALTOCARGO"
                                           Select x.IDENUMERACION).First
            Personas = Personas.Where(Function(x) x.IDTIPO = idautomatico).ToList

        End If
        gcPersonas.ItemsSource = Personas

        ' From here on, changing the source combo reloads the grids.
        ObtieneDataContextEstablecido = True
        Return Nothing
    End Function

    Public Sub New(idNomina As Integer, Tipo As String)
        _idNomina = idNomina
        _NominaLiquidacion = Tipo
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Before the first load completes, the change is ignored; after that, the new id becomes the
    ''' source and both grids reload.
    ''' </summary>
    Private Sub cbNominaOrigen_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        If ObtieneDataContextEstablecido Then
            _idNomina = cbNominaOrigen.EditValue
            ObtieneDataContext(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Lists every person, including those with a FECHABAJA. Only the "liquidaciones" alto cargo
    ''' filter is applied here; in the other modes nobody is excluded.
    ''' </summary>
    Private Sub cbPersonalBaja_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles cbPersonalBaja.Checked
        Dim Personas As List(Of bdParlamento.PERSONAS) = bd.PERSONAS.ToList
        If _NominaLiquidacion.ToLower = "liquidaciones" Then
            Dim idautomatico As Integer = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "TIPPER.ALTOCARGO"
                                           Select x.IDENUMERACION).First
            Personas = Personas.Where(Function(x) x.IDTIPO = idautomatico).ToList
        End If
        gcPersonas.ItemsSource = Personas
    End Sub

    ''' <summary>
    ''' Restores the active-only list, applying the same "liquidaciones" filter as the Checked
    ''' handler.
    ''' </summary>
    Private Sub cbPersonalBaja_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles cbPersonalBaja.Unchecked
        Dim Personas As List(Of bdParlamento.PERSONAS) = (From x In bd.PERSONAS
                                                          Where x.FECHABAJA.HasValue = False).ToList
        If _NominaLiquidacion.ToLower = "liquidaciones" Then
            Dim idautomatico As Integer = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "TIPPER.ALTOCARGO"
                                           Select x.IDENUMERACION).First
            Personas = Personas.Where(Function(x) x.IDTIPO = idautomatico).ToList
        End If
        gcPersonas.ItemsSource = Personas
    End Sub

End Class
