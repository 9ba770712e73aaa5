' Produces an XHTML listing of each selected person's clock punches over a date range. When
' ActualizoMes is set, it also stores a HORASMES summary and HORASEXTRAS overtime rows for each
' person. For each listed person it writes header blocks, then walks the range day by day: it
' finds the schedule and timetable valid that day, splits the day's punches into a morning group
' and an afternoon group, and turns each punch into a row with worked, scheduled, difference,
' lateness and bonus figures. Days without punches that EsFiestaSabadoDomingo does not flag become
' absence rows or go to LeeAsistencias, and Datostot closes each person's table. The row figures
' and running totals are class fields, not locals, so they are reset and added to at fixed points
' around the calls to Cabefech, Datoshor, LeeAsistencias and Datostot, and they carry over from
' one person to the next. All blocks collect in BloquesPlantilla, which is rendered to the file
' once at the end.
Imports DevExpress.Xpf.Core
Imports norbeno.Extensiones

Partial Public Class GeneraXHTMLPicadasEF
    ''' <summary>
    ''' Returns a five-slot array in which only slot 0 is filled: the Ticks of Horatrat after the
    ''' last person, which is that person's summed scheduled hours. With Background True the splash
    ''' screen is never touched, so the method can run without UI. ActualizoMes decides whether
    ''' HORASMES and HORASEXTRAS rows are added and bd.SaveChanges is called. The XHTML file is
    ''' written in both modes, and any existing FicheroDestino is deleted first.
    ''' </summary>
    Function Generar(bd As bdParlamento.parlamentoEntities,
                     FechaInicio As Date, FechaFin As Date, ActualizoMes As Boolean, ListadoPersonas As List(Of bdParlamento.PERSONAS), FicheroDestino As String, Optional Background As Boolean = True) As Double()
        Try
            ' An empty list is rejected before any state changes. The catch block matches this
            ' exact message text to skip the error report, so both strings must stay identical.
            If ListadoPersonas.Count = 0 Then
                Throw New Exception("Antes debe seleccionar una persona")
            End If
            ' The splash opens only for interactive runs and only if none is active yet. Every
            ' later SetState and Close is guarded by the same Background test.
            If Not Background AndAlso DevExpress.Xpf.Core.DXSplashScreen.IsActive = False Then
                MuestraSplash()
            End If
            ' BloquesPlantilla collects the blocks of every person in this call and is passed to
            ' CrearXHTML once at the end. Starting a fresh list here keeps blocks from an earlier
            ' call out of this file.
            BloquesPlantilla = New List(Of norbeno.BloquesXHTML)
            ' Indexed by Fecha.DayOfWeek, which runs from Sunday as 0 to Saturday as 6, so this
            ' list must start with Sunday.
            Dim dia() As Object = {"Domingo",
                         "Lunes",
                         "Martes",
                         "Miercoles",
                         "Jueves",
                         "Viernes",
                         "Sabado"}
            ' Counts the whole list, including people that the LISTABLEPARAELHORARIO filter skips.
            ' The progress text can therefore read "3 de 10" even when only five people are
            ' processed.
            Dim TotalPersonas As Integer = ListadoPersonas.Count
            Dim IndicePersona As Integer
            Dim FechaInicioPedida As Date
            ' FechaInicio is a parameter that gets moved forward to a person's FECHAALTA, so the
            ' requested start is kept here and restored for each person.
            FechaInicioPedida = FechaInicio
            ' ToList fixes the set of eligible people before the loop starts, so the walk runs
            ' over that snapshot.
            For Each p In ListadoPersonas.Where(Function(x) x.LISTABLEPARAELHORARIO).ToList
                IndicePersona = IndicePersona + 1
                ' Collects the overtime records built for this person's days. They reach the
                ' person only when ActualizoMes is set; otherwise they are dropped with the list.
                Dim horasextras As New List(Of bdParlamento.HORASEXTRAS)
                ' Progress shows the person's name and position in the full list, and is updated
                ' only in interactive runs.
                If Not Background Then DXSplashScreen.SetState("Generando Listado de Picadas. " & p.APELLIDOSNOMBRE & " (" & IndicePersona.ToString & " de " & TotalPersonas.ToString & ")")
                FechaInicio = FechaInicioPedida
                ' VB's Or evaluates both sides. A null FECHABAJA makes the comparison Nothing, and
                ' Nothing Or True is True, so people without an end date pass. Only the header
                ' blocks and the carry-over of totals depend on this test; the day walk after it
                ' runs for every listed person.
                If p.FECHABAJA >= FechaInicio Or p.FECHABAJA Is Nothing Then
                    ' A person who joined inside the range is listed from the joining day. With a
                    ' requested start on day 1 and FECHAALTA on day 10, both the walk and the $002
                    ' text begin at day 10.
                    If p.FECHAALTA > FechaInicio Then
                        FechaInicio = p.FECHAALTA
                    End If
                    ' At this point the running totals still hold what the previous pass added up,
                    ' or, for the first person, whatever the fields held when the call began. They
                    ' are copied into the fields ending in "a" here and reset below.
                    Horatrata = Horatrat
                    Htrata = Htrat
                    Horabonta = Horabont
                    Horabonguata = Horabonguat
                    Horaincta = Horainct
                    Htratata = Htratat
                    Difta = Dift
                    ' Balance is ordinary worked time plus afternoon time minus scheduled time,
                    ' all taken from the copied totals.
                    Saldoa = Htrata + Htratata - Horatrata
                    ' A negative balance is offset by bonus hours. Saldoa -2:00 with Horabonta
                    ' 3:00 gives -2:00 + 3:00 = 1:00, so Horabonta keeps 1:00 and Saldoa becomes
                    ' HoraCero. With Saldoa -5:00 the bonus is used up (Horabonta HoraCero) and
                    ' Saldoa stays -2:00.
                    If Saldoa < HoraCero And Horabonta > HoraCero Then
                        Saldoa += Horabonta
                        Horabonta = MaxHora(HoraCero, Saldoa)
                        Saldoa = MinHora(HoraCero, Saldoa)
                    End If
                    ' Every running total for this person starts from HoraCero, including the ones
                    ' just copied, so the copies are the only record of the previous values.
                    Horatrat = HoraCero
                    Horatra = HoraCero
                    Htratacta = Htratact
                    Htratactoa = Htratacto
                    Htrat = HoraCero
                    Htra = HoraCero
                    Horabon = HoraCero
                    Horabont = HoraCero
                    Horabongua = HoraCero
                    Horabonguat = HoraCero
                    Horascursot = HoraCero
                    Horainct = HoraCero
                    Htratat = HoraCero
                    Htratact = HoraCero
                    Htratcto = HoraCero
                    Dift = HoraCero
                    Horainasist = HoraCero
                    ' The three header parameters are rebuilt for each person and used by the
                    ' LISTHOR block that is added after them.
                    ParametrosBloques = New List(Of norbeno.ParametroXHTML)
                    ParametroUnoaUno = New norbeno.ParametroXHTML
                    ParametroUnoaUno.Codigo = "$001"
                    ' Primera is a class field that is set True after the first table and never
                    ' reset in this method. $001 is therefore blank only for the first table the
                    ' instance writes; every later table, including those in later calls, gets
                    ' tablaNoPrimera.
                    If Not Primera Then
                        Primera = True
                        ParametroUnoaUno.Codigo = "$001"
                        ParametroUnoaUno.Valor = ""
                        ParametrosBloques.Add(ParametroUnoaUno)
                    Else
                        ParametroUnoaUno.Codigo = "$001"
                        ParametroUnoaUno.Valor = "tablaNoPrimera"
                        ParametrosBloques.Add(ParametroUnoaUno)
                    End If
                    ParametroUnoaUno = New norbeno.ParametroXHTML
                    ParametroUnoaUno.Codigo = "$002"
                    ' Builds the period text. The start day is padded to two digits but the end
                    ' day is not, so day 5 prints as "05" at the start and as "5" at the end.
                    ParametroUnoaUno.Valor = FechaInicio.Date.Day.ToString.PadLeft(2, "0") & "-" & FechaInicio.MesCastellano & "-" & FechaInicio.Year.ToString & " al " & FechaFin.Date.Day.ToString & "-" & FechaFin.MesCastellano & "-" & FechaFin.Year.ToString
                    ParametrosBloques.Add(ParametroUnoaUno)
                    ParametroUnoaUno = New norbeno.ParametroXHTML
                    ParametroUnoaUno.Codigo = "$003"
                    ' $003 stamps the time of generation in the current culture's default Date
                    ' format.
                    ParametroUnoaUno.Valor = Date.Now.ToString
                    ParametrosBloques.Add(ParametroUnoaUno)
                    ' Each person's header blocks go in this order: the LISTHOR table header with
                    ' the three parameters, then Cabedepa with the department description, then
                    ' Cabenomb with the person.
                    AñadeBloque(BloquesPlantilla, "LISTHOR", ParametrosBloques, 2)
                    Cabedepa(BloquesPlantilla, p.DEPARTAMENTO.DESCRIPCION)
                    Cabenomb(BloquesPlantilla, p)
                End If
                ' Difference in days. The Double loop below runs from 0 up to it inclusive, so a
                ' range from day 1 to day 31 gives 30 and walks 31 days. If FechaFin is earlier
                ' than FechaInicio, for example after the FECHAALTA move, the value is negative
                ' and no day is processed.
                Dim DiferenciaDias As Double = FechaFin.Subtract(FechaInicio).TotalDays
                For y As Double = 0 To DiferenciaDias
                    ' Fecha is a midnight Date, so it can be compared directly with the .Date of
                    ' punch and absence times.
                    Dim Fecha As Date = FechaInicio.AddDays(y).Date
                    ' When this flag is set, the morning-group test below admits every punch that
                    ' is not an overtime punch. A flagged day without punches produces no rows,
                    ' and the FACTORVIESABDOM branches turn worked time into bonus.
                    Dim EsSabadoDomingo As Boolean = EsFiestaSabadoDomingo(bd, Fecha.Date)
                    ' Numpich, Numpicha, Numpichat and Numpichatar are 1-based indexes into the
                    ' punch arrays: the start and end of the morning group, then the start and end
                    ' of the afternoon group.
                    Dim Numpich As Integer = 0
                    Dim Numpicha As Integer = 0
                    Dim Numpichat As Integer = 0
                    Dim Numpichatar As Integer = 0
                    ' These row figures are class fields. Without this reset at the start of each
                    ' day, the previous day's values would still be in them when this day's rows
                    ' are built.
                    Htra = HoraCero
                    Htratar = HoraCero
                    Htratarc = HoraCero
                    Htratarco = HoraCero
                    Horabon = HoraCero
                    Horabongua = HoraCero
                    HOR = HoraCero
                    Hora = HoraCero
                    Horainc = HoraCero
                    Horainasis = HoraCero
                    Inci = ""
                    Dim HayHorario As Boolean
                    ' A schedule whose closed range covers the day is looked up first, and if none
                    ' does, an open-ended one is used. When a closed range covers the day, an
                    ' open-ended schedule started on or before it wins, then the closed one that
                    ' ends latest. Horario is not local, so when nothing is found it keeps its
                    ' value from an earlier day or person.
                    HayHorario = p.HORARIOSPERSONAS.Any(Function(x) x.FECHAINICIO.Date <= Fecha.Date AndAlso x.FECHAFIN.HasValue AndAlso x.FECHAFIN.Value.Date >= Fecha.Date)
                    If Not HayHorario Then
                        HayHorario = p.HORARIOSPERSONAS.Any(Function(x) Not x.FECHAFIN.HasValue)
                        If HayHorario Then Horario = p.HORARIOSPERSONAS.Where(Function(x) Not x.FECHAFIN.HasValue).First
                    Else
                        HayHorario = p.HORARIOSPERSONAS.Any(Function(x) x.FECHAINICIO.Date <= Fecha.Date And Not (x.FECHAFIN.HasValue))
                        If HayHorario Then
                            Horario = p.HORARIOSPERSONAS.Where(Function(x) x.FECHAINICIO.Date <= Fecha.Date And Not (x.FECHAFIN.HasValue)).OrderByDescending(Function(x) x.FECHAFIN).First
                        Else
                            HayHorario = p.HORARIOSPERSONAS.Any(Function(x) x.FECHAINICIO.Date <= Fecha.Date AndAlso x.FECHAFIN.Value.Date >= Fecha.Date)
                            If HayHorario Then
                                Horario = p.HORARIOSPERSONAS.Where(Function(x) x.FECHAINICIO.Date <= Fecha.Date AndAlso x.FECHAFIN.Value.Date >= Fecha.Date).OrderByDescending(Function(x) x.FECHAFIN).First
                            End If
                        End If
                    End If
                    ' When no schedule matched, the whole day is skipped and produces no rows and
                    ' adds nothing to the totals.
                    If HayHorario Then
                        Dim Idhorario, Idturno As Integer?
                        Dim numt, numturno As Integer
                        Idhorario = Horario.IDHORARIO
                        Idturno = Horario.IDTURNO
                        ' A temporary shift that covers the day replaces the schedule's IDHORARIO
                        ' and IDTURNO for this day only, and the first match is used.
                        numt = Horario.TURNOSTEMPORALES.Where(Function(x) x.FECHAINICIO.Date <= Fecha.Date And x.FECHAFIN.Value.Date >= Fecha.Date).Count
                        ' If converts the Integer count to Boolean, so any nonzero count counts as
                        ' found.
                        If numt Then
                            Dim TurnoTemporal = Horario.TURNOSTEMPORALES.Where(Function(x) x.FECHAINICIO.Date <= Fecha.Date And x.FECHAFIN.Value.Date >= Fecha.Date).First
                            Idhorario = TurnoTemporal.IDHORARIO
                            Idturno = TurnoTemporal.IDTURNO
                        End If
                        ' horDia holds the day's timetable: the HABITUAL, POSIBLE and OBLIGADO
                        ' start and end times for morning and afternoon, the hours to work, and
                        ' the TRAMO bands. Every later calculation measures punches against these
                        ' values.
                        Dim horDia = CargaHorario(bd, Idhorario, Idturno, Fecha)
                        ' Turno stays MAÑANA when the shift id matches no ENUMERACIONES row. The
                        ' tests in this method use Contains("TARDE") and Contains("MAÑANA"), so a
                        ' description with neither word takes the path that each of those tests
                        ' gives for a false result.
                        Turno = "MAÑANA"
                        numturno = bd.ENUMERACIONES.Where(Function(x) x.IDENUMERACION = Idturno).Count
                        If numturno > 0 Then
                            Turno = bd.ENUMERACIONES.Where(Function(x) x.IDENUMERACION = Idturno).First.DESCRIPCION
                        End If
                        Dim ha00 As TimeSpan = horDia.HABITUALINICIOMAÑANA
                        Dim hb00 As TimeSpan = horDia.POSIBLEINICIOMAÑANA
                        Dim hc00 As TimeSpan = horDia.OBLIGADOINICIOMAÑANA
                        Dim hd00 As TimeSpan = horDia.OBLIGADOFINMAÑANA
                        Dim he00 As TimeSpan = horDia.HABITUALFINMAÑANA
                        Dim hf00 As TimeSpan = horDia.POSIBLEFINMAÑANA
                        If EsSabadoDomingo Then
                            ha00 = HoraCero
                            hb00 = HoraCero
                            hc00 = HoraCero
                            hd00 = HoraCero
                            he00 = TimeSpan.Parse("23:59:00")
                            hf00 = TimeSpan.Parse("23:59:00")
                        End If

                        Dim FinTarde As Integer = 0
                        Dim FinMañana As Integer = 0
                        If horDia.POSIBLEFINTARDE > HoraCero Then FinTarde = 1
                        If horDia.POSIBLEFINMAÑANA > HoraCero Then FinMañana = 1
                        Dim NP As Integer = 0
                        ' The person's punches on this day, in time order. The arrays below depend
                        ' on this order, because the first and last indexes of each group are
                        ' taken as its start and end.
                        Dim PichasNCT = p.PICADAS.Where(Function(x) x.HORA.Value.Date = Fecha).OrderBy(Function(x) x.HORA).ToList
                        NP += PichasNCT.Count
                        Inci = ""
                        ' NP is an Integer, so Or does a bitwise Or with the Boolean (True as -1),
                        ' and If tests the result for nonzero. A day without the flag always
                        ' enters; a flagged day enters only when it has punches.
                        If Not EsSabadoDomingo Or NP Then
                            Inci = ""
                            Htra = HoraCero
                            Dim dd01 As TimeSpan = HoraCero
                            Dim hh01m As TimeSpan = HoraCero
                            ' The day's scheduled hours come from the morning or the afternoon
                            ' figure, depending on the shift. Dif is measured against this value.
                            Horatra = horDia.HORASTRABAJOMAÑANA
                            If Turno.Contains("TARDE") Then Horatra = horDia.HORASTRABAJOTARDE
                            ' Reached only on an unflagged day with no punches, so the Else branch
                            ' always has at least one punch.
                            If PichasNCT.Count = 0 And Not EsSabadoDomingo Then
                                Dim TieneAsistencia As Boolean
                                ' An absence covers the day when FECHAOCURRENCIA is on or before
                                ' it and FECHAOCURRENCIAFIN is on or after it; when
                                ' FECHAOCURRENCIAFIN is null, FECHAOCURRENCIA is used in its
                                ' place. The HasValue test excludes rows that have no start date.
                                TieneAsistencia = p.ASISTENCIAS.Any(Function(x) x.FECHAOCURRENCIA.HasValue AndAlso x.FECHAOCURRENCIA.Value.Date <= Fecha AndAlso If(x.FECHAOCURRENCIAFIN, x.FECHAOCURRENCIA).Value.Date >= Fecha)
                                Maota = "DIA"
                                If TieneAsistencia Then
                                    Dim asis = p.ASISTENCIAS.Where(Function(x) x.FECHAOCURRENCIA.HasValue AndAlso x.FECHAOCURRENCIA.Value.Date <= Fecha AndAlso If(x.FECHAOCURRENCIAFIN, x.FECHAOCURRENCIA).Value.Date >= Fecha).ToList
                                    ' A covered day is handed entirely to LeeAsistencias with
                                    ' ForzarLeer False; this branch adds nothing to the running
                                    ' totals itself.
                                    LeeAsistencias(bd, asis, BloquesPlantilla, p, Fecha, horDia, False, Turno, Numpicha, Numpichatar)
                                Else
                                    ' An uncovered day is recorded as an absence, with the date
                                    ' written as dd/mm/yyyy. When the day's scheduled hours are
                                    ' HoraCero, the compensation text replaces the absence text.
                                    Inci = "AUSENTE EL: " & Fecha.Day.ToString.PadLeft(2, "0") & "/" & Fecha.Month.ToString.PadLeft(2, "0") & "/" & Fecha.Year.ToString
                                    If Horatra = HoraCero Then
                                        Inci = "Compensado por acumulación de jornada el dia: " & Fecha.Day.ToString.PadLeft(2, "0") & "/" & Fecha.Month.ToString.PadLeft(2, "0") & "/" & Fecha.Year.ToString
                                    End If
                                    ' The missing time is the whole obligatory morning span, as a
                                    ' negative value: obligatory 09:00 to 14:00 gives Horainc
                                    ' -5:00. A morning with zero HORASTRABAJOMAÑANA gets no
                                    ' penalty, and Dif becomes minus the scheduled hours.
                                    Horainc = -(horDia.OBLIGADOFINMAÑANA - horDia.OBLIGADOINICIOMAÑANA)
                                    If horDia.HORASTRABAJOMAÑANA = HoraCero Then Horainc = HoraCero
                                    Htra = HoraCero
                                    Dif = Htra - Horatra
                                    ' An absent day adds to the same running totals as a worked
                                    ' day, then writes its date header and one row.
                                    Horatrat += Horatra
                                    Htrat += Htra
                                    Htratat += Htratar
                                    Horabont += Horabon
                                    Horabonguat += Horabongua
                                    Horainct += Horainc
                                    Dift += Dif
                                    Cabefech(BloquesPlantilla, Fecha, p.NIF)
                                    Datoshor(BloquesPlantilla, p.NIF, Fecha)
                                End If
                            Else
                                Dim Ho As Boolean
                                Dim ac As Boolean
                                ' Ho and ac check the covering absences for HORASDURACION and for
                                ' COMPENSACIONESYDESCUENTOS. Ho decides whether the day's figures
                                ' are added to the totals early and whether compensations are read
                                ' at the end. ac suppresses the absence row for a day that has no
                                ' morning punches.
                                Ho = p.ASISTENCIAS.Any(Function(x) x.FECHAOCURRENCIA.HasValue AndAlso x.FECHAOCURRENCIA.Value.Date <= Fecha AndAlso If(x.FECHAOCURRENCIAFIN, x.FECHAOCURRENCIA).Value.Date >= Fecha AndAlso x.HORASDURACION)
                                ac = p.ASISTENCIAS.Any(Function(x) x.FECHAOCURRENCIA.HasValue AndAlso x.FECHAOCURRENCIA.Value.Date <= Fecha AndAlso If(x.FECHAOCURRENCIAFIN, x.FECHAOCURRENCIA).Value.Date >= Fecha AndAlso x.COMPENSACIONESYDESCUENTOS)
                                Maota = "DIA"
                                Htratar = HoraCero
                                Dim NH As Integer = 0
                                ' Punch data is kept in parallel arrays indexed from 1, with slot
                                ' 0 left empty and room for 14 punches. A 15th punch on one day
                                ' raises an index error, which the outer handler reports and
                                ' rethrows.
                                Dim Cinc(14) As String
                                Dim Horam(14) As TimeSpan
                                Dim Horamc(14) As TimeSpan
                                Dim Nfentr(14) As Integer
                                Dim Moti(14) As String
                                Dim Resp(14) As String
                                Dim Pic(14) As TimeSpan
                                Dim Iute(14) As Date
                                Dim NumI(14) As Integer
                                For Each Picha In PichasNCT
                                    NH += 1
                                    Iute(NH) = Picha.HORA.Value.Day.ToString.PadLeft(2, "0") & "/" & Picha.HORA.Value.Month.ToString.PadLeft(2, "0") & "/" & Picha.HORA.Value.Year.ToString
                                    ' Horam drops the seconds, so a punch at 08:59:47 is handled
                                    ' as 08:59. Horamc keeps this minute value for display, while
                                    ' the group rules below rewrite Horam.
                                    Horam(NH) = TimeSpan.Parse(Picha.HORA.Value.Hour.ToString.PadLeft(2, "0") & ":" & Picha.HORA.Value.Minute.ToString.PadLeft(2, "0"))
                                    Horamc(NH) = Horam(NH)
                                    ' A punch's incidence fills Cinc and Resp with the incidence
                                    ' DESCRIPCION, and Moti with the DESCRIPCION of its linked
                                    ' ENUMERACIONES row. A punch without an incidence leaves all
                                    ' three as Nothing. VB's = treats Nothing as an empty string,
                                    ' so the later Moti(NH) = "" tests match such punches.
                                    If Picha.IDINCIDENCIA.HasValue Then
                                        If bd.INCIDENCIASCONTROLHORARIO.Where(Function(x) x.IDINCIDENCIA = Picha.IDINCIDENCIA).Count Then
                                            Dim INS = bd.INCIDENCIASCONTROLHORARIO.Where(Function(x) x.IDINCIDENCIA = Picha.IDINCIDENCIA).First
                                            Cinc(NH) = INS.DESCRIPCION
                                            Moti(NH) = INS.ENUMERACIONES.DESCRIPCION
                                            Resp(NH) = INS.DESCRIPCION
                                        Else
                                            Cinc(NH) = "NO EXISTE INCIDENCIA"
                                        End If
                                    End If
                                Next
                                ' Starting values before classification: the morning group begins
                                ' at punch 1 and, until changed, ends at the last punch, since NH
                                ' now holds the count.
                                Numpich = 1
                                Numpicha = NH
                                Dim Npm As Integer = 0
                                Dim Horactm As TimeSpan = HoraCero
                                NP = NH
                                Dim kn As Integer = 0
                                Dim Numpfm As Integer = 0
                                ' A punch joins the morning group when any listed condition holds
                                ' and it is not a PICADA HORA EXTRA punch. Example: a morning
                                ' shift with punches at 08:00, 14:30, 16:00 and 19:00, and
                                ' POSIBLEINICIOTARDE after 14:30. Punch 1 passes the 05:00–15:30
                                ' window while Horactm is still empty. Punch 2 passes as the
                                ' second of more than two punches. Punches 3 and 4 match no
                                ' condition and go to the Else branch, so Npm ends at 2.
                                For NH = 1 To NP
                                    If ((Horam(NH) >= TimeSpan.Parse("05:00:00") And Horam(NH) <= TimeSpan.Parse("15:30:00") And Horactm = HoraCero And Not Turno.Contains("TARDE")) Or
                                    ((NP = 2 Or NP = 1) And Horam(1) <= TimeSpan.Parse("15:30:00") And Not Turno.Contains("TARDE")) Or
                                    (NP > 2 And NH = 2) Or
                                    EsSabadoDomingo Or
                                    ((Horactm = HoraCero And Turno.Contains("MAÑANA") And NH > 1 And Horam(1) <= TimeSpan.Parse("15:30:00")) Or
                                    ((NP = 3) And Turno.Contains("MAÑANA")) Or
                                    (Horam(NP) <= TimeSpan.Parse("15:30:00") And Turno.Contains("MAÑANA")) Or
                                    (NP > 4 And NH = 3 And Horam(NH) <= TimeSpan.Parse("15:30:00") And Turno.Contains("MAÑANA")))) And
                                (Resp(NH) <> "PICADA HORA EXTRA") Then
                                        ' Horactm records the latest morning punch before
                                        ' POSIBLEINICIOTARDE, or any morning punch once there are
                                        ' more than four. Once set, it closes the first and fifth
                                        ' conditions above to later punches.
                                        If Horam(NH) >= horDia.OBLIGADOFINMAÑANA And Horam(NH) < horDia.POSIBLEINICIOTARDE Or NP > 4 Then
                                            Horactm = Horam(NH)
                                        End If
                                        If Horam(NH) < horDia.POSIBLEINICIOTARDE Or NP > 4 Then
                                            Horactm = Horam(NH)
                                        End If
                                        ' A HORA INICIO MAÑANA punch counts from the habitual
                                        ' morning start when it is the first punch. In any later
                                        ' position its time is set to HoraCero.
                                        If Moti(NH) = "HORA INICIO MAÑANA" Then
                                            If NH = 1 Then
                                                Horam(NH) = horDia.HABITUALINICIOMAÑANA
                                                Numpich = 1
                                            Else
                                                Horam(NH) = HoraCero
                                            End If
                                            kn = kn + kn
                                        End If
                                        ' A HORA FIN MAÑANA on the first punch is set to HoraCero
                                        ' and flagged in its text. On a later punch it moves to
                                        ' the habitual end (the afternoon habitual end on an
                                        ' afternoon shift) and becomes the morning end.
                                        If Moti(NH) = "HORA FIN MAÑANA" And NH = 1 Then
                                            Horam(NH) = HoraCero
                                            Cinc(NH) = Cinc(NH) & " HORA FIN EN 1ª PICADA"
                                            Numpfm = Numpfm + Numpfm
                                        End If
                                        If Moti(NH) = "HORA FIN MAÑANA" And NH > 1 Then
                                            Horam(NH) = horDia.HABITUALFINMAÑANA
                                            If Turno.Contains("TARDE") Then Horam(NH) = horDia.HABITUALFINTARDE
                                            Numpicha = NH
                                            Numpfm = Numpfm + Numpfm
                                        End If
                                        If Moti(NH) = "HORA INICIO MAÑANA" And NH = 2 Then
                                            Horam(NH) = HoraCero
                                            Cinc(NH) = Cinc(NH) & " HORA INICIAL EN 2ª PICADA"
                                            Numpfm = Numpfm + Numpfm
                                        End If
                                        ' A later morning punch without an incidence takes over as
                                        ' the end, and the earlier end is set to HoraCero. After a
                                        ' HORA FIN MAÑANA at punch 2 sets Numpicha to 2, a plain
                                        ' punch 3 sets Horam(2) to HoraCero and makes Numpicha 3.
                                        If NH > Numpicha And Moti(NH) = "" And Numpicha > 0 Then
                                            Horam(Numpicha) = HoraCero
                                            Numpicha = NH
                                        End If
                                        ' Npm tracks the last punch placed in the morning group;
                                        ' the morning row loop runs from 1 to Npm.
                                        Npm = NH
                                        ' GUARDIA, DIA ANDALUCIA and IGNORAR clear the scheduled,
                                        ' worked and extra figures at this point.
                                        If Resp(NH) = "GUARDIA" Or Resp(NH) = "DIA ANDALUCIA" Or Moti(NH) = "IGNORAR" Then
                                            Horatra = HoraCero
                                            Htra = HoraCero
                                            Horasextracom = HoraCero
                                            Horasextragua = HoraCero
                                        End If
                                    Else
                                        If Moti(NH) = "HORA FIN MAÑANA" And NH > 1 And Turno.Contains("TARDE") Then Horam(NH) = horDia.HABITUALFINTARDE
                                        ' The first punch outside the morning group cuts the
                                        ' morning end back to Npm. Suppose this leaves no morning
                                        ' punch on an unflagged day outside an afternoon shift,
                                        ' while an HORASDURACION absence covers the day and none
                                        ' with COMPENSACIONESYDESCUENTOS does. Then an absence row
                                        ' is written and totalled the same way as an uncovered
                                        ' day.
                                        If Numpicha > Npm Then
                                            Numpicha = Npm
                                            If Ho And Npm = 0 And Not Turno.Contains("TARDE") And EsSabadoDomingo = False Then
                                                If ac = False Then
                                                    Inci = "AUSENTE EL: " & Fecha.Day.ToString.PadLeft(2, "0") & "/" & Fecha.Month.ToString.PadLeft(2, "0") & "/" & Fecha.Year.ToString
                                                    Horainc = -(horDia.OBLIGADOFINMAÑANA - horDia.OBLIGADOINICIOMAÑANA)
                                                    Htra = HoraCero
                                                    Dif = Htra - Horatra
                                                    Horatrat += Horatra
                                                    Htrat += Htra
                                                    Htratat += Htratar
                                                    Htratact += Htratarc
                                                    Htratacto += Htratarco
                                                    Horabont += Horabon
                                                    Horabonguat += Horabongua
                                                    Horainct += Horainc
                                                    Dift += Dif
                                                    Cabefech(BloquesPlantilla, Fecha, p.NIF)
                                                    Datoshor(BloquesPlantilla, p.NIF, Fecha)
                                                End If
                                            End If
                                        End If
                                        ' The afternoon group starts right after the morning
                                        ' group, or at punch 1 (Numpich) on an afternoon shift.
                                        Numpichat = Npm + 1
                                        If Turno.Contains("TARDE") Then
                                            Numpichat = Numpich
                                        End If
                                        ' An afternoon start earlier than POSIBLEINICIOTARDE is
                                        ' moved up to it: a 15:10 punch with POSIBLEINICIOTARDE at
                                        ' 15:30 counts from 15:30. With APLICAFACTORUJIER, an
                                        ' overtime punch keeps its real time.
                                        If NH = Numpichat And Horam(NH) < horDia.POSIBLEINICIOTARDE And (Not Horario.APLICAFACTORUJIER Or Horario.APLICAFACTORUJIER And Resp(NH) <> "PICADA HORA EXTRA") Then
                                            Horam(NH) = horDia.POSIBLEINICIOTARDE
                                        End If
                                        ' The overtime figures are cleared for every punch outside
                                        ' the morning group, so when the loop ends they hold only
                                        ' what the last punch computed.
                                        Horafintar = HoraCero
                                        Horasextracom = HoraCero
                                        Horasextragua = HoraCero
                                        Horasext = HoraCero
                                        Dim Hsext1iniciop As TimeSpan
                                        Dim Hsext1finp As TimeSpan
                                        Dim Hsext1fac As Double
                                        Dim Hsext2iniciop As TimeSpan
                                        Dim Hsext2finp As TimeSpan
                                        Dim Hsext2fac As Double
                                        ' The overtime bands default to the schedule's own two
                                        ' bands. Missing values leave the locals at zero time and
                                        ' factor 0, which fail the band tests below.
                                        If Horario.HORAINICIOEXTRA1.HasValue Then Hsext1iniciop = Horario.HORAINICIOEXTRA1
                                        If Horario.HORAFINEXTRA1.HasValue Then Hsext1finp = Horario.HORAFINEXTRA1
                                        If Horario.FACTOREXTRA1.HasValue Then Hsext1fac = Horario.FACTOREXTRA1
                                        If Horario.HORAINICIOEXTRA2.HasValue Then Hsext2iniciop = Horario.HORAINICIOEXTRA2
                                        If Horario.HORAFINEXTRA2.HasValue Then Hsext2finp = Horario.HORAFINEXTRA2
                                        If Horario.FACTOREXTRA2.HasValue Then Hsext2fac = Horario.FACTOREXTRA2
                                        If NH = NP Then     'Si es perteneciente al ultimo grupo
                                            If Horam(NH) > horDia.POSIBLEFINTARDE And horDia.POSIBLEFINTARDE > HoraCero And Resp(NH) <> "PICADA HORA EXTRA" And Moti(NH) <> "IGNORAR" Then     'Si hay horarios de tarde a partir de hora fin posible tarde Horam(NH)<hora fin posible tarde
                                                ' The real exit is kept in Horafintar for the band
                                                ' arithmetic. On unflagged days Horam is cut back to
                                                ' POSIBLEFINTARDE, so ordinary time ends there.
                                                Hfinaltar = Horam(NH)
                                                Horafintar = Horam(NH)
                                                If Not EsSabadoDomingo Then
                                                    Horam(NH) = horDia.POSIBLEFINTARDE
                                                End If
                                                ' The timetable's TRAMO bands replace the schedule's
                                                ' bands only when HORAINICIOEXTRA1 (or 2) equals
                                                ' HoraCero. A null value compares as Nothing, which
                                                ' If treats as False, so it keeps the schedule's
                                                ' band.
                                                If Horario.HORAINICIOEXTRA1 = HoraCero And horDia.TRAMO1INICIO > HoraCero Then
                                                    Hsext1iniciop = horDia.TRAMO1INICIO
                                                    Hsext1finp = horDia.TRAMO1FIN
                                                    Hsext1fac = horDia.TRAMO1FACTOR
                                                End If
                                                If Horario.HORAINICIOEXTRA2 = HoraCero And horDia.TRAMO2INICIO > HoraCero Then
                                                    Hsext2iniciop = horDia.TRAMO2INICIO
                                                    Hsext2finp = horDia.TRAMO2FIN
                                                    Hsext2fac = horDia.TRAMO2FACTOR
                                                End If
                                                ' Extra time runs from the band start to the earlier
                                                ' of band end and real exit, times the factor: a
                                                ' band from 18:00 to 20:00 at factor 1.5 with exit
                                                ' at 19:30 gives 1:30 x 1.5 = 2:15. With
                                                ' HORAEXTRACOMPENSAMES the result goes to
                                                ' Horasextracom, otherwise to Horasextragua, where
                                                ' band 2 adds to band 1.
                                                If Hsext1iniciop > HoraCero And Hsext1finp > HoraCero And Hsext1fac > 0 And Horario.APLICAFACTPERSONHAB Then
                                                    Horasext = MaxHora(HoraCero, MinHora(Hsext1finp, Horafintar) - Hsext1iniciop)
                                                    If Horario.HORAEXTRACOMPENSAMES Then
                                                        Horasextracom = TimeSpan.FromMilliseconds(Horasext.TotalMilliseconds * Hsext1fac)
                                                    Else
                                                        Horasextragua = TimeSpan.FromMilliseconds(Horasext.TotalMilliseconds * Hsext1fac)
                                                    End If
                                                End If
                                                If Hsext2iniciop > HoraCero And Hsext2finp > HoraCero And Hsext2fac > 0 And Horafintar > Hsext2iniciop And Horario.APLICAFACTPERSONHAB Then
                                                    Horasext = MaxHora(HoraCero, MinHora(Hsext2finp, Horafintar) - Hsext2iniciop)
                                                    If Horario.HORAEXTRACOMPENSAMES Then
                                                        Horasextracom += TimeSpan.FromMilliseconds(Horasext.TotalMilliseconds * Hsext2fac)
                                                    Else
                                                        Horasextragua += TimeSpan.FromMilliseconds(Horasext.TotalMilliseconds * Hsext2fac)
                                                    End If
                                                End If
                                                ' On a flagged day, worked time becomes the raw
                                                ' length of the last band computed before its factor
                                                ' is applied: band 2 if it applied, otherwise band
                                                ' 1, or HoraCero if neither did.
                                                If EsSabadoDomingo Then
                                                    Htra = Horasext
                                                End If
                                                ' For GUARDIA, DIA ANDALUCIA or IGNORAR on the last
                                                ' punch, worked time runs from the afternoon start
                                                ' to the punch two before the last. With two punches
                                                ' or fewer, every figure is set to HoraCero.
                                                If Resp(NH) = "GUARDIA" Or Resp(NH) = "DIA ANDALUCIA" Or Moti(NH) = "IGNORAR" Then
                                                    If NH > 2 Then
                                                        Htra = Horam(NH - 2) - Horam(Numpichat)
                                                    Else
                                                        Horatra = HoraCero
                                                        Htra = HoraCero
                                                        Horasextracom = HoraCero
                                                        Horasextragua = HoraCero
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' With an HORASDURACION absence, and unless the afternoon group
                                ' starts at punch 1, the day's current figures are added to the
                                ' totals here and then cleared. If any morning punch exists, the
                                ' scheduled hours are dropped first.
                                If Ho And Not (Numpich = Numpichat) Then
                                    If Npm > 0 Then Horatra = HoraCero
                                    Dif = Htra - Horatra
                                    Horatrat += Horatra
                                    Htrat += Htra
                                    Htratat += Htratar
                                    Htratact += Htratarc
                                    Htratacto += Htratarco
                                    Horabont += Horabon
                                    Horabonguat += Horabongua
                                    Dift += Dif
                                    Htra = HoraCero
                                    Htratar = HoraCero
                                    Htratarc = HoraCero
                                    Htratarco = HoraCero
                                    Horabon = HoraCero
                                    Horabongua = HoraCero
                                End If
                                ' The afternoon group always ends at the day's last punch.
                                Numpichatar = NP
                                If Not Turno.Contains("TARDE") Then
                                    For NH = 1 To Npm
                                        ' Morning rows are labelled with the XHTML entity for Ñ
                                        ' followed by the weekday name from dia.
                                        Maota = "MA&Ntilde;ANA " & dia(Fecha.DayOfWeek)
                                        Hora = Horam(NH)
                                        HOR = Horamc(NH)
                                        Inci = Cinc(NH)
                                        Htra = HoraCero
                                        Dif = HoraCero
                                        Horainc = HoraCero
                                        Horabon = HoraCero
                                        Horabongua = HoraCero
                                        Dim hinim As TimeSpan = HoraCero
                                        Dim hfinm As TimeSpan = HoraCero
                                        Dim saltotarde As Boolean = False
                                        Horatra = HoraCero
                                        ' The scheduled morning hours are charged once, on the
                                        ' last morning row. Dif stays at minus that amount unless
                                        ' the end-of-morning calculation replaces it.
                                        If NH = Npm Then
                                            Horatra = horDia.HORASTRABAJOMAÑANA
                                            Dif = -Horatra
                                        End If
                                        ' Lateness on the first punch is stored as a negative:
                                        ' obligatory start 09:00 and a plain punch at 09:20 give
                                        ' Horainc -0:20. It is skipped when the first punch is
                                        ' also the morning end, when the punch has an incidence,
                                        ' when Resp is ECS2, and when the obligatory start is
                                        ' HoraCero.
                                        If NH = Numpich And Not (Numpich = Numpicha) Then
                                            If Hora > horDia.OBLIGADOINICIOMAÑANA And Moti(NH) = "" And Resp(NH) <> "ECS2" And horDia.OBLIGADOINICIOMAÑANA > HoraCero Then
                                                Horainc = horDia.OBLIGADOINICIOMAÑANA - Hora
                                            End If
                                        End If
                                        ' A punch earlier than POSIBLEINICIOMAÑANA counts from
                                        ' that time: 07:10 with a possible start of 07:30 becomes
                                        ' 07:30. Horam is updated so the worked span below uses
                                        ' the new value.
                                        If Hora < horDia.POSIBLEINICIOMAÑANA Then
                                            Horabon = HoraCero
                                            Hora = horDia.POSIBLEINICIOMAÑANA
                                            Horam(NH) = Hora
                                        End If
                                        ' On a flagged day with FACTORVIESABDOM above zero, Htra
                                        ' times the factor goes to the compensable or paid bonus,
                                        ' and the row's worked, difference, lateness and scheduled
                                        ' figures are set to HoraCero.
                                        If Horario.FACTORVIESABDOM > 0 And EsSabadoDomingo Then
                                            If Horario.HORAEXTRACOMPENSAMES Then
                                                Horabon = TimeSpan.FromMilliseconds(Htra.TotalMilliseconds * Horario.FACTORVIESABDOM)
                                                Horasextracom = Horabon
                                            Else
                                                Horabongua = TimeSpan.FromMilliseconds(Htra.TotalMilliseconds * Horario.FACTORVIESABDOM)
                                                Horasextragua = Horabon
                                            End If
                                            Htra = HoraCero
                                            Dif = HoraCero
                                            Horainc = HoraCero
                                            Horatra = HoraCero
                                        End If
                                        ' The morning end row computes the worked span. A punch
                                        ' later than POSIBLEFINMAÑANA is cut back to it. A punch
                                        ' before OBLIGADOFINMAÑANA without an incidence counts as
                                        ' leaving early: 13:40 against 14:00 gives Horainc -0:20.
                                        ' Worked time is end minus start, so 08:00 to 14:30 gives
                                        ' 6:30, and against 7:00 scheduled Dif is -0:30.
                                        If NH = Numpicha And Not (Numpich = Numpicha) Then
                                            If Hora > horDia.POSIBLEFINMAÑANA Then
                                                If Hora > horDia.POSIBLEINICIOTARDE And horDia.POSIBLEINICIOTARDE <> HoraCero Then saltotarde = True
                                                Hora = horDia.POSIBLEFINMAÑANA
                                                Horam(NH) = Hora
                                            End If
                                            If Hora < horDia.OBLIGADOFINMAÑANA And Moti(NH) = "" Then
                                                Horainc = Hora - horDia.OBLIGADOFINMAÑANA
                                            End If
                                            hinim = Horam(Numpich)
                                            hfinm = Horam(NH)
                                            Htra = hfinm - hinim
                                            Dif = Htra - Horatra
                                            If Horario.FACTORVIESABDOM > 0 And EsSabadoDomingo Then
                                                If Horario.HORAEXTRACOMPENSAMES Then
                                                    Horabon = TimeSpan.FromMilliseconds(Htra.TotalMilliseconds * Horario.FACTORVIESABDOM)
                                                    Horasextracom = Horabon
                                                Else
                                                    Horabongua = TimeSpan.FromMilliseconds(Htra.TotalMilliseconds * Horario.FACTORVIESABDOM)
                                                    Horasextragua = Horabon
                                                End If
                                                Htra = HoraCero
                                                Dif = HoraCero
                                                Horainc = HoraCero
                                                Horatra = HoraCero
                                                If Resp(NH) = "GUARDIA" Or Resp(NH) = "DIA ANDALUCIA" Or Moti(NH) = "IGNORAR" Then
                                                    Horatra = HoraCero
                                                    Htra = HoraCero
                                                    Horasextracom = HoraCero
                                                    Horabon = HoraCero
                                                    Horabongua = HoraCero
                                                    Horasextragua = HoraCero
                                                End If
                                            End If
                                        End If
                                        If Numpicha = 1 And Turno.Contains("TARDE") Then
                                            Inci = "FALTA PICADA DE LA MAÑANA"
                                            Horainc = HoraCero
                                            hfinm = HoraCero
                                            Htra = HoraCero
                                            Dif = Htra - Horatra
                                        End If
                                        ' With two punches whose first is HORA FIN MAÑANA, the
                                        ' second row is charged the whole obligatory morning span
                                        ' as missing time.
                                        If Moti(1) = "HORA FIN MAÑANA" And NP = 2 And NH = 2 Then
                                            Horainc = -(horDia.OBLIGADOFINMAÑANA - horDia.OBLIGADOINICIOMAÑANA)
                                            Dif = Htra - Horatra
                                        End If
                                        ' Each morning row adds its own figures to the totals. The
                                        ' date header goes on the first morning row and on any row
                                        ' with incidence text; And binds tighter than Or, so the
                                        ' test reads NH = Numpich Or (Inci not empty and not
                                        ' Nothing).
                                        Horatrat += Horatra
                                        Htrat += Htra
                                        Horabont += Horabon
                                        Horabonguat += Horabongua
                                        Horainct += Horainc
                                        Dift += Dif
                                        If NH = Numpich Or Inci <> "" And Inci IsNot Nothing Then Cabefech(BloquesPlantilla, Fecha, p.NIF)
                                        Datoshor(BloquesPlantilla, p.NIF, Fecha)
                                    Next
                                End If
                                ' On an afternoon shift every punch from 1 onward is handled as
                                ' afternoon.
                                If Turno.Contains("TARDE") Then Npm = 0
                                Dim Pcurini As Integer = 0
                                Dim Pcurfin As Integer = 0
                                For NH = Npm + 1 To NP
                                    ' The first PICADA CURSO punch opens a course span and the
                                    ' next one closes it. When the closing punch is not the last
                                    ' punch, the afternoon group is moved to start just after it.
                                    If Resp(NH) = "PICADA CURSO" Then
                                        If Pcurini = 0 Then
                                            Pcurini = NH
                                        Else
                                            Pcurfin = NH
                                            If NH < NP Then Numpichat = NH + 1
                                        End If
                                    End If
                                    ' With APLICAFACTORUJIER, punches 1 and 2 both marked PICADA
                                    ' HORA EXTRA on a day with more than two punches form an
                                    ' overtime pair. A gap of 15 minutes or more is rounded to
                                    ' whole hours and doubled: the start rounds up when its
                                    ' minutes exceed 44, and the end rounds up when its minutes
                                    ' reach 15. So 07:50 to 09:20 becomes 08:00 to 10:00, and 2:00
                                    ' x 2 = 4:00, recorded with factor 2. The afternoon group then
                                    ' starts at punch 3.
                                    If NH = 2 And NP > 2 And Resp(NH) = "PICADA HORA EXTRA" And Resp(NH - 1) = "PICADA HORA EXTRA" And Horario.APLICAFACTORUJIER Then
                                        If (Horam(NH).TotalMilliseconds - Horam(NH - 1).TotalMilliseconds) >= 15 * 60 * 1000 Then
                                            Dim hs1, hs2 As TimeSpan
                                            Dim tsex As Double
                                            hs1 = Horam(NH - 1)
                                            hs2 = Horam(NH)
                                            If hs1.Minutes > 44 Then
                                                hs1 = TimeSpan.FromHours(Horam(NH - 1).Hours + 1)
                                            Else
                                                hs1 = TimeSpan.FromHours(Horam(NH - 1).Hours)
                                            End If
                                            If hs2.Minutes < 15 Then
                                                hs2 = TimeSpan.FromHours(Horam(NH).Hours)
                                            Else
                                                hs2 = TimeSpan.FromHours(Horam(NH).Hours + 1)
                                            End If
                                            tsex = (hs2.TotalMilliseconds - hs1.TotalMilliseconds) * 2
                                            Horasextragua = TimeSpan.FromMilliseconds(tsex)
                                            Horasextracom = HoraCero
                                            If Not tsex = 0 Then
                                                Dim NuevaHoraExtra As New bdParlamento.HORASEXTRAS
                                                NuevaHoraExtra.FECHAHORAINICIO = Fecha
                                                NuevaHoraExtra.FECHAHORAFIN = Fecha
                                                NuevaHoraExtra.HORASASUMAR = TimeSpan.FromMilliseconds(tsex)
                                                NuevaHoraExtra.FACTOR = 2
                                                NuevaHoraExtra.DESCRIPCION = "SERVICIOS EXTRAORDINARIOS de " & hs1.ToString & " a " & hs2.ToString
                                                horasextras.Add(NuevaHoraExtra)
                                            End If
                                        End If
                                        Numpichat = 3
                                        Htratar = HoraCero
                                    End If
                                    ' Afternoon rows are labelled TARDE followed by the weekday
                                    ' name, and each row starts from cleared row figures.
                                    Maota = "TARDE " & dia(Fecha.DayOfWeek)
                                    Hora = Horam(NH)
                                    Inci = Cinc(NH)
                                    Htra = HoraCero
                                    HOR = Horamc(NH)
                                    Dif = HoraCero
                                    Horainc = HoraCero
                                    Horabon = HoraCero
                                    Horabongua = HoraCero
                                    ' The second punch of an overtime pair carries the pair's
                                    ' overtime as this row's bonus. Clearing the shared figures
                                    ' stops later rows from counting it again.
                                    If NH = 2 And Resp(NH) = "PICADA HORA EXTRA" And Resp(NH - 1) = "PICADA HORA EXTRA" Then
                                        Horabon = Horasextracom
                                        Horabongua = Horasextragua
                                        Horasextracom = HoraCero
                                        Horasextragua = HoraCero
                                    End If
                                    Dim hinit As TimeSpan = HoraCero
                                    Dim hfint As TimeSpan = HoraCero
                                    Dim saltomañana As Boolean = False
                                    ' Scheduled afternoon hours are kept only on the last row of
                                    ' an afternoon shift, where they are set below.
                                    If Turno.Contains("MAÑANA") Or NH < NP Then
                                        Horatra = HoraCero
                                    End If
                                    Htrata = HoraCero
                                    Htratarc = HoraCero                'Horas continuadas auienza todo a cero
                                    Dim fucd As TimeSpan = HoraCero
                                    If NH = Numpichatar Then
                                        If Resp(NH) <> "SACT" And Resp(NH) <> "SACTO" Then
                                            ' When the last punch is an overtime punch, ordinary
                                            ' time stops at the punch two before it. Example:
                                            ' afternoon start 16:00 at punch 3, exit 19:00 at
                                            ' punch 4, and overtime 19:30 to 21:00 at punches 5
                                            ' and 6 give Htratar 3:00. The Try adds the indexes
                                            ' and the person to the message if an index falls
                                            ' outside the arrays.
                                            Htratar = Horam(Numpichatar) - Horam(Numpichat)
                                            Try
                                                If Resp(Numpichatar) = "PICADA HORA EXTRA" AndAlso NP > 2 AndAlso Horam(Numpichatar - 2) > Horam(Numpichat) Then 'ECS antes de de entrada
                                                    Htratar = Horam(Numpichatar - 2) - Horam(Numpichat)
                                                End If
                                            Catch ex As Exception
                                                Throw New Exception(ex.Message & ". Pfinta: " & Numpichatar.ToString & " Npicadas: " & NP.ToString & " Pinita: " & Numpichat.ToString & " Cinc.length:" & Resp.Length & " Horam.Length: " & Horam.Length & " Persona" & p.APELLIDOSNOMBRE)
                                            End Try

                                            If Resp(Numpichatar) = "PICADA HORA EXTRA" AndAlso NP > 2 AndAlso Horam(Numpichatar - 2) > Horam(Numpichat) Then 'ECS antes de de entrada
                                                Htratar = Horam(Numpichatar - 2) - Horam(Numpichat)
                                            End If
                                            ' On a flagged day, or on a Friday outside an
                                            ' afternoon shift, each combined with FACTORVIESABDOM,
                                            ' and on any day whose timetable has no
                                            ' POSIBLEFINTARDE, the whole afternoon span becomes
                                            ' overtime and ordinary afternoon time is set to
                                            ' HoraCero.
                                            If EsSabadoDomingo And Horario.FACTORVIESABDOM Or Fecha.DayOfWeek = DayOfWeek.Friday And Horario.FACTORVIESABDOM And Not Turno.Contains("TARDE") Or horDia.POSIBLEFINTARDE = HoraCero Then
                                                ' Outside REGIMEN INTERIOR, the span is multiplied
                                                ' by FACTOREXTRA2. In REGIMEN INTERIOR it is rounded
                                                ' up to the next hour when its minutes exceed 14,
                                                ' and then doubled: 2:20 becomes 3:00, giving 6:00,
                                                ' while 2:10 stays 2:10, giving 4:20.
                                                If p.ENUMERACIONES6.DESCRIPCION <> "REGIMEN INTERIOR" Then
                                                    If Horario.HORAEXTRACOMPENSAMES Then
                                                        Horasextracom = TimeSpan.FromMilliseconds(Htratar.TotalMilliseconds * Horario.FACTOREXTRA2)
                                                    Else
                                                        Horasextragua = TimeSpan.FromMilliseconds(Htratar.TotalMilliseconds * Horario.FACTOREXTRA2)
                                                    End If
                                                Else
                                                    If Htratar.Minutes > 14 Then Htratar = TimeSpan.Parse((Integer.Parse(Htratar.Hours) + 1).ToString.PadLeft(2, "0") & ":00:00")
                                                    Horasextracom = TimeSpan.FromMilliseconds(Htratar.TotalMilliseconds * 2)
                                                End If
                                                Htratar = HoraCero
                                            End If
                                            ' On an afternoon shift the span counts as the day's
                                            ' worked time against HORASTRABAJOTARDE instead of as
                                            ' afternoon time. In a single-line If, every statement
                                            ' after Then is conditional, including those joined by
                                            ' colons.
                                            If Turno.Contains("TARDE") Then Horatra = horDia.HORASTRABAJOTARDE : Htra = Htratar : Htratar = HoraCero
                                        Else
                                            ' SACT and SACTO punches put the span into Htratarc or
                                            ' Htratarco instead of the ordinary afternoon figure.
                                            If Resp(NH) = "SACT" Then Htratarc = Horam(Numpichatar) - Horam(Numpichat)
                                            If Resp(NH) = "SACTO" Then Htratarco = Horam(Numpichatar) - Horam(Numpichat)
                                        End If
                                        ' A course that covers exactly the afternoon range moves
                                        ' that range into course hours. Otherwise, course hours
                                        ' are the time between the two course punches.
                                        If Pcurfin > 0 Then
                                            If Numpichat = Pcurini And Numpichatar = Pcurfin Then
                                                Horascurso = Htratar : Htratar = HoraCero
                                            Else
                                                Horascurso = Horam(Pcurfin) - Horam(Pcurini)
                                            End If

                                        End If
                                        ' For a day that ends on an overtime punch: without
                                        ' APLICAFACTORUJIER the time is split over overtime bands;
                                        ' with it, the rounded doubling in the Else branch is
                                        ' used.
                                        If Resp(Numpichatar) = "PICADA HORA EXTRA" Then 'Horas Extras
                                            If Horario.APLICAFACTORUJIER = False Then
                                                ' On a flagged day with APLICAFACTPERSONHAB, the
                                                ' whole afternoon span is paid at FACTORVIESABDOM.
                                                If Horario.APLICAFACTPERSONHAB And EsSabadoDomingo Then
                                                    Horasextragua = TimeSpan.FromMilliseconds((Horam(Numpichatar).TotalMilliseconds - Horam(Numpichat).TotalMilliseconds) * Horario.FACTORVIESABDOM)
                                                Else
                                                    ' With six punches, the ordinary afternoon span ends
                                                    ' at punch 4, and only in that case does Htratar
                                                    ' survive this branch.
                                                    If NP = 6 Then Htratar = Horam(Numpichatar - 2) - Horam(Numpichat)
                                                    If Horasextracom <> HoraCero Then Horasextracom = HoraCero
                                                    'Personal de hacienda
                                                    Dim HsextP1i, HsextP1f, HsextP2i, HsextP2f As TimeSpan?
                                                    Dim HsextP1fa, HsextP2fa As Decimal?
                                                    ' The bands come from the timetable's TRAMO values,
                                                    ' or from the schedule's own bands when the first
                                                    ' TRAMO band starts at HoraCero.
                                                    HsextP1i = horDia.TRAMO1INICIO : HsextP1f = horDia.TRAMO1FIN : HsextP1fa = horDia.TRAMO1FACTOR
                                                    HsextP2i = horDia.TRAMO2INICIO : HsextP2f = horDia.TRAMO2FIN : HsextP2fa = horDia.TRAMO2FACTOR
                                                    If HsextP1i = HoraCero Then
                                                        HsextP1i = Horario.HORAINICIOEXTRA1 : HsextP1f = Horario.HORAFINEXTRA1 : HsextP1fa = Horario.FACTOREXTRA1
                                                        HsextP2i = Horario.HORAINICIOEXTRA2 : HsextP2f = Horario.HORAFINEXTRA2 : HsextP2fa = Horario.FACTOREXTRA2
                                                    End If

                                                    'antiguo hay saltos de tarde maññana que permanecen aqui ... proceso de caso generico
                                                    If Horam(Numpichat) <= HsextP1i Then
                                                        ' When the afternoon both starts and ends before
                                                        ' band 1, the ordinary span is paid at factor 1 and
                                                        ' recorded as a single HORASEXTRAS row.
                                                        If Horam(Numpichatar) <= HsextP1i Then
                                                            Horasextragua = Htratar
                                                            Dim NuevaHoraExtra As New bdParlamento.HORASEXTRAS
                                                            NuevaHoraExtra.FECHAHORAINICIO = Fecha
                                                            NuevaHoraExtra.FECHAHORAFIN = Fecha
                                                            NuevaHoraExtra.HORASASUMAR = Htratar
                                                            NuevaHoraExtra.FACTOR = 1
                                                            NuevaHoraExtra.DESCRIPCION = "SERVICIOS EXTRAORDINARIOS de " & Horam(Numpichat).ToString & " a " & Horam(Numpichatar).ToString
                                                            horasextras.Add(NuevaHoraExtra)
                                                        Else
                                                            ' Otherwise up to three parts are paid, and each
                                                            ' nonzero part gets its own row. Time before
                                                            ' POSIBLEINICIOTARDE is doubled. Each band counts
                                                            ' from its start to the earlier of its end and the
                                                            ' exit, times its factor, floored at zero. Example:
                                                            ' start 15:00 with POSIBLEINICIOTARDE 15:30 gives
                                                            ' 1:00; band 1 18:00–20:00 x1.5 and band 2
                                                            ' 20:00–22:00 x2 with exit 21:00 give 3:00 and 2:00,
                                                            ' for 6:00 in total.
                                                            Dim tram1i, tram1f, tram2f As Double
                                                            tram1i = 0
                                                            If horDia.POSIBLEINICIOTARDE <> HoraCero Then tram1i = Math.Max(0, (horDia.POSIBLEINICIOTARDE.Value.TotalMilliseconds - Horam(Numpichat).TotalMilliseconds) * 2)
                                                            tram1f = Math.Max(0, Double.Parse((Math.Min(Double.Parse(Horam(Numpichatar).TotalMilliseconds), Double.Parse(HsextP1f.Value.TotalMilliseconds)) - HsextP1i.Value.TotalMilliseconds) * HsextP1fa))
                                                            tram2f = Math.Max(0, Double.Parse((Math.Min(Double.Parse(Horam(Numpichatar).TotalMilliseconds), Double.Parse(HsextP2f.Value.TotalMilliseconds)) - HsextP2i.Value.TotalMilliseconds) * HsextP2fa))
                                                            Horasextragua = TimeSpan.FromMilliseconds(tram1i + tram1f + tram2f)
                                                            If tram1i Then
                                                                Dim NuevaHoraExtra As New bdParlamento.HORASEXTRAS
                                                                NuevaHoraExtra.FECHAHORAINICIO = Fecha
                                                                NuevaHoraExtra.FECHAHORAFIN = Fecha
                                                                NuevaHoraExtra.HORASASUMAR = TimeSpan.FromMilliseconds(tram1i)
                                                                NuevaHoraExtra.FACTOR = 2
                                                                NuevaHoraExtra.DESCRIPCION = "SERVICIOS EXTRAORDINARIOS de " & Horam(Numpichat).ToString & " a " & horDia.POSIBLEINICIOTARDE.ToString
                                                                horasextras.Add(NuevaHoraExtra)
                                                            End If

                                                            If tram1f Then
                                                                Dim NuevaHoraExtra As New bdParlamento.HORASEXTRAS
                                                                NuevaHoraExtra.FECHAHORAINICIO = Fecha
                                                                NuevaHoraExtra.FECHAHORAFIN = Fecha
                                                                NuevaHoraExtra.HORASASUMAR = TimeSpan.FromMilliseconds(tram1f)
                                                                NuevaHoraExtra.FACTOR = HsextP1fa
                                                                NuevaHoraExtra.DESCRIPCION = "SERVICIOS EXTRAORDINARIOS de " & HsextP1i.ToString & " al " & TimeSpan.FromMilliseconds(Math.Min(Double.Parse(Horam(Numpichatar).TotalMilliseconds), Double.Parse(HsextP1f.Value.TotalMilliseconds))).ToString & " Factor x " & HsextP1fa.ToString
                                                                horasextras.Add(NuevaHoraExtra)
                                                            End If
                                                            If tram2f Then
                                                                Dim NuevaHoraExtra As New bdParlamento.HORASEXTRAS
                                                                NuevaHoraExtra.FECHAHORAINICIO = Fecha
                                                                NuevaHoraExtra.FECHAHORAFIN = Fecha
                                                                NuevaHoraExtra.HORASASUMAR = TimeSpan.FromMilliseconds(tram2f)
                                                                NuevaHoraExtra.FACTOR = HsextP2fa
                                                                NuevaHoraExtra.DESCRIPCION = "SERVICIOS EXTRAORDINARIOS de " & HsextP2i.ToString & " al " & TimeSpan.FromMilliseconds(Math.Min(Double.Parse(Horam(Numpichatar).TotalMilliseconds), Double.Parse(HsextP2f.Value.TotalMilliseconds))).ToString & " Factor x " & HsextP2fa.ToString
                                                                horasextras.Add(NuevaHoraExtra)
                                                            End If
                                                        End If
                                                    Else
                                                        ' When the afternoon starts inside or after band 1,
                                                        ' band 1 is counted from the real start instead of
                                                        ' the band start. If both bands give nothing and the
                                                        ' last two punches are overtime punches, their plain
                                                        ' gap is paid instead, with no HORASEXTRAS row.
                                                        Dim tram1f, tram2f As Double
                                                        tram1f = Math.Max(0, Double.Parse((Math.Min(Double.Parse(Horam(Numpichatar).TotalMilliseconds), Double.Parse(HsextP1f.Value.TotalMilliseconds)) - Horam(Numpichat).TotalMilliseconds) * HsextP1fa))
                                                        tram2f = Math.Max(0, Double.Parse((Math.Min(Double.Parse(Horam(Numpichatar).TotalMilliseconds), Double.Parse(HsextP2f.Value.TotalMilliseconds)) - HsextP2i.Value.TotalMilliseconds) * HsextP2fa))

                                                        Horasextragua = TimeSpan.FromMilliseconds(tram1f + tram2f)
                                                        If tram1f <= 0 And tram2f <= 0 And Resp(Numpichatar) = "PICADA HORA EXTRA" And Resp(Numpichatar - 1) = "PICADA HORA EXTRA" Then
                                                            Horasextragua = TimeSpan.FromMilliseconds(Horam(Numpichatar).TotalMilliseconds - Horam(Numpichatar - 1).TotalMilliseconds)
                                                        End If

                                                        If tram1f Then
                                                            Dim NuevaHoraExtra As New bdParlamento.HORASEXTRAS
                                                            NuevaHoraExtra.FECHAHORAINICIO = Fecha
                                                            NuevaHoraExtra.FECHAHORAFIN = Fecha
                                                            NuevaHoraExtra.HORASASUMAR = TimeSpan.FromMilliseconds(tram1f)
                                                            NuevaHoraExtra.FACTOR = HsextP1fa
                                                            NuevaHoraExtra.DESCRIPCION = "SERVICIOS EXTRAORDINARIOS de " & Horam(Numpichat).ToString & " al " & TimeSpan.FromMilliseconds(Math.Min(Double.Parse(Horam(Numpichatar).TotalMilliseconds), Double.Parse(HsextP1f.Value.TotalMilliseconds))).ToString & " Factor x " & HsextP1fa.ToString
                                                            horasextras.Add(NuevaHoraExtra)
                                                        End If
                                                        If tram2f Then
                                                            Dim NuevaHoraExtra As New bdParlamento.HORASEXTRAS
                                                            NuevaHoraExtra.FECHAHORAINICIO = Fecha
                                                            NuevaHoraExtra.FECHAHORAFIN = Fecha
                                                            NuevaHoraExtra.HORASASUMAR = TimeSpan.FromMilliseconds(tram2f)
                                                            NuevaHoraExtra.FACTOR = HsextP2fa
                                                            NuevaHoraExtra.DESCRIPCION = "SERVICIOS EXTRAORDINARIOS de " & HsextP2i.ToString & " al " & TimeSpan.FromMilliseconds(Math.Min(Double.Parse(Horam(Numpichatar).TotalMilliseconds), Double.Parse(HsextP2f.Value.TotalMilliseconds))).ToString & " Factor x " & HsextP2fa.ToString
                                                            horasextras.Add(NuevaHoraExtra)
                                                        End If
                                                    End If
                                                    ' With fewer than six punches the ordinary afternoon
                                                    ' span is dropped, because all of it was handled as
                                                    ' overtime.
                                                    If NP < 6 Then Htratar = HoraCero
                                                End If
                                            Else
                                                ' With APLICAFACTORUJIER, when the last two punches
                                                ' are both overtime punches, the paid range is
                                                ' narrowed to just those two. It is then rounded and
                                                ' doubled the same way as the pair at punches 1 and
                                                ' 2: 17:50 to 20:20 becomes 18:00 to 21:00, and 3:00
                                                ' x 2 = 6:00. Spans under 15 minutes pay nothing,
                                                ' and ordinary afternoon time is dropped in both
                                                ' cases.
                                                If Resp(Numpichatar) = "PICADA HORA EXTRA" And Numpichat < Numpichatar - 1 And Resp(Numpichatar - 1) = "PICADA HORA EXTRA" Then  'Si picada fin es= ECS y Numpich < Numpfm - 1 ejemplo martes
                                                    Numpichat = Numpichatar - 1
                                                End If
                                                If (Horam(Numpichatar).TotalMilliseconds - Horam(Numpichat).TotalMilliseconds) >= 15 * 60 * 1000 Then
                                                    Dim hs1, hs2 As TimeSpan
                                                    Dim tsex As Double
                                                    hs1 = Horam(Numpichat)
                                                    hs2 = Horam(Numpichatar)
                                                    If hs1.Minutes > 44 Then 'Si el minuto es mayor de 44 redondeamos a la hora superior Ejemplo 15,45 ->16
                                                        hs1 = TimeSpan.FromHours(Horam(Numpichat).Hours + 1)
                                                    Else
                                                        hs1 = TimeSpan.FromHours(Horam(Numpichat).Hours)
                                                    End If
                                                    If hs2.Minutes < 15 Then 'Si el minuto es menor de 15 redondeamos a la hora inferior Ejemplo 20,13 ->20
                                                        hs2 = TimeSpan.FromHours(Horam(Numpichatar).Hours)
                                                    Else
                                                        hs2 = TimeSpan.FromHours(Horam(Numpichatar).Hours + 1)
                                                    End If
                                                    tsex = (hs2.TotalMilliseconds - hs1.TotalMilliseconds) * 2
                                                    Horasextragua = TimeSpan.FromMilliseconds(tsex)
                                                    Horasextracom = HoraCero
                                                    If Not tsex = 0 Then
                                                        Dim NuevaHoraExtra As New bdParlamento.HORASEXTRAS
                                                        NuevaHoraExtra.FECHAHORAINICIO = Fecha
                                                        NuevaHoraExtra.FECHAHORAFIN = Fecha
                                                        NuevaHoraExtra.HORASASUMAR = TimeSpan.FromMilliseconds(tsex)
                                                        NuevaHoraExtra.FACTOR = 2
                                                        NuevaHoraExtra.DESCRIPCION = "SERVICIOS EXTRAORDINARIOS de " & hs1.ToString & " a " & hs2.ToString
                                                        horasextras.Add(NuevaHoraExtra)
                                                    End If
                                                End If
                                                Htratar = HoraCero
                                            End If
                                        End If
                                        ' For GUARDIA, DIA ANDALUCIA or IGNORAR: on the last
                                        ' punch, when the afternoon group starts at Numpich,
                                        ' worked time runs to the punch two before the last.
                                        ' Otherwise the row's figures are cleared.
                                        If Resp(NH) = "GUARDIA" Or Resp(NH) = "DIA ANDALUCIA" Or Moti(NH) = "IGNORAR" Then
                                            If Numpich = Numpichat And NH = NP Then
                                                Htra = Horam(NH - 2) - Horam(Numpichat)
                                            Else
                                                Horatra = HoraCero
                                                Htra = HoraCero
                                                Horasextracom = HoraCero
                                                Horasextragua = HoraCero
                                            End If
                                        End If
                                        ' The last row carries the day's computed overtime as its
                                        ' compensable and paid bonus.
                                        Horabon = Horasextracom
                                        Horabongua = Horasextragua
                                    End If
                                    ' On a flagged day with FACTORVIESABDOM, the row's worked time
                                    ' becomes bonus at that factor, and the row is labelled with
                                    ' the weekday name alone.
                                    If EsSabadoDomingo And Horario.FACTORVIESABDOM Then
                                        If Horario.HORAEXTRACOMPENSAMES Then
                                            Horabon = TimeSpan.FromMilliseconds(Htra.TotalMilliseconds * Horario.FACTORVIESABDOM)
                                            Horasextracom = Horabon
                                        Else
                                            Horabongua = TimeSpan.FromMilliseconds(Htra.TotalMilliseconds * Horario.FACTORVIESABDOM)
                                            Horasextragua = Horabon
                                        End If
                                        Htra = HoraCero
                                        Dif = HoraCero
                                        Horainc = HoraCero
                                        Horatra = HoraCero
                                        Maota = dia(Fecha.DayOfWeek)
                                    End If
                                    ' Dif stays at HoraCero on the first row of a day with several
                                    ' punches; And binds tighter than Or here.
                                    If NH > 1 Or NH = 1 And NP = 1 Then     'Dif incidencia - 13.09.2021
                                        Dif = Htra - Horatra
                                    End If
                                    If Resp(NH) = "GUARDIA" Or Resp(NH) = "DIA ANDALUCIA" Or Moti(NH) = "IGNORAR" Then
                                        If Numpich = Numpichat And NH = NP Then
                                            Htra = Horam(NH - 2) - Horam(Numpichat)
                                        Else
                                            Horatra = HoraCero
                                            Htra = HoraCero
                                            Horasextracom = HoraCero
                                            Horasextragua = HoraCero
                                            Htratar = HoraCero
                                        End If
                                    End If
                                    ' Each afternoon row adds its figures to the running totals.
                                    ' The date header is written only for punch 1, which is the
                                    ' case only when the day has no morning rows, since the
                                    ' morning loop writes its own header.
                                    Horatrat += Horatra
                                    Htrat += Htra
                                    Htratat += Htratar
                                    Htratact += Htratarc
                                    Htratacto += Htratarco
                                    Horabont += Horabon
                                    Horascursot += Horascurso
                                    Horabonguat += Horabongua
                                    Dift += Dif
                                    If NH = 1 Then
                                        Cabefech(BloquesPlantilla, Fecha, p.NIF)
                                    End If
                                    Datoshor(BloquesPlantilla, p.NIF, Fecha)
                                    ' Row bonuses and course hours are cleared after each row so
                                    ' the next row does not add them again.
                                    Horabongua = HoraCero
                                    Horabon = HoraCero
                                    Horascurso = HoraCero
                                Next
                                ' The day-level figures are cleared before the compensations are
                                ' read.
                                Htra = HoraCero
                                Htratar = HoraCero
                                Htratarc = HoraCero
                                Htratarco = HoraCero
                                Horabon = HoraCero
                                Horabongua = HoraCero
                                ' For a day covered by an HORASDURACION absence, the covering
                                ' absences marked COMPENSACIONESYDESCUENTOS go to LeeAsistencias,
                                ' together with the morning and afternoon end indexes. ForzarLeer
                                ' is set when the day has punches.
                                If Ho = True Then
                                    Dim Compensaciones = p.ASISTENCIAS.Where(Function(x) x.FECHAOCURRENCIA.HasValue AndAlso x.FECHAOCURRENCIA.Value.Date <= Fecha AndAlso If(x.FECHAOCURRENCIAFIN, x.FECHAOCURRENCIA).Value.Date >= Fecha AndAlso x.COMPENSACIONESYDESCUENTOS).ToList
                                    Dim ForzarLeer = False
                                    If PichasNCT.Count > 0 Then ForzarLeer = True
                                    LeeAsistencias(bd, Compensaciones, BloquesPlantilla, p, Fecha, horDia, ForzarLeer, Turno, Numpicha, Numpichatar)
                                    Htra = HoraCero
                                    Inci = ""
                                End If
                            End If
                        End If
                    End If
                Next
                ' Writes the per-person totals block, passing the Horario left from the last day
                ' that had a schedule.
                Datostot(BloquesPlantilla, Horario)
                Dim ExisteHorasMes As Boolean
                ' Looks for a HORASMES row for exactly this period, using FechaInicio, which may
                ' have moved to FECHAALTA. With ActualizoMes, an existing row aborts the whole run
                ' before the SaveChanges call after the loop.
                ExisteHorasMes = p.HORASMES.Any(Function(x) x.FECHAINICIO.Date = FechaInicio.Date And x.FECHAFIN.Value.Date = FechaFin.Date)
                If ExisteHorasMes And ActualizoMes Then
                    Throw New Exception("Existe Horas Mes de " & p.APELLIDOSNOMBRE & "para las fechas elegidas, Elimine el registro Antes")
                End If
                If ActualizoMes Then
                    'Ahora procedemos a calcular las Horas Mes
                    Dim personita As bdParlamento.PERSONAS
                    ' The person is fetched again through bd.PERSONAS by IDPERSONA, and the new
                    ' rows are attached to that entity. First throws if no row matches.
                    personita = bd.PERSONAS.First(Function(x) x.IDPERSONA = p.IDPERSONA)
                    Dim paraActualizar As New bdParlamento.HORASMES
                    paraActualizar.IDPERSONA = p.IDPERSONA
                    paraActualizar.FECHAINICIO = FechaInicio
                    paraActualizar.FECHAFIN = FechaFin
                    paraActualizar.HORASJORNADAHABITUAL = Horatrat
                    ' Worked hours combine ordinary and afternoon time. SALDOJORNADAHABITUAL takes
                    ' Saldoa, which was computed at the start of this person's pass from the
                    ' totals the fields held at that moment.
                    paraActualizar.HORASTRABAJADASJORNADAHABITUAL = Htrat + Htratat
                    paraActualizar.SALDOJORNADAHABITUAL = Saldoa
                    paraActualizar.HORASTRABAJADASFUERAJORNADAHABITUALEXTX1 = Horabonguat
                    paraActualizar.HORASCURSOS = Horascursot
                    paraActualizar.SALDOHORASRECUPERABLES = Horainasist
                    'Procedemos a salvar el superavit para el mes siguiente
                    If Horario.APLICAFACTPERSONHAB Then
                        Dim NuevaHoraExtra As New bdParlamento.HORASEXTRAS
                        NuevaHoraExtra.FECHAHORAINICIO = FechaFin.AddDays(1)
                        NuevaHoraExtra.FECHAHORAFIN = FechaFin.AddDays(1)
                        NuevaHoraExtra.HORASASUMAR = Saldoa + Horabonguat + Horabont
                        paraActualizar.SALDOJORNADAHABITUAL = Saldoa + Horabonguat + Horabont
                        NuevaHoraExtra.FACTOR = 1
                        NuevaHoraExtra.DESCRIPCION = "Superávit mes de " & FechaFin.MesCastellano
                        horasextras.Add(NuevaHoraExtra)
                    End If
                    If Not horasextras Is Nothing Then
                        ' Every overtime record built for this person, including the surplus row,
                        ' is attached to the person together with the HORASMES row; Saldoa is then
                        ' cleared.
                        For Each h In horasextras.ToList
                            personita.HORASEXTRAS.Add(h)
                        Next
                    End If
                    Saldoa = HoraCero
                    personita.HORASMES.Add(paraActualizar)
                End If
            Next
            ' Only slot 0 is filled; the other four slots stay 0.
            Dim resultado(4) As Double
            resultado(0) = Horatrat.Ticks
            ' A single SaveChanges after every person has been processed stores the run's database
            ' changes together, and only when ActualizoMes is set.
            If ActualizoMes Then bd.SaveChanges()
            If IO.File.Exists(FicheroDestino) Then IO.File.Delete(FicheroDestino)
            ' When SoloIncumplimientos is set, the block list is replaced by what Incumplimientos
            ' returns for it before rendering.
            If SoloIncumplimientos Then BloquesPlantilla = Incumplimientos(BloquesPlantilla)
            ' Renders every collected block into FicheroDestino, with pl.FICHEROS.FICHERO as the
            ' first argument to CrearXHTML.
            norbeno.xhtml.CrearXHTML(pl.FICHEROS.FICHERO, FicheroDestino, BloquesPlantilla.ToArray)
            If Not Background Then
                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                End If
            End If
            Return resultado
        Catch ex As Exception
            ' Any failure closes the splash in interactive runs. It is reported through
            ' GeneraRegistroCorreoExcepcion unless it is the empty-selection message, and reaches
            ' the caller as a new Exception that carries only the message text.
            If Not Background Then
                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                End If
            End If
            If Not ex.Message = "Antes debe seleccionar una persona" Then GeneraRegistroCorreoExcepcion(bd, ex, "En GeneraXHTMLPicadasEF")
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
