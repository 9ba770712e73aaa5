' Lets a user pick a payroll period, mark people in a grid and run `Calculos.liquidaciones` for
' the marked ones, inside a zendaVex `ApCabLin` container that calls the interface members below.
' `ObtieneContexto` is the only place `bd` is assigned, so every query here depends on it having
' run first. `ObtieneDataContext` fills `cbNomina`, and choosing a period loads people through
' `ObtienePersonas`. The "Generar" checkbox column is unbound, with its state held in
' `ElementosSeleccionados` keyed by `IDPERSONA`. The toolbar buttons added in `apCL_Cargado`
' either invert those marks or send the marked ids to the calculation, whose result fills
' `gcLiquidaciones`.
Imports bdParlamento
Public Class ucGenerarLiquidaciones
    Implements zendaVex.IApCabLin
    Private bd As parlamentoEntities
    Private WithEvents apCL As zendaVex.ApCabLin

    Public ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Generar Liquidaciones"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto
        ' Connects to the first database in the connection data and keeps the context in `bd` for
        ' the later queries and for `ObtienePermisos`.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.SqlInicial, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        ' Needs both `bd` (from `ObtieneContexto`) and `apCL` (from `EstableceApCabLin`), so it
        ' fails if called before either.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Return ""
    End Function

    'Unboud
    Private ElementosSeleccionados As New zendaVex.SelectionHelper(Of Integer)

    Private Sub GenerarLiquidacion_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            ' Commits any open cell edit first, so that a checkbox the user just toggled reaches
            ' `ElementosSeleccionados` before the marked ids are read.
            tvPersonas.CommitEditing()
            If cbNomina.EditValue Is Nothing Then Throw New Exception("Seleccione antes el mes de la liquidación a generar")
            Dim listado As List(Of Integer) = ObtieneDataSource()
            ' The period id is taken from the combo's edit value through its text form, and the
            ' whole list of marked ids is passed in one call.
            Dim mio As New Calculos.liquidaciones(CInt(cbNomina.EditValue.ToString()), listado, apCL.dcn.BasesDatos(0), True)
            mio.Iniciar()
            ' The calculation reports failure through its `ex` field instead of throwing, so it is
            ' rethrown here to reach the warning box below.
            If mio.ex IsNot Nothing Then Throw mio.ex
            gcLiquidaciones.ItemsSource = mio.ResultadoCalculo
        Catch ex As Exception
            ' Validation errors, including the "mark people first" error from `ObtieneDataSource`,
            ' end up here as a warning dialog.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the container loads: it hides the standard save, delete, new and state items, then
    ''' adds the invert and generate buttons. Errors are only written to debug output, so a failure
    ''' can leave the toolbar half built.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        'Borramos los botones 
        Try
            apCL.ContenedorCL.btGuardar.IsVisible = False
            apCL.ContenedorCL.btEliminar.IsVisible = False
            apCL.ContenedorCL.btNuevo.IsVisible = False
            apCL.ContenedorCL.siEstado.IsVisible = False
            Dim Fila As New DevExpress.Xpf.Bars.BarButtonItem With {
                    .Name = "btInvertir",
                    .Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://siteoforigin:,,,/Resources/Invertir-25.png")),
                    .Hint = "Invertir Seleccion",
                          .IsEnabled = True
                }
            apCL.ContenedorCL.BarraBotones.Items.Add(Fila)
            ' A link finds its item by `BarItemName`, so the item has to be in `Items` and carry a
            ' unique `Name` before the link is added to the first bar.
            Dim link As New DevExpress.Xpf.Bars.BarButtonItemLink With {.Name = "ilInvertir", .BarItemName = Fila.Name}
            apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(link)
            AddHandler Fila.ItemClick, AddressOf Invertir_ItemClick

            Dim GenerarLiquidacion = New DevExpress.Xpf.Bars.BarButtonItem With {
                    .Name = "btGenerar",
                    .Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v23.2;component/GrayScaleImages/Arrows/Next_16x16.png")),
                    .Hint = "Generar Liquidaciones de personas seleccionadas",
                          .IsEnabled = True
                }
            apCL.ContenedorCL.BarraBotones.Items.Add(GenerarLiquidacion)
            Dim linkGeneral As New DevExpress.Xpf.Bars.BarButtonItemLink With {.Name = "ilGenerar", .BarItemName = GenerarLiquidacion.Name}
            apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Add(linkGeneral)
            AddHandler GenerarLiquidacion.ItemClick, AddressOf GenerarLiquidacion_ItemClick
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try

    End Sub
    'Unboud
    Private Sub CustomUnboudColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs)
        ' Only the "generar" column is handled, matched case-insensitively. Its value lives in
        ' `ElementosSeleccionados` rather than in `PERSONAS`, so marks stay tied to the person id
        ' even when `gcPersonas` is reloaded for another period.
        If e.Column.FieldName.ToLower = "generar" Then
            Dim idPersona = CInt(e.GetListSourceFieldValue("IDPERSONA"))

            If e.IsGetData Then
                e.Value = ElementosSeleccionados.GetIsSelected(idPersona)
            End If
            If e.IsSetData Then
                ' Writes from the grid, including those made by `Invertir_ItemClick` through
                ' `SetCellValue`, arrive here and update the mark for this id.
                ElementosSeleccionados.SetIsSelected(e.Source.GetRowHandleByListIndex(e.ListSourceRowIndex), idPersona, CBool(e.Value))
            End If
        End If
    End Sub

    Private Sub Invertir_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            tvPersonas.CommitEditing()
            ' Assumes the grid source is the `List(Of PERSONAS)` set in `ObtienePersonas`; any
            ' other source type makes the cast fail, and the error only goes to debug output.
            Dim listadoPersonas As List(Of PERSONAS) = gcPersonas.ItemsSource
            Dim idPersona As Integer
            For i As Integer = 0 To listadoPersonas.Count - 1
                idPersona = listadoPersonas(i).IDPERSONA
                Dim valorSeleccionado As Boolean = Not ElementosSeleccionados.GetIsSelected(idPersona)
                Dim rowHandle As Integer = gcPersonas.GetRowHandleByListIndex(i)
                ' Flips the mark only for rows whose handle is an expanded group row or sits at
                ' level 0; other rows keep their current mark.
                If gcPersonas.IsGroupRowExpanded(rowHandle) Or gcPersonas.GetRowLevelByRowHandle(rowHandle) = 0 Then
                    gcPersonas.SetCellValue(rowHandle, "Generar", valorSeleccionado)
                End If

            Next
            gcPersonas.RefreshData()

        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try

    End Sub
    Private Function ObtieneDataSource() As List(Of Integer)
        Dim listadoPersonas As List(Of PERSONAS) = gcPersonas.ItemsSource
        ' Filters the people currently shown by their mark, so marks left over for ids not in this
        ' list are ignored.
        Dim listadoSeleccionado = listadoPersonas.Where(Function(p) ElementosSeleccionados.GetIsSelected(p.IDPERSONA))
        Dim SoloIDs = From p In listadoSeleccionado Select p.IDPERSONA
        ' An empty selection throws, and the caller turns this into a warning instead of starting
        ' a calculation with no people.
        If SoloIDs.Count = 0 Then
            Throw New Exception("Marque primero las personas a las que quiere generar la liquidación (Columna Generar)")
        End If
        Return SoloIDs.ToList
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares
        ' Loads the lookup lists for the contract combo and for three enumeration groups
        ' identified by their group code.
        Dim contratos = (From cs In bd.CONTRATOS Select cs).ToList
        cbContrato.ItemsSource = contratos
        Dim tipoPeriodoTramo = (From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPPERTRAM" Select enumeracion).ToList
        cbTipoPeriodoTramo.ItemsSource = tipoPeriodoTramo
        Dim tipoLiquidacion = (From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPLIQ" Select enumeracion).ToList
        cbTipoLiquidacion.ItemsSource = tipoLiquidacion
        Dim estadoSIltra = (From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPESTSIL" Select enumeracion).ToList
        cbEstado.ItemsSource = estadoSIltra
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext

        ' Offers only periods with `IDTIPO` 95, newest year and month first, then by description.
        Dim nominas = (From n In bd.NOMINAS Where n.IDTIPO = 95 Order By n.AÑO Descending, n.MES Descending, n.DESCRIPCION).ToList
        Me.cbNomina.ItemsSource = nominas

        Return nominas

    End Function

    Private Sub cbNomina_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbNomina.EditValueChanged
        ' Clearing the combo does not reload, so the grid keeps the previous period's people.
        If e.NewValue IsNot Nothing Then ObtienePersonas()
    End Sub
    Sub ObtienePersonas()

        Dim idnom As Integer = CInt(cbNomina.EditValue)
        ' `First` throws if no enumeration has this code.
        Dim idTipoAltoCargo = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION
        ' Selects people of that type whose allowance start date is set and who have no allowance
        ' end date.
        Dim personas = (From p In bd.PERSONAS Where
                            (p.IDTIPO = idTipoAltoCargo) And (p.FECHABAJADIETAS Is Nothing) And p.FECHAALTADIETAS IsNot Nothing).ToList
        Dim personasIncidencia = (From x In bd.INCIDENCIAS Where
           x.ESDELIQUIDACION And x.IDNOMINA = idnom Select persona = x.PERSONAS).ToList
        ' Adds people with a liquidation incidence in the chosen period; `Union` drops people
        ' found in both lists because entities from the same context are the same instances, and
        ' the result is sorted by name.
        Dim personasFinal = personas.Union(personasIncidencia).OrderBy(Function(x) x.APELLIDOSNOMBRE).ToList

        Me.gcPersonas.ItemsSource = personasFinal
    End Sub

End Class
