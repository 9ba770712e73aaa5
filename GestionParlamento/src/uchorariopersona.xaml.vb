' Edits one person's working-hours assignment record inside the ApCabLin editing container,
' supplying the table, key field, title, permissions and data that the container asks for through
' its interface. The container first hands itself over via EstableceApCabLin. ObtieneContexto then
' opens the entity context held in bd, which the permission lookup, the combo sources and record
' loading all read afterwards, so that call must come first. ObtieneDataContext loads or creates
' the record and binds it to the container, the photo and the temporary-shift grid. It also
' registers the one custom action, which apCL_EjecutarAccion later runs to copy the schedule
' across a date range.
Imports bdParlamento
Imports System.Drawing
Imports System.IO
Imports zendaVex

Public Class ucHorarioPersona
    Implements zendaVex.IApCabLin
    ''' <summary>
    ''' Entity context created in ObtieneContexto and shared by every data access here; it stays
    ''' Nothing until that call.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' Container set by EstableceApCabLin; its events are handled below, and its DataContext holds
    ''' the current HORARIOSPERSONAS record.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Person that a new record is created for; it must be set before ObtieneDataContext is called
    ''' with no key, since that method's First throws when no person matches.
    ''' </summary>
    Friend IDPERSONA As Integer

#Region "PROPIEDADES"

    Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl

    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Horario"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDHORARIOPERSONA"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "HORARIOSPERSONAS"
        End Get
    End Property

#End Region
#Region "INTERFAZ"

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Dim p As Permisos
        ' Permissions come from the shared lookup under the AP.ADMINISTRATIVOS key for the
        ' container's current user, and Nuevos is then forced to False whatever the lookup
        ' returned.
        p = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
        p.Nuevos = False
        Return p
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim persona As HORARIOSPERSONAS
        persona = apCL.DataContext
        ' Joins the key, name and surnames with single spaces, so key 15 gives "15 <name>
        ' <surnames>"; a record not yet saved shows the default Integer key of 0.
        Return persona.IDHORARIOPERSONA & " " & persona.PERSONAS.NOMBRE & " " & persona.PERSONAS.APELLIDOS
    End Function

    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar

    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Each combo gets a list materialized now from bd; the enumeration combos are filtered by
        ' their group code, and both schedule combos list the same HORARIOS ordered by
        ' description.
        cbTardeObligatoria.ItemsSource = (From enumeracion In bd.ENUMERACIONES Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPPER" Select enumeracion).ToList
        cbTurno.ItemsSource = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "DIALAB" Select x).ToList
        cbHorario.ItemsSource = (From x In bd.HORARIOS Order By x.DESCRIPCION Select x).ToList
        cbHorarioDescripcion.ItemsSource = (From x In bd.HORARIOS Order By x.DESCRIPCION Select x).ToList
        cbTurnoHorario.ItemsSource = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "TURHOR" Select x).ToList
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Registers the only custom action and preselects it; its idAccion of 1 is the case
        ' apCL_EjecutarAccion handles.
        Dim acciones = New List(Of Accion)
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "COPIAR HORARIO ENTRE FECHAS"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = acciones
        apCL.ContenedorCL.beAcciones.EditValue = acciones.First.idAccion

        Dim dato As HORARIOSPERSONAS
        If ValorCampoIndice Is Nothing Then
            ' A new record gets the stored IDPERSONA, its PERSONAS navigation loaded from bd, and
            ' zero for the four extra-hour start and end fields and the lactation-hours field.
            dato = New HORARIOSPERSONAS
            dato.IDPERSONA = IDPERSONA
            dato.PERSONAS = (From x In bd.PERSONAS Where x.IDPERSONA = IDPERSONA).First
            dato.HORAFINEXTRA1_D = 0
            dato.HORAFINEXTRA2_D = 0
            dato.HORAINICIOEXTRA1_D = 0
            dato.HORAINICIOEXTRA2_D = 0
            dato.HORASLACTANCIA_D = 0
        Else
            ' An existing key is converted with CInt and the record is fetched by it; First throws
            ' if no row has that key.
            Dim idHorarioPersona As Integer = CInt(ValorCampoIndice)
            dato = (From p In bd.HORARIOSPERSONAS Select p Where p.IDHORARIOPERSONA = idHorarioPersona).First
        End If

        ' The photo binds to the person and the grid to the record's temporary shifts, so both
        ' follow whichever record was just loaded.
        Foto.DataContext = dato.PERSONAS
        apCL.DataContext = dato
        gcTurnos.ItemsSource = dato.TURNOSTEMPORALES
        Return dato
    End Function

    Private Sub btRotar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Dim dato As PERSONAS
        ' The container's DataContext is normally a HORARIOSPERSONAS, whose person is used;
        ' otherwise the DataContext itself is taken as the PERSONAS.
        Dim horario As HORARIOSPERSONAS = TryCast(apCL.DataContext, HORARIOSPERSONAS)
        dato = If(horario Is Nothing, apCL.DataContext, horario.PERSONAS)
        If Not dato.FICHEROS Is Nothing Then
            If Not dato.FICHEROS.FICHERO Is Nothing Then
                Try
                    ' Decodes the stored bytes, rotates them 90 degrees clockwise and re-encodes
                    ' them as PNG whatever the original format, replacing FICHERO; nothing happens
                    ' when there is no file or no bytes, and any decoding error is shown in a
                    ' message box.
                    Using Imagen As Image = Image.FromStream(New MemoryStream(dato.FICHEROS.FICHERO))
                        Imagen.RotateFlip(RotateFlipType.Rotate90FlipNone)
                        Dim ms As New MemoryStream
                        Imagen.Save(ms, Imaging.ImageFormat.Png)
                        dato.FICHEROS.FICHERO = ms.ToArray
                    End Using
                Catch ex As Exception
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
                End Try
            End If
        End If
    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Dim lista = New List(Of PERSONAS)
        Dim horario As HORARIOSPERSONAS = TryCast(apCL.DataContext, HORARIOSPERSONAS)
        ' The template printer takes a list, so the current person, resolved as in btRotar_Click,
        ' is wrapped as its single element.
        lista.Add(If(horario Is Nothing, apCL.DataContext, horario.PERSONAS))
        Comun.MuestraImpresos(bd, idPlantilla, lista, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    ' The assignment is saved first, then copied to the dates asked for.
                    If apCL.Guardar(Nothing, Nothing, True, True) Then Exit Sub
                    Dim w As New dxwGenerarAsistenciaEntreFechas With {.Title = "Copiar horario entre fechas"}
                    w.tbPregunta.Text = "Copiar el horario de la persona a las fechas"
                    If w.ShowDialog() = True Then
                        ' The copy runs only when the dialog is confirmed, and the count it
                        ' returns is reported, so 5 gives "5 horarios generados"; exceptions from
                        ' saving, the dialog or the copy all end in the same message box.
                        Dim n As Integer = Comun.CopiaHorarioEntreFechas(bd, apCL.DataContext, w.FechaInicio, w.FechaFin)
                        DevExpress.Xpf.Core.DXMessageBox.Show(n.ToString & " horarios generados", "Atención")
                    End If
                Catch ex As Exception
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub

    Private Sub DXTabPersonal_SelectionChanged(sender As Object, e As DevExpress.Xpf.Core.TabControlSelectionChangedEventArgs) Handles DXTabPersonal.SelectionChanged

    End Sub
#End Region
End Class
