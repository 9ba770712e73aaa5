Imports bdParlamento

''' <summary>
''' The records of the time-control screens, moved unchanged out of them so that they run without WPF: punches
''' (ucPicadas' browse, ucPicada's record) and monthly hours and overtime (ucHoraMensual's record, uchorasextras'
''' browse, ucHoraExtra's record). The screens keep their editors, splash and photo.
''' </summary>
Public Module RegistrosControlHorario

    ''' <summary>ucPicadas: the punches between the two dates, of the department when Departamento is above zero.</summary>
    Public Function ObtienePicadas(bd As parlamentoEntities, FechaInicial As Date?, FechaFinal As Date?, Departamento As Integer) As List(Of PICADAS)
        Dim q As IQueryable(Of PICADAS) = bd.PICADAS
        ' Both bounds are inclusive, and a missing bound leaves that side open.
        If FechaInicial.HasValue Then q = q.Where(Function(p) p.HORA >= FechaInicial)
        If FechaFinal.HasValue Then q = q.Where(Function(p) p.HORA <= FechaFinal)
        ' Zero or less means no department filter.
        If Departamento > 0 Then q = q.Where(Function(x) x.PERSONAS.IDDEPARTAMENTO = Departamento)
        Return q.ToList
    End Function

    ''' <summary>ucPicada: the punch IDPICADA = ValorCampoIndice, or a new (manual) punch of the person IDPERSONA when Nothing.</summary>
    Public Function ObtienePicada(bd As parlamentoEntities, ValorCampoIndice As Object, IDPERSONA As Integer?) As PICADAS
        Dim R As PICADAS
        If ValorCampoIndice Is Nothing Then
            R = New PICADAS
            R.IDPERSONA = IDPERSONA
            ' A new record needs IDPERSONA set beforehand; First throws when no person matches it.
            R.PERSONAS = (From x In bd.PERSONAS Where x.IDPERSONA = IDPERSONA).First
        Else
            Dim idPicada As Integer = CInt(ValorCampoIndice)
            ' First throws if no clock-in has this index value, and CInt throws for a non-numeric
            ' value.
            R = (From x In bd.PICADAS Where x.IDPICADA = idPicada).First
        End If
        Return R
    End Function

    ''' <summary>ucHoraMensual: the month IDHORAMES = ValorCampoIndice, or a new one of the person IDPERSONA when Nothing.</summary>
    Public Function ObtieneHoraMensual(bd As parlamentoEntities, ValorCampoIndice As Object, IDPERSONA As Integer?) As HORASMES
        Dim HORASMES As bdParlamento.HORASMES
        If ValorCampoIndice Is Nothing Then
            ' A new record is tied to the person in IDPERSONA, which must be set beforehand and
            ' must exist, or First throws.
            HORASMES = New HORASMES With {.IDPERSONA = IDPERSONA, .PERSONAS = (From x In bd.PERSONAS Where x.IDPERSONA = IDPERSONA).First}
        Else
            Dim idHoraMes As Integer = CInt(ValorCampoIndice)
            ' First throws if no row has this id.
            HORASMES = (From h In bd.HORASMES Where h.IDHORAMES = idHoraMes).First
        End If
        Return HORASMES
    End Function

    ''' <summary>ucHoraMensual: whether the month shows the half-year balance fields.</summary>
    Public Function MuestraSaldosSemestre(HORASMES As HORASMES) As Boolean
        ' Only the exact month names "12-Diciembre" and "06-Junio" show the half-year balance
        ' fields.
        Return HORASMES.NOMBREMES = "12-Diciembre" Or HORASMES.NOMBREMES = "06-Junio"
    End Function

    ''' <summary>uchorasextras: the overtime that starts and ends between the two dates (each Nothing = open), of the
    ''' department when IDDEPARTAMENTO is above zero.</summary>
    Public Function ObtieneHorasExtras(bd As parlamentoEntities, FechaInicial As Object, FechaFinal As Object, IDDEPARTAMENTO As Integer) As List(Of bdParlamento.HORASEXTRAS)
        Dim qh As IQueryable(Of bdParlamento.HORASEXTRAS)
        qh = bd.HORASEXTRAS

        Dim fi As Date = FechaInicial
        If FechaInicial IsNot Nothing Then
            qh = qh.Where(Function(p) p.FECHAHORAINICIO >= fi)
        End If
        Dim ff As Date = FechaFinal
        If FechaFinal IsNot Nothing Then
            qh = qh.Where(Function(p) p.FECHAHORAFIN <= ff)
        End If

        If IDDEPARTAMENTO > 0 Then
            qh = qh.Where(Function(x) x.PERSONAS.IDDEPARTAMENTO = IDDEPARTAMENTO)
        End If

        Return qh.ToList()
    End Function

    ''' <summary>ucHoraExtra: the overtime IDHORASEXTRA = ValorCampoIndice, or a new one of the person IDPERSONA when Nothing.</summary>
    Public Function ObtieneHoraExtra(bd As parlamentoEntities, ValorCampoIndice As Object, IDPERSONA As Integer?) As HORASEXTRAS
        If ValorCampoIndice Is Nothing Then
            Dim nuevaHoraExtra = New HORASEXTRAS()
            nuevaHoraExtra.IDPERSONA = IDPERSONA
            ' First throws when no person matches, so IDPERSONA must be set to an existing person
            ' before a new record is requested.
            nuevaHoraExtra.PERSONAS = (From p In bd.PERSONAS Where p.IDPERSONA = IDPERSONA).First()
            Return nuevaHoraExtra
        Else
            Dim indice As Integer = CType(ValorCampoIndice, Integer)
            ' First throws when no record has this index; the value must convert to Integer.
            Dim registro = (From h In bd.HORASEXTRAS Where h.IDHORASEXTRA = indice).First
            Return registro
        End If
    End Function

    ''' <summary>
    ''' ucPicadasEF opened from the menu, where no caller hands it persons: every person listable for the schedule
    ''' who had not left before FechaInicio (as GeneraXHTMLPicadasEF heads a person) and has what the listing reads of
    ''' each, a department (CABEDEPA) and a schedule (DATOSTOT), by department and name.
    ''' </summary>
    Public Function PersonasListadoPicadas(bd As parlamentoEntities, FechaInicio As Date) As List(Of PERSONAS)
        Return (From x In bd.PERSONAS Where x.LISTABLEPARAELHORARIO AndAlso x.IDDEPARTAMENTO IsNot Nothing AndAlso x.HORARIOSPERSONAS.Any() AndAlso
                                            (x.FECHABAJA Is Nothing OrElse x.FECHABAJA >= FechaInicio)
                Order By x.ENUMERACIONES6.DESCRIPCION, x.APELLIDOSNOMBRE).ToList
    End Function

    ''' <summary>
    ''' ucAsistencia after a save: the record is logged as "ACEPTADA" by the session's user. Moved here from
    ''' ucAsistencia.apCL_DespuesGuardar so that it runs without WPF; the state goes to IDTIPOESTADOASISTENCIA, the
    ''' column the screen's states grid shows.
    ''' </summary>
    Public Sub AñadeEstadoAceptada(bd As parlamentoEntities, ra As ASISTENCIAS)
        ' First throws if no "ACEPTADA" state exists, and then no status is logged.
        Dim cSA As Integer = (From x In bd.TIPOSESTADOSASISTENCIA Where x.ESTADO = "ACEPTADA").First.IDTIPOESTADOASISTENCIA
        Dim nea As New bdParlamento.ESTADOSASISTENCIA
        ' Every save adds another status row, so repeated saves log several accepted entries.
        ra.ESTADOSASISTENCIA.Add(nea)
        nea.FECHAHORA = Now()
        nea.IDTIPOESTADOASISTENCIA = cSA
        nea.USUARIO = (From x In bd.USUARIOS Where x.IDUSUARIO = bdParlamento.Utilidades.dsc.idUsuario).First.NOMBRE
        ' A second save is needed because the status row is created after the main save.
        bd.SaveChanges()
    End Sub

End Module
