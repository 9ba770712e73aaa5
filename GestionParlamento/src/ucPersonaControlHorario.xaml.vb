' Edits a person's time-tracking record inside a zendaVex.ApCabLin host. The host must call
' EstableceApCabLin and ObtieneContexto first, then EstableceOrigenDatosAuxiliares for lookup
' lists and ObtieneDataContext to load the person and bind its child collections to the grids.
' Enlazar and the "new" buttons open detail controls for a grid's current row, or for a new row of
' the person, through AbrirUcCL. Before saving, changes to remote-work weekdays are checked
' against existing punches, using flags copied at load. After saving, the person's cards are
' stored. After deletion, clock entries are removed using the id and NIF captured just before.
Imports System.ComponentModel
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraRichEdit.Fields
Imports GestionParlamento.Comun
Imports GestionParlamento.dxwInicio
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports bdParlamento
Imports norbeno.Extensiones.StringExtensions
Imports System.Data.SqlClient
Imports System.Data
Imports System.Drawing


Partial Public Class ucPersonaControlHorario
    Implements zendaVex.IApCabLin
    ''' <summary>
    ''' Entity context created in ObtieneContexto and shared by every query, load and helper call in
    ''' this control, so ObtieneContexto must run before any of them.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities

    ''' <summary>
    ''' Host assigned in EstableceApCabLin; WithEvents lets the Handles clauses below attach to its
    ''' events once it is set.
    ''' </summary>
    Private WithEvents apCL As zendaVex.ApCabLin

    ''' <summary>
    ''' Captured in AntesEliminar so that DespuesEliminar still has the deleted person's id and NIF
    ''' to pass to EliminaPersonaRelojes.
    ''' </summary>
    Private IDPERSONA As Integer, NIF As String
    ''' <summary>
    ''' Copy of each TELETRABAJO row's weekday flags as they were when loaded; AntesGuardar compares
    ''' the current flags against it to detect days that were unchecked.
    ''' </summary>
    Private listtlalm As New List(Of teletrabajoalm)
    Private TotalAgrupado As TimeSpan

    ''' <summary>
    ''' Runs before deletion, while apCL.DataContext still holds the person being removed.
    ''' </summary>
    Private Sub apCL_AntesEliminar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesEliminar
        Dim persona As bdParlamento.PERSONAS = DirectCast(apCL.DataContext, bdParlamento.PERSONAS)
        IDPERSONA = persona.IDPERSONA
        NIF = persona.NIF
    End Sub
    Private Sub apCL_DespuesEliminar(sender As Object) Handles apCL.DespuesEliminar
        EliminaPersonaRelojes(bd, IDPERSONA, NIF)
    End Sub
    Private Sub ucpersona_ValidarControl(ByVal sender As Object,
                 ByVal e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As zendaVex.ErrorValidacion,
                 ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
    End Sub
    ''' <summary>
    ''' Fixed values that describe this screen to the host: caption text, key field name and base
    ''' table name.
    ''' </summary>
    Public ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Control Horario"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            Return "IDPERSONA"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return "PERSONAS"
        End Get
    End Property
    ''' <summary>
    ''' Must run before any handler or method that touches apCL.
    ''' </summary>
    Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin

    End Sub
    ''' <summary>
    ''' Opens a new context on the first database listed in dcn, keeps it in bd and returns that
    ''' same instance, so the host and this control work on one context.
    ''' </summary>
    Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), 2, "", "")
        Return bd
    End Function
    ''' <summary>
    ''' Permissions are looked up under the fixed key "AP.PERSONACONTROLHORARIO" for the host's
    ''' current user.
    ''' </summary>
    Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.PERSONACONTROLHORARIO", apCL.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Tab title is NOMBRE and APELLIDOS joined by one space.
    ''' </summary>
    Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Dim persona As PERSONAS = apCL.DataContext
        Return persona.NOMBRE + " " + persona.APELLIDOS
    End Function
    ''' <summary>
    ''' The lower-cased FieldName of the column decides which grid's CurrentItem is read and which
    ''' detail control opens with that row's id. Any exception, such as no current row giving a null
    ''' cast, is swallowed, so nothing opens.
    ''' </summary>
    Private Sub apCL_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles apCL.Enlazar
        Try
            ' Lowered so matching ignores case; every Case label must therefore be written in
            ' lower case.
            Dim Ap As String = CType(Celda, DevExpress.Xpf.Grid.GridColumnData).Column.FieldName.ToLower
            Select Case Ap
                ' Horario column: opens ucHorarioPersona for the current schedule row.
                Case "horarios.descripcion"
                    Dim id As Integer = (CType(gcHorarios.CurrentItem, HORARIOSPERSONAS)).IDHORARIOPERSONA
                    Dim ap2 As New ucHorarioPersona
                    AbrirUcCL(ap2, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                              apCL.dsc, apCL.OtrosParametros, id, True)
                ' Incidence description column lives in the attendance grid, so the id comes from
                ' ASISTENCIAS.
                Case "incidenciascontrolhorario.descripcion"

                    Dim idas As Integer = CType(gcAsistencias.CurrentItem, ASISTENCIAS).IDASISTENCIA
                    Dim ap2 As New ucAsistencia
                    AbrirUcCL(ap2, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                              apCL.dsc, apCL.OtrosParametros, idas, True)
                ' Month-name column of the monthly hours grid.
                Case "nombremesaño"
                    Dim idas As Integer = CType(gcHorasMes.CurrentItem, HORASMES).IDHORAMES
                    Dim ap2 As New ucHoraMensual
                    AbrirUcCL(ap2, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                              apCL.dsc, apCL.OtrosParametros, idas, True)
                ' Card number column of the cards grid.
                Case "numerotarjeta"
                    Dim idta As Integer = CType(gcTarjetas.CurrentItem, TARJETAS).IDTARJETA
                    Dim ap2 As New ucTarjeta
                    AbrirUcCL(ap2, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                              apCL.dsc, apCL.OtrosParametros, idta, True)
                ' Time column of the punches grid.
                Case "hora"
                    Dim idta As Integer = CType(gcPicadas.CurrentItem, PICADAS).IDPICADA
                    Dim ap2 As New ucPicada
                    AbrirUcCL(ap2, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                              apCL.dsc, apCL.OtrosParametros, idta, True)
            End Select
        Catch ex As Exception

        End Try

    End Sub

    Property centros As List(Of norbeno.DescripcionValor)
    ''' <summary>
    ''' Fills the combo sources: language types and levels come from enumerations of groups "TIPIDI"
    ''' and "NIVIDI", and departments from the block below.
    ''' </summary>
    Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares
        cbTiposIdiomas.ItemsSource = (From enumeracion In bd.ENUMERACIONES
                                      Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPIDI"
                                      Select enumeracion).ToList
        cbNivelIdiomas.ItemsSource = (From enumeracion In bd.ENUMERACIONES
                                      Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "NIVIDI"
                                      Select enumeracion).ToList
        ' Collects each department id that has at least one person with a department and no
        ' FECHABAJA. For example, active people in departments 5, 5 and 8 give ixV = {5, 8};
        ' HasValue is filtered first, so each Key has a value.
        Dim ixV As New List(Of Integer)
        For Each gp In (From x In bd.PERSONAS Where x.IDDEPARTAMENTO.HasValue AndAlso Not x.FECHABAJA.HasValue).GroupBy(Function(x) x.IDDEPARTAMENTO).ToList()
            ixV.Add(gp.Key)
        Next
        ' Only enumerations whose CODIGO contains "DEP." and whose id is in ixV are offered,
        ' ordered by description, so departments with no active people are left out.
        cbDepartamentoPermisos.ItemsSource = (From x In bd.ENUMERACIONES Where x.CODIGO.Contains("DEP.") AndAlso ixV.Any(Function(y) y = x.IDENUMERACION) Order By x.DESCRIPCION).ToList

    End Sub

    ''' <summary>
    ''' Nothing as the key gives a new unsaved PERSONAS; otherwise First loads the person and throws
    ''' if no row has that id.
    ''' </summary>
    Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext
        Dim persona As bdParlamento.PERSONAS
        If ValorCampoIndice Is Nothing Then
            persona = New PERSONAS
        Else
            Dim Id = CInt(ValorCampoIndice)
            persona = (From p In bd.PERSONAS Where p.IDPERSONA = Id).First
        End If

        ' A person with no photo file gets a new FICHEROS of the type whose code is "TIPFIC.FOTO"
        ' (First throws if that enumeration is missing), and the image editor is bound to the
        ' person only in this branch.
        If Not persona.IDFICHEROFOTO.HasValue Then
            Dim idTipoFoto = bd.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPFIC.FOTO").First.IDENUMERACION 'Ponemos el Tipo de fichero en Foto
            Dim ficFoto As New FICHEROS With {.DESCRIPCION = "Foto", .IDTIPO = idTipoFoto}
            persona.FICHEROS = ficFoto 'Creamos el nuevo Fichero
            Foto.DataContext = persona  'Enlazamos el datacontext del imageEdit al fichero 

        End If
        ' Child collections are bound directly, so grid edits change the context's entities and
        ' are written when the host saves.
        apCL.DataContext = persona
        gcAsistencias.ItemsSource = persona.ASISTENCIAS
        gcHorarios.ItemsSource = persona.HORARIOSPERSONAS
        gcPicadas.ItemsSource = persona.PICADAS

        gcTarjetas.ItemsSource = persona.TARJETAS
        gcIdiomas.ItemsSource = persona.IDIOMAS
        gcTeletrabajo.ItemsSource = persona.TELETRABAJO

        gcHorasMes.ItemsSource = persona.HORASMES
        gcHorasExtras.ItemsSource = persona.HORASEXTRAS
        gcDiasCompensarPersonas.ItemsSource = persona.DIASACOMPENSARPERSONAS

        gcExcepcionesPermisos.ItemsSource = persona.EXCEPCIONESPERMISOS
        gcExcepcionesIncidencias.ItemsSource = persona.EXCEPCIONESINCIDENCIAS

        ' Copies the loaded weekday flags per IDTELETRABAJO. Rows added later have no entry here,
        ' which AntesGuardar allows for.
        For Each tele In persona.TELETRABAJO.ToList
            Dim tlalm2 As New teletrabajoalm
            listtlalm.Add(tlalm2)
            tlalm2.idteletrabajo = tele.IDTELETRABAJO
            tlalm2.lunes = tele.LUNES
            tlalm2.martes = tele.MARTES
            tlalm2.miercoles = tele.MIERCOLES
            tlalm2.jueves = tele.JUEVES
            tlalm2.viernes = tele.VIERNES
        Next

        Return persona

    End Function

    ''' <summary>
    ''' Decodes the stored photo bytes, rotates 90 degrees clockwise and re-encodes as PNG whatever
    ''' the original format was, then replaces FICHERO. Decoding errors are shown in a message box
    ''' and leave the bytes unchanged.
    ''' </summary>
    Private Sub btRotar_Click(sender As Object, e As RoutedEventArgs)
        Dim persona As PERSONAS = apCL.DataContext
        If persona.FICHEROS IsNot Nothing AndAlso persona.FICHEROS.FICHERO IsNot Nothing Then
            Try
                Using msOrigen As New MemoryStream(persona.FICHEROS.FICHERO), foto As System.Drawing.Image = System.Drawing.Image.FromStream(msOrigen), ms As New MemoryStream
                    foto.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    foto.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                    persona.FICHEROS.FICHERO = ms.ToArray
                End Using
            Catch ex As Exception
                DXMessageBox.Show(ex.Message, "Error")
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Looks up the template by id (First throws if it is absent). For code "SALHOR2" it also opens
    ''' ucSalHor with a one-person list; other codes do nothing extra here.
    ''' </summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla

        Dim idplantill2 = idPlantilla
        Dim plantilla = bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = idplantill2)
        Dim persona As PERSONAS = CType(apCL.DataContext, PERSONAS)

        Dim pers As New List(Of PERSONAS)
        pers.Add(persona)
        Select Case plantilla.CODIGO

            Case "SALHOR2"

                Dim cp As New ucSalHor
                cp.lp = pers
                AbrirUcCL(cp, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc,
                          apCL.OtrosParametros, Nothing, True)

            Case Else


        End Select
        ' Runs for every template code, SALHOR2 included, showing the printouts for just the
        ' current person.
        Dim listapersonas As New List(Of PERSONAS)
        listapersonas.Add(apCL.DataContext)
        MuestraImpresos(bd, idPlantilla, listapersonas, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)

    End Sub

    ''' <summary>
    ''' Saves first, and a True result from Guardar ends the handler before anything opens. The new
    ''' attendance control then receives the person's IDPERSONA.
    ''' </summary>
    Private Sub btNuevaAsistencia_ItemClick(sender As Object, e As ItemClickEventArgs)
        If apCL.Guardar(Nothing, Nothing, True, True) Then Exit Sub
        Dim persona As PERSONAS = Me.DataContext
        Dim asistencia As New ucAsistencia With {.IDPERSONA = persona.IDPERSONA}
        AbrirUcCL(asistencia, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                  apCL.dsc, apCL.OtrosParametros, Nothing, True)
    End Sub

    ''' <summary>
    ''' Opens the same ucAsistencia control as btNuevaAsistencia, pre-set with the person's id.
    ''' </summary>
    Private Sub btNuevaExcepcionIncidencia_ItemClick(sender As Object, e As ItemClickEventArgs)
        If apCL.Guardar(Nothing, Nothing, True, True) Then Exit Sub
        Dim persona As PERSONAS = Me.DataContext
        Dim ei As New ucAsistencia
        ei.IDPERSONA = persona.IDPERSONA
        AbrirUcCL(ei, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                  apCL.dsc, apCL.OtrosParametros, Nothing, True)
    End Sub

    ''' <summary>
    ''' Same save-then-open pattern, for a new schedule assignment.
    ''' </summary>
    Private Sub btNuevoHorario_ItemClick(sender As Object, e As ItemClickEventArgs)
        If apCL.Guardar(Nothing, Nothing, True, True) Then Exit Sub
        Dim persona As PERSONAS = Me.DataContext
        Dim horarioPersona As New ucHorarioPersona With {.IDPERSONA = persona.IDPERSONA}
        AbrirUcCL(horarioPersona, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                  apCL.dsc, apCL.OtrosParametros, Nothing, True)
    End Sub

    ''' <summary>
    ''' Same save-then-open pattern, for a new card.
    ''' </summary>
    Private Sub btNuevaTarjeta_ItemClick(sender As Object, e As ItemClickEventArgs)
        If apCL.Guardar(Nothing, Nothing, True, True) Then Exit Sub
        Dim persona As PERSONAS = Me.DataContext
        Dim tarjeta As New ucTarjeta With {.IDPERSONA = persona.IDPERSONA}
        AbrirUcCL(tarjeta, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                  apCL.dsc, apCL.OtrosParametros, Nothing, True)
    End Sub

    ''' <summary>
    ''' Same save-then-open pattern, for a new monthly hours row.
    ''' </summary>
    Private Sub btNuevaHoraMensual_ItemClick(sender As Object, e As ItemClickEventArgs)
        If apCL.Guardar(Nothing, Nothing, True, True) Then Exit Sub
        Dim persona As PERSONAS = Me.DataContext
        Dim tarjeta As New ucHoraMensual With {.IDPERSONA = persona.IDPERSONA}
        AbrirUcCL(tarjeta, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                  apCL.dsc, apCL.OtrosParametros, Nothing, True)
    End Sub

    ''' <summary>
    ''' Same save-then-open pattern, for a new punch.
    ''' </summary>
    Private Sub btNuevaPicada_ItemClick(sender As Object, e As ItemClickEventArgs)
        If apCL.Guardar(Nothing, Nothing, True, True) Then Exit Sub
        Dim persona As PERSONAS = Me.DataContext
        Dim picada As New ucPicada With {.IDPERSONA = persona.IDPERSONA}
        AbrirUcCL(picada, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0,
                  apCL.dsc, apCL.OtrosParametros, Nothing, True)
    End Sub


    ''' <summary>
    ''' Runs after each save, passing the shared context and the current person to
    ''' AlmacenaPersonasTarjetas.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        AlmacenaPersonasTarjetas(bd, apCL.DataContext)
    End Sub

    ''' <summary>
    ''' Builds an overtime row from the editors and adds it to the person's HORASEXTRAS. It becomes
    ''' part of the context and is written on the next save. Any parse failure or empty editor shows
    ''' the message and adds nothing, because Add comes last.
    ''' </summary>
    Private Sub btAñadir_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim persona As PERSONAS = apCL.DataContext
            Dim hora As New HORASEXTRAS
            ' Invariant culture means the factor is read with "." as decimal separator, e.g.
            ' "1.5".
            hora.FACTOR = Decimal.Parse(CStr(teFactor.EditValue), CultureInfo.InvariantCulture)
            hora.FECHAHORAINICIO = CType(teFecha.EditValue, Date?)
            ' The hours text computed by the EditValueChanged handlers is parsed back into a
            ' TimeSpan through its ticks.
            Dim t As Long = HoraStringATimeSpan(teHoras.EditValue.ToString).Ticks
            hora.HORASASUMAR = New TimeSpan(t)
            hora.HORAINICIOSTRING = teHoraInicio.EditValue.ToString
            hora.HORAFINSTRING = teHoraFin.EditValue.ToString
            hora.DESCRIPCION = teDescripcion.EditValue
            persona.HORASEXTRAS.Add(hora)


        Catch ex As Exception
            DXMessageBox.Show(ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Recomputes the hours to add as (end − start) × factor. For example, start 08:00, end 10:30
    ''' and factor 1.5 give 150 min × 1.5 = 225 min, shown as 03:45. The same formula appears in the
    ''' three handlers, so keep them in step.
    ''' </summary>
    Private Sub teHorainicio_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teHoraInicio.EditValueChanged
        Try
            Dim horaI = HoraStringATimeSpan(teHoraInicio.EditValue.ToString)
            Dim horaF As TimeSpan = HoraStringATimeSpan(teHoraFin.EditValue.ToString)

            ' Strict comparison: equal start and end times are also rejected with the message
            ' below.
            If horaF.TotalMilliseconds > horaI.TotalMilliseconds Then
                ' Factor goes through Decimal with invariant culture, then Double, because
                ' TimeSpan.FromMilliseconds takes a Double.
                teHoras.EditValue = (TimeSpan.FromMilliseconds((horaF.TotalMilliseconds - horaI.TotalMilliseconds) * Convert.ToDouble(Decimal.Parse(teFactor.EditValue, CultureInfo.InvariantCulture))))
            Else
                Throw New Exception("LA HORA FINAL TIENE QUE SER SUPERIOR A LA HORA INICIAL")

            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message)

        End Try



    End Sub

    ''' <summary>
    ''' Same recomputation when the end time changes.
    ''' </summary>
    Private Sub teHoraFin_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teHoraFin.EditValueChanged
        Try
            Dim horaI = HoraStringATimeSpan(teHoraInicio.EditValue.ToString)
            Dim horaF As TimeSpan = HoraStringATimeSpan(teHoraFin.EditValue.ToString)
            If horaF.TotalMilliseconds > horaI.TotalMilliseconds Then
                teHoras.EditValue = (TimeSpan.FromMilliseconds((horaF.TotalMilliseconds - horaI.TotalMilliseconds) * Convert.ToDouble(Decimal.Parse(teFactor.EditValue, CultureInfo.InvariantCulture))))
            Else
                Throw New Exception("LA HORA FINAL TIENE QUE SER SUPERIOR A LA HORA INICIAL")

            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Same recomputation when the factor changes.
    ''' </summary>
    Private Sub tefactor_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFactor.EditValueChanged
        Try
            Dim horaI = HoraStringATimeSpan(teHoraInicio.EditValue.ToString)
            Dim horaF As TimeSpan = HoraStringATimeSpan(teHoraFin.EditValue.ToString)

            If horaF.TotalMilliseconds > horaI.TotalMilliseconds Then
                teHoras.EditValue = (TimeSpan.FromMilliseconds((horaF.TotalMilliseconds - horaI.TotalMilliseconds) * Convert.ToDouble(Decimal.Parse(teFactor.EditValue, CultureInfo.InvariantCulture))))
            Else
                Throw New Exception("LA HORA FINAL TIENE QUE SER SUPERIOR A LA HORA INICIAL")

            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Validates remote-work rows before saving. Every failure is written under the single key
    ''' "Almacenar-Teletrabajo", so a later failure overwrites an earlier one and only the last
    ''' message is reported.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
        Dim persona As PERSONAS = apCL.DataContext
        Dim hs As New Hashtable
        ' VALIDAMOS QUE HAYA PUESTO LA FECHA DE TELETRABAJO SI VA HAY QUE PONERLE LA FECHA SI LA VA A DEJAR COMO SIQUIERO
        If persona.PUEDETELETRABAJAR AndAlso Not persona.TELETRABAJO.Any(Function(x) x.FECHAINICIO IsNot Nothing) Then
            ' A person allowed remote work needs at least one TELETRABAJO row with FECHAINICIO
            ' set.
            hs("Almacenar-Teletrabajo") =
           "Si la persona teletrabaja es necesario que introduzca al menos una fecha de inicio en la pestaña de Teletrabajo"
        End If
        ' Vamos a mirar que los dias que quiere quitar en la nueva marcación no tenga antes de la fecha de inicio marcaciones vigentes 
        For Each tele In persona.TELETRABAJO.ToList
            ' A fresh teletrabajoalm stands in when there is no snapshot, i.e. an empty list or an
            ' IDTELETRABAJO not above 0, so the unchecked-day tests below compare against its
            ' default flags.
            Dim tlalm2 As New teletrabajoalm
            ' First throws if a row with a positive id has no snapshot entry.
            If (listtlalm.Count > 0) AndAlso (tele.IDTELETRABAJO > 0) Then tlalm2 = listtlalm.First(Function(x) x.idteletrabajo = tele.IDTELETRABAJO)    'Para la marca del nuevo teletrabajo cogemos aquella en cuestión
            ' In VB CInt(True) is −1, so the sum is minus the number of checked days. Math.Abs
            ' makes it positive: Monday and Wednesday checked give −2, so cnt is 2.
            Dim cnt = Math.Abs((1 * CInt(tele.LUNES)) + (1 * CInt(tele.MARTES)) + (1 * CInt(tele.MIERCOLES)) + (1 * CInt(tele.JUEVES)) + (1 * CInt(tele.VIERNES)))
            If cnt < 1 Then hs("Almacenar-Teletrabajo") = "Tiene que marcar al menos 1 dia de teletrabajo"
            ' A day checked at load and now unchecked is refused if the person has any punch on
            ' that weekday, from this row's FECHAINICIO on, whose incidence description contains
            ' "TELETRABAJO".
            If Not tele.LUNES AndAlso tlalm2.lunes Then
                Dim exist As Boolean = False
                ' The filter runs in the database; the weekday test runs in memory after ToList.
                For Each pica2 In bd.PICADAS.Where(Function(x) x.IDPERSONA = persona.IDPERSONA AndAlso x.HORA >= tele.FECHAINICIO AndAlso x.INCIDENCIASCONTROLHORARIO.DESCRIPCION.Contains("TELETRABAJO")).ToList
                    If pica2.HORA.Value.DayOfWeek = DayOfWeek.Monday Then exist = True
                Next
                If exist Then hs("Almacenar-Teletrabajo") = "No puedes desmarcar el Lunes como día de teletrabajo, hay picadas de teletrabajo posterior a la fecha de inicio"
            End If
            ' Same check for Tuesday.
            If Not tele.MARTES AndAlso tlalm2.martes Then
                Dim exist As Boolean = False
                For Each pica2 In bd.PICADAS.Where(Function(x) x.IDPERSONA = persona.IDPERSONA AndAlso x.HORA >= tele.FECHAINICIO AndAlso x.INCIDENCIASCONTROLHORARIO.DESCRIPCION.Contains("TELETRABAJO")).ToList
                    If pica2.HORA.Value.DayOfWeek = DayOfWeek.Tuesday Then exist = True
                Next
                If exist Then hs("Almacenar-Teletrabajo") = "No puedes desmarcar el Martes como día de teletrabajo, hay picadas de teletrabajo posterior a la fecha de inicio"
            End If
            ' Same check for Wednesday.
            If Not tele.MIERCOLES AndAlso tlalm2.miercoles Then
                Dim exist As Boolean = False
                For Each pica2 In bd.PICADAS.Where(Function(x) x.IDPERSONA = persona.IDPERSONA AndAlso x.HORA >= tele.FECHAINICIO AndAlso x.INCIDENCIASCONTROLHORARIO.DESCRIPCION.Contains("TELETRABAJO")).ToList
                    If pica2.HORA.Value.DayOfWeek = DayOfWeek.Wednesday Then exist = True
                Next
                If exist Then hs("Almacenar-Teletrabajo") = "No puedes desmarcar el Miercoles como día de teletrabajo, hay picadas de teletrabajo posterior a la fecha de inicio"
            End If
            ' Same check for Thursday.
            If Not tele.JUEVES AndAlso tlalm2.jueves Then
                Dim exist As Boolean = False
                For Each pica2 In bd.PICADAS.Where(Function(x) x.IDPERSONA = persona.IDPERSONA AndAlso x.HORA >= tele.FECHAINICIO AndAlso x.INCIDENCIASCONTROLHORARIO.DESCRIPCION.Contains("TELETRABAJO")).ToList
                    If pica2.HORA.Value.DayOfWeek = DayOfWeek.Thursday Then exist = True
                Next
                If exist Then hs("Almacenar-Teletrabajo") = "No puedes desmarcar el Jueves como día de teletrabajo, hay picadas de teletrabajo posterior a la fecha de inicio"
            End If
            ' Same check for Friday.
            If Not tele.VIERNES AndAlso tlalm2.viernes Then
                Dim exist As Boolean = False
                For Each pica2 In bd.PICADAS.Where(Function(x) x.IDPERSONA = persona.IDPERSONA AndAlso x.HORA >= tele.FECHAINICIO AndAlso x.INCIDENCIASCONTROLHORARIO.DESCRIPCION.Contains("TELETRABAJO")).ToList
                    If pica2.HORA.Value.DayOfWeek = DayOfWeek.Friday Then exist = True
                Next
                If exist Then hs("Almacenar-Teletrabajo") = "No puedes desmarcar el Viernes como día de teletrabajo, hay picadas de teletrabajo posterior a la fecha de inicio"
            End If
        Next

        ' Any collected message cancels the save and hands the messages back to the host.
        If hs.Count > 0 Then
            Cancelar = True
            MensajesError = hs
        End If
    End Sub

    Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado
    End Sub



    Private Sub apCL_EstadoCambiado(EstadoAnterior As zendaVex.EstadosCablin, EstadoNuevo As zendaVex.EstadosCablin) Handles apCL.EstadoCambiado
    End Sub

    Private Sub gcTeletrabajo_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles gcTeletrabajo.DataContextChanged
    End Sub

    ''' <summary>Custom summary of the overtime hours (Rejillas.SumaHoras).</summary>
    Private Sub gcHorasExtras_CustomSummary(sender As Object, e As DevExpress.Xpf.Grid.CustomSummaryEventArgs)
        Rejillas.SumaHoras(e)
    End Sub

End Class
