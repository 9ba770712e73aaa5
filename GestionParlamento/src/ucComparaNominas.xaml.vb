' A user control, hosted by an ApCabLin container, compares two nóminas for the selected personnel
' types and lists the differing concepts in a grid. The host must call ObtieneContexto first,
' because bd, which it sets, is used by the auxiliary data load, the permission check and the
' comparison. On Cargado the standard buttons are hidden and a compare button is added. That
' button, a refresh through ObtieneDataContext and printing all run Comparar_ItemClick, which
' stores its result in comparacion for printing to reuse.
Imports System.Data
Imports zendaVex
Imports bdParlamento
Imports zendaVex.ts
Imports System.Data.Objects
Imports DevExpress.XtraRichEdit
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Docking.Base
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Office.Utils
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.Xpf.RichEdit
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Public Class ucComparaNominas
    Implements IApCabLin
    ''' <summary>
    ''' Stays Nothing until ObtieneContexto runs, so every query in this control depends on that
    ''' call coming first.
    ''' </summary>
    Dim bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin
    Friend _idNomina As Integer
    ''' <summary>
    ''' Read only in cbNominaOrigen_EditValueChanged, where it gates copying the origin selection
    ''' into _idNomina.
    ''' </summary>
    Private ObtieneDataContextEstablecido As Boolean
    Friend _NominaLiquidacion As String
    ''' <summary>
    ''' Holds the latest comparison result, which is replaced on each run. It stays Nothing until a
    ''' comparison succeeds, and printing checks for that.
    ''' </summary>
    Private comparacion As ComparadorNomina

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Compara Nóminas"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Connects to the first database in dcn with basic logging and keeps the context in bd, then
    ''' returns that same object to the host.
    ''' </summary>
    Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.InfoBasica, "", "")
        Return bd
    End Function

    Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        ' Needs both bd and apCL to be set already, because it reads the current user from the
        ' container.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    ''' <summary>
    ''' Hides the container's save, delete, new and state items, which have no use in a read-only
    ''' comparison.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        Dim btCompararImportesHead As BarButtonItem
        btCompararImportesHead = New BarButtonItem
        btCompararImportesHead.Name = "btComparar"
        btCompararImportesHead.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png"))
        btCompararImportesHead.Hint = "ComparaNominas"
        btCompararImportesHead.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(btCompararImportesHead)

        ' The button item alone is not displayed. This link, matched through BarItemName, places
        ' it on the first bar.
        Dim ilComparar As New BarButtonItemLink
        ilComparar.Name = "ilComparar"
        ilComparar.BarItemName = btCompararImportesHead.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilComparar)
        AddHandler btCompararImportesHead.ItemClick, AddressOf Comparar_ItemClick
    End Sub

    Private Sub Comparar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            ' Or evaluates all three checks. Any empty selection throws, and the Catch below shows
            ' the message instead of comparing.
            If cbNominaOrigen.EditValue Is Nothing Or cbNominaDestino.EditValue Is Nothing Or cbTipoPersona.EditValue Is Nothing Then
                Throw New Exception("La nómina de origen, destino y tipo de personal son obligatorias")
            End If

            ' The personnel-type editor returns a list of selected IDs, which is copied into an
            ' Integer array. For example, selecting 3 and 5 gives {3, 5}.
            Dim ls As List(Of Object) = cbTipoPersona.EditValue
            Dim TiposPersonas() As Integer

            ReDim TiposPersonas(ls.Count - 1)

            For indice = 0 To ls.Count - 1
                TiposPersonas(indice) = ls.Item(indice)
            Next

            Dim idNominaOrigen As Integer = cbNominaOrigen.EditValue
            Dim idNominaDestino As Integer = cbNominaDestino.EditValue
            comparacion = ObtieneDiferencias(idNominaOrigen, idNominaDestino, TiposPersonas, bd, False)

            Dim lineas As List(Of DiferenciaConceptos)
            ' Flattens the concepts of every header into one list ordered by person name, so the
            ' grid shows a single sorted table.
            lineas = (From cab In comparacion.Cabeceras
                      From con In cab.Conceptos
                      Order By con.ApellidosNombre
                      Select con).ToList

            gcDiferencias.ItemsSource = lineas

            ' The grid has already been set to the empty list, so only the notice depends on the
            ' header count.
            If comparacion.Cabeceras.Count = 0 Then
                Dim msg As String = "No existen diferencias entre las nominas "
                DXMessageBox.Show(msg, " RESULTADO DE LA COMPARACION")
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim lstNominas As List(Of NOMINAS)
        ' Newest year first, then month ascending, then the linked description. Both combos share
        ' the same list instance.
        lstNominas = (From n In bd.NOMINAS Order By n.AÑO Descending, n.MES, n.ENUMERACIONES.DESCRIPCION).ToList
        cbNominaOrigen.ItemsSource = lstNominas
        cbNominaDestino.ItemsSource = lstNominas
        cbTipoPersona.ItemsSource = (From n In bd.ENUMERACIONES Where n.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList
        ' Preselects the origin with the ID given to the constructor.
        cbNominaOrigen.EditValue = _idNomina
        ' First throws if no template has this description, which aborts the whole setup.
        Dim idPlantilla As Integer = (From p In bd.PLANTILLAS Where p.DESCRIPCION = "COMPARADOR DE NOMINAS").First.IDPLANTILLA
        Dim ls As New List(Of Plantilla)

        ls.Add(New Plantilla() With {.Descripcion = "IMPRIME LISTADO DIFERENCIAS", .idPlantilla = idPlantilla})

        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = ls

        ' The list has exactly one entry, so that template is selected by default.
        apCL.ContenedorCL.bePlantilla.EditValue = (From p In ls).First.idPlantilla

    End Sub

    Public Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Returns Nothing because the grid is filled directly by the comparison, not through a
        ' data context.
        apCL.DeshabilitarRefresco = True

        If cbNominaOrigen.EditValue IsNot Nothing AndAlso cbNominaDestino.EditValue IsNot Nothing Then
            Comparar_ItemClick(Nothing, Nothing)
        End If

        Return Nothing
    End Function

    Private Sub cbNominaOrigen_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        If ObtieneDataContextEstablecido Then
            _idNomina = cbNominaOrigen.EditValue
        End If

    End Sub

    Public Sub New(idNomina As Integer, Tipo As String)
        _idNomina = idNomina
        _NominaLiquidacion = Tipo
        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

        ' Haga cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' If the comparison fails, comparacion stays Nothing, so nothing is printed beyond the error
    ''' already shown.
    ''' </summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        If comparacion Is Nothing Then
            Comparar_ItemClick(Nothing, Nothing)
        End If
        If Not comparacion Is Nothing Then
            Dim elsRep As New List(Of ComparadorNomina)
            elsRep.Add(comparacion)
            Comun.MuestraImpresos(bd, idPlantilla, elsRep, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)
        End If

    End Sub
End Class
