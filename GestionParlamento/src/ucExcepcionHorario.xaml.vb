' Provides the editor for one schedule-exception row that belongs to the schedule whose id is
' passed to the constructor, plugged into the ApCabLin host through IApCabLin. The host hands over
' its controller via EstableceApCabLin and opens the data context via ObtieneContexto. That call
' stores the context in bd, and ObtienePermisos and ObtieneDataContext both query bd, so it has to
' come first. ObtieneDataContext either builds a new row seeded from the parent schedule or loads
' an existing row by key. The AntesGuardar handler then checks every time pair and section factor
' on the row before it is saved, cancelling the save and recording an error for each check that
' fails.
Imports bdParlamento
Imports zendaVex

Public Class ucExcepcionHorario
    Implements IApCabLin
    ''' <summary>
    ''' Assigned only in ObtieneContexto; until then, ObtienePermisos and ObtieneDataContext have no
    ''' context to query.
    ''' </summary>
    Dim bd As parlamentoEntities

#Region "ApCabLin"
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to its AntesGuardar and ValidarControl
    ''' events. Its DataContext is read throughout as the EXCEPCIONESHORARIOS row being edited.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
#End Region

#Region "Identificación"
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Excepción Horario"
        End Get
    End Property

    ''' <summary>
    ''' Names the key column whose value reaches ObtieneDataContext as ValorCampoIndice.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDEXCEPCIONHORARIO"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "EXCEPCIONESHORARIOS"
        End Get
    End Property

#End Region

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto
        ' Uses the first database of the client connection data at the normal log level, with
        ' empty strings for the last two arguments.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        ' Permissions are looked up for the "AP.ADMINISTRATIVOS" key and the current user, so both
        ' bd and apCL must already be set.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Dim exc = CType(apCL.DataContext, EXCEPCIONESHORARIOS)

        ' The string is built without a space before the bracket: description "Verano" and
        ' schedule 3 give "Verano(Horario:3)".
        Return exc.DESCRIPCION + "(Horario:" + _idHorario.ToString() + ")"
    End Function

    ''' <summary>
    ''' Fixed by the constructor for the control's lifetime; used to seed new rows and to build the
    ''' tab title.
    ''' </summary>
    Dim _idHorario As Int32

    ''' <summary>
    ''' Intentionally empty: this editor loads no auxiliary data sources.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext
        Dim exc As EXCEPCIONESHORARIOS

        ' Nothing means a new record. The parent schedule lookup uses First, so it throws if no
        ' HORARIOS row has _idHorario.
        If ValorCampoIndice Is Nothing Then
            exc = New EXCEPCIONESHORARIOS
            exc.IDHORARIO = _idHorario

            Dim horario = (From x In bd.HORARIOS Where x.IDHORARIO = _idHorario).First
            exc.DESCRIPCION = horario.DESCRIPCION
            ' Both factors start at 1 so that the factor checks in AntesGuardar pass unless the
            ' user clears them or sets them to 0.
            exc.TRAMO1FACTOR = 1
            exc.TRAMO2FACTOR = 1

        Else
            ' The Object key is converted implicitly to Int32 and copied into a local for the
            ' query. First throws if no row has that key.
            Dim ioq As Int32 = ValorCampoIndice
            exc = (From x In bd.EXCEPCIONESHORARIOS Where x.IDEXCEPCIONHORARIO = ioq).First

        End If

        Return exc
    End Function

    ''' <summary>
    ''' The constructor requires the schedule id; no parameterless constructor is declared.
    ''' </summary>
    Public Sub New(idHorario As Int32)

        ' Llamada necesaria para el diseñador.
        _idHorario = idHorario
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Each start/end pair is valid only if both ends are empty, or both are set with start not
    ''' after end. For example, 09:00–08:30 fails, 09:00 with no end fails, and both empty passes.
    ''' Every check runs, so all failing pairs are reported together, each error tied to the pair's
    ''' start editor.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar

        ' If an exception occurs, only a message box is shown; Cancelar keeps whatever value it
        ' had reached before the exception.
        Try

            Dim exc As EXCEPCIONESHORARIOS = apCL.DataContext

            ' Xor catches a pair with only one end set; the ordering comparison runs only once
            ' both values exist.
            If (exc.POSIBLEINICIOMAÑANA.HasValue Xor exc.POSIBLEFINMAÑANA.HasValue) OrElse (exc.POSIBLEINICIOMAÑANA.HasValue AndAlso exc.POSIBLEFINMAÑANA.HasValue AndAlso (exc.POSIBLEINICIOMAÑANA > exc.POSIBLEFINMAÑANA)) Then
                Dim err As New ErrorValidacion("almacenar-posiblemañana", tePosibleInicioMañana, "El intervalo posible mañana no es correcto", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

            If (exc.HABITUALINICIOMAÑANA.HasValue Xor exc.HABITUALFINMAÑANA.HasValue) OrElse (exc.HABITUALINICIOMAÑANA.HasValue AndAlso exc.HABITUALFINMAÑANA.HasValue AndAlso (exc.HABITUALINICIOMAÑANA > exc.HABITUALFINMAÑANA)) Then
                Dim err As New ErrorValidacion("almacenar-habitualmañana", teHabitualInicioMañana, "El intervalo habitual mañana no es correcto", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

            If (exc.OBLIGADOINICIOMAÑANA.HasValue Xor exc.OBLIGADOFINMAÑANA.HasValue) OrElse (exc.OBLIGADOINICIOMAÑANA.HasValue AndAlso exc.OBLIGADOFINMAÑANA.HasValue AndAlso (exc.OBLIGADOINICIOMAÑANA > exc.OBLIGADOFINMAÑANA)) Then
                Dim err As New ErrorValidacion("almacenar-obligadomañana", teObligadoInicioMañana, "El intervalo obligado mañana no es correcto", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

            If (exc.POSIBLEINICIOTARDE.HasValue Xor exc.POSIBLEFINTARDE.HasValue) OrElse (exc.POSIBLEINICIOTARDE.HasValue AndAlso exc.POSIBLEFINTARDE.HasValue AndAlso (exc.POSIBLEINICIOTARDE > exc.POSIBLEFINTARDE)) Then
                Dim err As New ErrorValidacion("almacenar-posibletarde", tePosibleInicioTarde, "El intervalo posible tarde no es correcto", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

            If (exc.HABITUALINICIOTARDE.HasValue Xor exc.HABITUALFINTARDE.HasValue) OrElse (exc.HABITUALINICIOTARDE.HasValue AndAlso exc.HABITUALFINTARDE.HasValue AndAlso (exc.HABITUALINICIOTARDE > exc.HABITUALFINTARDE)) Then
                Dim err As New ErrorValidacion("almacenar-habitualtarde", teHabitualInicioTarde, "El intervalo habitual tarde no es correcto", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

            If (exc.OBLIGADOINICIOTARDE.HasValue Xor exc.OBLIGADOFINTARDE.HasValue) OrElse (exc.OBLIGADOINICIOTARDE.HasValue AndAlso exc.OBLIGADOFINTARDE.HasValue AndAlso (exc.OBLIGADOINICIOTARDE > exc.OBLIGADOFINTARDE)) Then
                Dim err As New ErrorValidacion("almacenar-obligadotarde", teObligadoInicioTarde, "El intervalo obligado tarde no es correcto", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

            ' The two sections follow the same both-or-neither, start-before-end rule as the
            ' morning and afternoon ranges.
            If (exc.TRAMO1INICIO.HasValue Xor exc.TRAMO1FIN.HasValue) OrElse (exc.TRAMO1INICIO.HasValue AndAlso exc.TRAMO1FIN.HasValue AndAlso (exc.TRAMO1INICIO > exc.TRAMO1FIN)) Then
                Dim err As New ErrorValidacion("almacenar-tramo1", teTramo1Inicio, "El intervalo del tramo 1 no es correcto", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

            If (exc.TRAMO2INICIO.HasValue Xor exc.TRAMO2FIN.HasValue) OrElse (exc.TRAMO2INICIO.HasValue AndAlso exc.TRAMO2FIN.HasValue AndAlso (exc.TRAMO2INICIO > exc.TRAMO2FIN)) Then
                Dim err As New ErrorValidacion("almacenar-tramo2", teTramo2Inicio, "El intervalo del tramo 2 no es correcto", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

            ' A section with a start needs a nonzero factor: start 10:00 with factor 0 or empty is
            ' rejected. A section with an end but no start has already failed the pair check
            ' above.
            If exc.TRAMO1INICIO.HasValue And (exc.TRAMO1FACTOR Is Nothing OrElse exc.TRAMO1FACTOR = 0) Then
                Dim err As New ErrorValidacion("almacenar-factortramo1", teFactorTramo1, "El factor del tramo 1 es obligatorio", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

            If exc.TRAMO2INICIO.HasValue And (exc.TRAMO2FACTOR Is Nothing OrElse exc.TRAMO2FACTOR = 0) Then
                Dim err As New ErrorValidacion("almacenar-factortramo2", teFactorTramo2, "El factor del tramo2  es obligatorio", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(err, Nothing)
            End If

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try



    End Sub

    ''' <summary>
    ''' Finds the field's PropiedadesTS through late binding on the sender's parent; controls
    ''' without one are skipped.
    ''' </summary>
    Private Sub apCL_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim pTS As PropiedadesTS
        pTS = sender.parent.propiedadests

        If Not pTS Is Nothing Then
            Dim exc As EXCEPCIONESHORARIOS = apCL.DataContext

            ' Lower-casing the field name makes the match against the time-field list
            ' case-insensitive.
            Select Case pTS.NombreCampo.ToLower
                Case "posibleiniciomañana", "posiblefinmañana", "habitualiniciomañana", "habitualfinmañana", "obligadoiniciomañana", "obligadofinmañana", "posibleiniciotarde", "posiblefintarde", "habitualiniciotarde", "habitualfintarde", "obligadoiniciotarde", "obligadofintarde", "tramo1inicio", "tramo1fin", "tramo2inicio", "tramo2fin"
                    ' For any listed time field, this only writes the morning possible-start time
                    ' in hours to debug output (08:30 gives 8.5); neither ByRef argument is set.
                    If exc.POSIBLEINICIOMAÑANA.HasValue Then
                        Debug.Write(exc.POSIBLEINICIOMAÑANA.Value.TotalHours)
                    End If
            End Select

        End If
    End Sub

End Class
