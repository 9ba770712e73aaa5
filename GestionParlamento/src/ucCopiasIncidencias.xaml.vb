Imports zendaVex
Imports System.Data.Objects
Imports bdParlamento
Imports Microsoft.Win32
Imports norbeno
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Printing
Imports System.Windows.Media.Imaging
Imports zendaVex.Extensiones

''' <summary>
''' Copies the incidence entries picked in the grid from one source pay run into one or more
''' destination pay runs. It is hosted by an ApCabLin, which it reaches through IApCabLin. Every
''' query and copy uses the context held in bd.
''' </summary>
Public Class ucCopiasIncidencias
    Implements IApCabLin

    ''' <summary>
    ''' Created in ObtieneContexto. Every query, permission check and copy in this control runs
    ''' through it, so it also tracks the rows that the grid shows.
    ''' </summary>
    Dim bd As parlamentoEntities

    ''' <summary>
    ''' Id of the source pay run. The constructor sets it first, and it is replaced whenever the
    ''' origin combo changes after the first load.
    ''' </summary>
    Friend _idNomina As Integer
    ''' <summary>
    ''' Chooses which entries the grid lists: "nominas" or "segsoc" for ordinary entries,
    ''' "liquidaciones" for settlement entries.
    ''' </summary>
    Friend _NominaLiquidacion As String
    ''' <summary>
    ''' Stays False until ObtieneDataContext has completed once. cbNominaOrigen_EditValueChanged
    ''' reads it.
    ''' </summary>
    Private ObtieneDataContextEstablecido As Boolean

    ''' <summary>
    ''' WithEvents lets apCL_Cargado handle the host's Cargado event once the host is passed in
    ''' through EstableceApCabLin.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

#Region "IApCabLin"
    ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Copias Incidencias"
        End Get
    End Property

    ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            ' An empty index field fits ObtieneDataContext, which ignores the index value it
            ' receives and reads _idNomina instead.
            Return ""
        End Get
    End Property

    ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "NOMINAS"
        End Get
    End Property

    Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Other members use bd, so this must run before them.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Consultas)
        Return bd
    End Function

    Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Needs both bd and apCL to be set already. Permissions are read for the host's current
        ' user under a fixed key.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return "Copia Incidencias"
    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado

        ' These buttons are hidden because copying saves through its own button.
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        ' The copy button is built in code at load time and not declared in XAML.
        Dim btCopiarIncidenciasdeUnMesenOtro As New BarButtonItem With {.Name = "btCopiarIncidenciasdeUnMesenOtro", _
                                                            .Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png")), _
                                                                    .Hint = "Copiar Incidencias de una nomina en otra", .IsEnabled = True}

        apCL.ContenedorCL.BarraBotones.Items.Add(btCopiarIncidenciasdeUnMesenOtro)

        ' Adding the item to Items only registers it. The link placed in the first bar is what
        ' puts the button on screen, tied to it by the item's Name.
        Dim ilGenerar As New BarButtonItemLink With {.Name = "ilGenerar"}
        ilGenerar.BarItemName = btCopiarIncidenciasdeUnMesenOtro.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(ilGenerar)

        AddHandler btCopiarIncidenciasdeUnMesenOtro.ItemClick, AddressOf CopiarIncidenciasdeUnMesenOtro_ItemClick

    End Sub

    Private Sub CopiarIncidenciasdeUnMesenOtro_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Try
            If (cbNominaOrigen.EditValue Is Nothing) Or (cbNominaDestino Is Nothing) Then
                Throw New Exception("La nómina de origen y las nóminas de destino son obligatorias")
            End If

            Dim ListaIdNominaDestino As New List(Of Object)
            ListaIdNominaDestino = cbNominaDestino.EditValue

            If ListaIdNominaDestino Is Nothing OrElse ListaIdNominaDestino.Count = 0 Then
                Throw New Exception("La nómina de origen y las nóminas de destino son obligatorias")
            End If

            ' The origin EditValue is converted to an Integer here. The For Each loops below
            ' convert each Object in the destination list the same way.
            Dim IdNominaActual As Integer = cbNominaOrigen.EditValue
            Dim IdNominaDestino As Integer
            ' All checks run before any copy, so a rejected choice writes nothing.
            For Each IdNominaDestino In ListaIdNominaDestino
                If (IdNominaActual = IdNominaDestino) Then
                    Throw New Exception("La nómina no puede ser la misma")
                End If
            Next

            ' Only the rows selected in the grid are copied. The same list is passed unchanged to
            ' every destination.
            Dim ListaIncidencias As List(Of INCIDENCIAS) = gcIncidencias.ElementosSeleccionados.Cast(Of INCIDENCIAS)().ToList()
            If ListaIncidencias.Count = 0 Then
                Throw New Exception("No hay nada que copiar")
            End If

            ' Each destination is saved on its own. If a later destination fails, copies already
            ' saved to earlier ones stay in place.
            For Each IdNominaDestino In ListaIdNominaDestino
                CopiarIncidencias(bd, IdNominaActual, IdNominaDestino, ListaIncidencias)
            Next

            ' The count is per destination. For example, 5 entries copied to 3 pay runs inserts 15
            ' rows.
            DXMessageBox.Show(ListaIncidencias.Count.ToString + " incidencias de " + cbNominaOrigen.Text + " copiadas en " + cbNominaDestino.Text)

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        ' One list instance feeds both combos. It is ordered newest year first, then month
        ' ascending, then by the related enumeration description.
        Dim ListaNomina = (From N In bd.NOMINAS Order By N.AÑO Descending, N.MES, N.ENUMERACIONES1.DESCRIPCION).ToList

        cbNominaOrigen.ItemsSource = ListaNomina
        cbNominaDestino.ItemsSource = ListaNomina

        ' Preselects the origin. This raises EditValueChanged, but the flag is still False at this
        ' point, so the grid does not reload.
        cbNominaOrigen.EditValue = _idNomina

    End Sub

    Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        ' First throws if no pay run has this id.
        Dim NominaOrigen = (From N In bd.NOMINAS Where N.IDNOMINAS = _idNomina).First
        ' The check ignores case. "nominas" and "segsoc" both show the non-settlement entries. Any
        ' other type leaves the grid as it was.
        If _NominaLiquidacion.ToLower = "nominas" Or _NominaLiquidacion.ToLower = "segsoc" Then
            ' The sort by the person's name runs in memory, after the query has loaded the rows.
            Dim ListaIncidencias = (From B In bd.INCIDENCIAS Where B.IDNOMINA = _idNomina And B.ESDELIQUIDACION = False).ToList.OrderBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE).ToList
            gcIncidencias.ItemsSource = ListaIncidencias
        ElseIf _NominaLiquidacion.ToLower = "liquidaciones" Then
            Dim ListaIncidencias = (From B In bd.INCIDENCIAS Where B.IDNOMINA = _idNomina And B.ESDELIQUIDACION = True).ToList.OrderBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE).ToList
            gcIncidencias.ItemsSource = ListaIncidencias
        End If

        ObtieneDataContextEstablecido = True

        ' The grid gets its rows directly through ItemsSource, so the host receives no data
        ' context object.
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' The id and the type are stored before InitializeComponent, so they are already in place for
    ''' the host's later calls.
    ''' </summary>
    Sub New(idNomina As Integer, Tipo As String)
        _idNomina = idNomina
        _NominaLiquidacion = Tipo
        InitializeComponent()
    End Sub

    Private Sub cbNominaOrigen_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)

        ' Setting EditValue while filling the combos fires this event. The flag stops a reload
        ' before the first ObtieneDataContext has run.
        If ObtieneDataContextEstablecido Then
            ' Once the first load has run, choosing a new origin repoints _idNomina and refreshes
            ' the grid with that pay run's entries.
            _idNomina = cbNominaOrigen.EditValue

            ObtieneDataContext(Nothing)

        End If
    End Sub

End Class
