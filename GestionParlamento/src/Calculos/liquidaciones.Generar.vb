' Builds settlement headers (NOMINATRABAJADORCABECERA marked ESLIQUIDACIONDIPUTADO) for each
' requested person in one payroll. A header holds a stay-and-subsistence line, kilometre and
' motorway-toll lines worked out from session attendance, an accident-insurance payment in kind,
' the lines added by LeeAplicaIncidencia, and rounded totals. GenerarLiquidaciones loads the
' payroll and the lookup lists once, then maps each person's attended days onto a day-indexed
' calendar, counts trips and adds lines. When GuardarEnBD is True it also saves each header,
' reports progress through the BackgroundWorker and, for payrolls flagged GENERANOMINILLA,
' produces a payslip through the SFTP client it opened. Persons who left or renounced the
' allowance get only incidence-based headers.
Imports System.ComponentModel
Imports bdParlamento
Imports bdParlamento.Utilidades
Imports Renci.SshNet
Imports norbeno.Datos
Imports zendaVex

Namespace Calculos
    Partial Public Class liquidaciones

        Implements IVentanaProgreso

        ''' <summary>
        ''' Returns every header it builds, including those built with GuardarEnBD False, which are
        ''' never saved. When GuardarEnBD is True, Worker must not be Nothing because ReportProgress
        ''' is called on it without a check. Cancellation is honoured once per person, and only in
        ''' the main settlement branch.
        ''' </summary>
        Public Shared Function GenerarLiquidaciones(ByVal Worker As BackgroundWorker, idNomina As Integer, Personas As List(Of Integer), bd As BBDD, GuardarEnBD As Boolean) As List(Of NOMINATRABAJADORCABECERA)
            Debug.WriteLine(Now)
            Dim DietasLiquidadasGenerada As New List(Of NOMINATRABAJADORCABECERA)
            Dim sftp As SftpClient = Nothing
            Try
                With bd
                    ' ENUMERACIONES and CONCEPTOSGENERALES are loaded into memory once so the
                    ' per-person lookups below do not query the database again. Each .First on
                    ' them throws if a code or name is missing, and the catch block turns that
                    ' into a failure of the whole run.
                    Dim bdp As parlamentoEntities = NuevaConexion(bd, NivelLogs.NINGUNO, "", "")
                    Dim lstEnumeraciones As List(Of ENUMERACIONES) = (From n In bdp.ENUMERACIONES Select n).ToList
                    Dim lstConceptos As List(Of CONCEPTOSGENERALES) = (From n In bdp.CONCEPTOSGENERALES Select n).ToList
                    ' .First throws when idNomina has no row, so the whole run fails before any
                    ' person is processed.
                    Dim nomina As bdParlamento.NOMINAS = (From n In bdp.NOMINAS Where n.IDNOMINAS = idNomina).First
                    sftp = ConectaServidorSftp(bdp)
                    ' The client is only connected when payslips will really be generated, because
                    ' GeneraNominilla is called only under GuardarEnBD and GENERANOMINILLA. In
                    ' every other case it stays created but unconnected.
                    If GuardarEnBD AndAlso nomina.GENERANOMINILLA Then sftp.Connect() ' only a payslip PDF uploads
                    Dim DiasMesInteger As Integer = 0
                    'Haremos un bucle para los 31 dias del mes y si tiene incidencias
                    Dim Mes(42) As Integer
                    ' Mes and TextoMes are calendar arrays indexed by day offset from the start of
                    ' the week that holds the settlement start. Mes holds 1 for an attended day in
                    ' the period and -1 for an attended day before it. TextoMes collects one
                    ' 6-character session-type token per attendance on that day.
                    Dim TextoMes(42) As String
                    For X As Integer = 0 To 41
                        Mes(X) = 0
                        TextoMes(X) = ""
                    Next
                    Dim TodosHorarios(31) As Integer
                    Dim todosHorariosGenerales(31) As Integer
                    Dim IncidenciasKM As String = ""
                    Dim lDiasMes As Integer = CantidadDomingos(nomina.FECHAINICIO.Value, nomina.FECHAFIN.Value)
                    Dim fechavariable As Date = nomina.FECHAINICIO.Value
                    ' Inclusive day count, so a period from the 1st to the 30th gives 30.
                    Dim DiasNomina As Integer = nomina.FECHAFIN.Value.Subtract(nomina.FECHAINICIO.Value).TotalDays + 1
                    ' Reduces the FFAD day number to a weekday position in 1..7. That position
                    ' decides where the settlement start lands in the Mes array.
                    Dim DiaSemanaComienzoTe As Integer = (FFAD(nomina.FECHAINICIO.Value) - 1) Mod 7 + 1
                    ' When the payroll carries its own settlement dates, they replace the payroll
                    ' dates for the day window and the weekday. Attendance is still read between
                    ' the payroll dates.
                    If Not nomina.FECHAINICIOLIQUIDACIONDIETA Is Nothing Then
                        fechavariable = nomina.FECHAINICIOLIQUIDACIONDIETA.Value
                        DiasNomina = nomina.FECHAFINLIQUIDACIONDIETA.Value.Subtract(nomina.FECHAINICIOLIQUIDACIONDIETA.Value).TotalDays + 1
                        DiaSemanaComienzoTe = (FFAD(nomina.FECHAINICIOLIQUIDACIONDIETA.Value) - 1) Mod 7 + 1
                    End If
                    Dim Diasemanainicio = DiaSemanaComienzoTe
                    If DiaSemanaComienzoTe > 2 Then
                    Else
                        DiaSemanaComienzoTe += 7
                    End If
                    ' UltimoDia is the Mes index of the last settlement day. For example, a start
                    ' position of 3 and 30 days gives indexes 3..32.
                    Dim UltimoDia As Integer = Diasemanainicio + DiasNomina - 1
                    ' fechainicio is moved back to the first day of the settlement start's week,
                    ' so index 1 is that day and fechavariable lands at index Diasemanainicio.
                    Dim fechainicio As Date = FDAF(FFAD(fechavariable) - (Diasemanainicio - 1))
                    Dim fechafin As Date = nomina.FECHAFIN.Value
                    If Not nomina.FECHAFINLIQUIDACIONDIETA Is Nothing Then
                        fechafin = nomina.FECHAFINLIQUIDACIONDIETA.Value
                    End If
                    ' FDIni, FD0 and FD1 are FFAD day numbers, used to turn dates into array
                    ' indexes and back.
                    Dim FDIni As Integer = FFAD(fechavariable)
                    Dim FD0 As Integer = FFAD(fechainicio)
                    Dim FD1 As Integer = FFAD(fechafin)
                    Dim mesLiquidacion As Integer = nomina.FECHAINICIO.Value.Month
                    ' The value CantidadDomingos returns for the payroll dates becomes the
                    ' quantity of the stay-and-subsistence line.
                    Dim domingos As Integer = CantidadDomingos(nomina.FECHAINICIO.Value, nomina.FECHAFIN.Value)
                    Dim d31 As New Date(nomina.AÑO, 12, 31)
                    ' Day count of the payroll year (365 or 366). The annual insurance premium is
                    ' prorated by it.
                    Dim dias = d31.Subtract(New Date(nomina.AÑO, 1, 1)).TotalDays + 1
                    Dim DietasTotales As NOMINATRABAJADORCABECERA = Nothing
                    Dim cantidad As Integer = Personas.Count
                    Dim contador As Integer = 0
                    For Each id_persona As Integer In Personas
                        'comprobar si el trabajador tiene asignado ese mes las dietas.
                        'Si no tiene asignadas las dietas no se le notificará
                        'inicializaremos las variables que absorben las dietas
                        Dim KMS As Integer = 0
                        Dim dKms As Double
                        Dim dKmsPorConcepto As Integer = 0
                        Dim TotalDietas As Integer = 0
                        Dim incidenciasKms As Integer = 0
                        IncidenciasKM = ""
                        ' Both arrays are cleared for each person so that attendance from the
                        ' previous person cannot leak into this one.
                        For X As Integer = 0 To 41
                            Mes(X) = 0
                            TextoMes(X) = ""
                        Next
                        Dim Persona As PERSONAS = (From x In bdp.PERSONAS Where x.IDPERSONA = id_persona).First
                        'las dietas no compensan??????
                        Dim sincompensar As Boolean = False
                        ' Or and OrElse share precedence and run left to right, so in effect any
                        ' value in FECHABAJADIETAS, or RENUNCIADIETA, sends the person to the
                        ' incidence-only branch.
                        If Persona.FECHABAJADIETAS < nomina.FECHAINICIOLIQUIDACIONDIETA OrElse Persona.FECHABAJADIETAS IsNot Nothing Or Persona.RENUNCIADIETA Then
                            sincompensar = True
                        End If

                        If sincompensar = False Then
                            ' Any settlement headers already stored for this person and payroll
                            ' are removed first, so re-running the process replaces them instead
                            ' of adding duplicates. The removals reach the database only through a
                            ' later SaveChanges.
                            Dim DietasAnteriores As List(Of NOMINATRABAJADORCABECERA) = (From na In bdp.NOMINATRABAJADORCABECERA Where na.IDPERSONA = Persona.IDPERSONA And na.IDNOMINA = nomina.IDNOMINAS And na.ESLIQUIDACIONDIPUTADO = True).ToList
                            If DietasAnteriores.Count > 0 Then
                                For Each dieta As NOMINATRABAJADORCABECERA In DietasAnteriores
                                    Nominas.EliminaNominaTrabajador(bdp, dieta)
                                Next
                            End If
                            DietasTotales = New NOMINATRABAJADORCABECERA
                            ' The header joins the context at once, so it is tracked even when
                            ' GuardarEnBD is False, although it is then never saved.
                            bdp.NOMINATRABAJADORCABECERA.AddObject(DietasTotales)
                            DietasTotales.IDNOMINA = nomina.IDNOMINAS
                            DietasTotales.ESLIQUIDACIONDIPUTADO = True
                            Dim soloJP As Boolean = False
                            Dim uniotype As Integer = (From n In lstEnumeraciones Where n.CODIGO = "TIPSES.JP").First.IDENUMERACION
                            ' soloJP is True only when the person's single session type is
                            ' TIPSES.JP and the person is not a member of the bureau. Such persons
                            ' get no toll line.
                            soloJP = (From n In Persona.TIPOSSESIONES Where n.IDTIPOSESION = uniotype).Count = 1 And Persona.TIPOSSESIONES.Count = 1 And Persona.PERTENECEAMESA = False

                            ' The exception message is the marker the catch block uses to tell a
                            ' cancellation from a real error.
                            If Not (Worker Is Nothing) Then
                                If Worker.CancellationPending = True Then
                                    Throw New Exception("PROCESO_CANCELADO")
                                End If
                            End If
                            contador += 1
                            Dim pp As New TareaProgreso With {
                                    .id = contador,
                                    .Progreso = 0,
                                    .Tipo = TiposTareaProgresoEnum.Proceso,
                                    .Descripcion = "Generando Liquidación  " & nomina.DESCRIPCION & " de " & Persona.APELLIDOSNOMBRE & "ESTANCIA Y MANUTENCION ",
                                    .FechaInicio = Now
                                    }
                            ' The percentage is a Double converted to Integer. With 3 persons, the
                            ' second gives 2*100/3 = 66.67, reported as 67.
                            If GuardarEnBD Then Worker.ReportProgress(contador * 100 / cantidad, pp)
                            ' Attendance is taken between the payroll dates, not the settlement
                            ' dates, so sessions before a later settlement start still come in and
                            ' get marked -1 below.
                            Dim asistencias = (From x In Persona.ASISTENCIASSESIONES Where IsNothing(x.IDASISTENCIASSESION) = False And x.SESIONES.FECHAHORAINICIO >= nomina.FECHAINICIO And x.SESIONES.FECHAHORAINICIO <= nomina.FECHAFIN).OrderBy(Function(x) x.SESIONES.FECHAHORAINICIO).ToList
                            'recorremos los días del mes
                            Dim i As Integer
                            For Each ASISTENCIA As ASISTENCIASSESIONES In asistencias
                                ' Offset from the week-start day number, plus one. If FD0 is N, a
                                ' session on day N+4 goes to index 5. Sessions outside 0..41 are
                                ' dropped.
                                i = FFAD(ASISTENCIA.SESIONES.FECHAHORAINICIO.Value) - FD0 + 1
                                If i < 0 OrElse i > 41 Then Continue For


                                'si es positivo lo reducimos en un día por el dia 0
                                Mes(i) = 1

                                ' A session before the settlement start is marked -1. The day loop
                                ' then sees it only as the previous day of the first settlement
                                ' day.
                                If ASISTENCIA.SESIONES.FECHAHORAINICIO < fechavariable Then
                                    'reducimos en un dia estamos en el dia anterior
                                    Mes(i) = -1
                                End If
                                ' Padding to 12 keeps Substring(7, 5) in range for short codes.
                                ' For example, "TIPSES.JP" becomes "TIPSES.JP   " and yields "JP
                                ' ", so each token appended below is exactly 6 characters such as
                                ' "|JP   ".
                                Dim tipo As String = (From n In lstEnumeraciones Where n.IDENUMERACION = ASISTENCIA.IDTIPOSESION).First.CODIGO.PadRight(12, " ").Substring(7, 5)
                                TextoMes(i) &= "|" & tipo
                            Next
                            Dim domingo As Integer = 1
                            Dim Positivo As Integer
                            Dim Negativo As Integer
                            Do While domingo <= 6
                                Positivo = 0
                                Negativo = 0
                                For X As Integer = 1 To 7
                                    Positivo += If(Mes(X + 7 * (domingo - 1)) > 0, 1, 0)
                                    Negativo += If(Mes(X + 7 * (domingo - 1)) < 0, 1, 0)
                                Next
                                domingo += 1
                            Loop
                            'Seleccionamos la dieta en cuestión y para estanacia y manutencion añadimos la linea
                            Dim dc As CONCEPTOSGENERALES = (From x In lstConceptos Where x.NOMBRE = "ESTANCIA Y MANUTENCION").First

                            ' The rate band comes from the person's distance: up to 100, above 100
                            ' to 200, above 200 to 300, and above 300. A Nothing distance matches
                            ' no band.
                            If Persona.KILOMETROS <= 100 Then
                                dKms = (From x In lstEnumeraciones Where x.CODIGO = "DIETAS.KMS1").First.VALORNUMERICO1
                            End If
                            If Persona.KILOMETROS > 100 And Persona.KILOMETROS <= 200 Then
                                dKms = (From x In lstEnumeraciones Where x.CODIGO = "DIETAS.KMS2").First.VALORNUMERICO1
                            End If

                            If Persona.KILOMETROS > 200 And Persona.KILOMETROS <= 300 Then
                                dKms = (From x In lstEnumeraciones Where x.CODIGO = "DIETAS.KMS3").First.VALORNUMERICO1
                            End If

                            If Persona.KILOMETROS > 300 Then
                                dKms = (From x In lstEnumeraciones Where x.CODIGO = "DIETAS.KMS4").First.VALORNUMERICO1
                            End If

                            ' A positive per-person amount overrides the band rate.
                            If Persona.ESTANCIAYMANUTENCION > 0 Then
                                dKms = Persona.ESTANCIAYMANUTENCION
                            End If


                            Dim APP As String = dc.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & dc.APLICACIONPRESUPUESTARIAALTOSCARGOS
                            ' When the first budget part is empty the joined text starts with ".",
                            ' which is dropped. The joined text always holds at least the dot, so
                            ' Substring(0, 1) has a character to read.
                            If APP.Trim.Substring(0, 1) = "." Then APP = APP.Trim.Substring(1)

                            Dim DietasEstancia As NOMINATRABAJADORLINEA = New NOMINATRABAJADORLINEA
                            ' Quantity is domingos and amount is rate times quantity. For example,
                            ' 4 at 50 gives a line of 200, described as "(4x50)".
                            DietasEstancia = AñadeLineaNominaTrabajadorNew(DietasTotales, Persona, dc.DESCRIPCION & " (" & domingos.ToString & "x" & dKms.ToString & ")", APP, domingos, dKms * domingos, dc.RETRIBUCIONES, False, False, 0, 0, 0, dc, dc.ORDEN.Value, True, 0, 1, 1, False, False)
                            KMS = 0

                            incidenciasKms = 0


                            dKmsPorConcepto = 0

                            TotalDietas = 0
                            Dim retraso = 0
                            IncidenciasKM = ""
                            If Mes(Diasemanainicio - 1) = 0 Then
                                retraso = 1
                            End If
                            If Diasemanainicio > 1 Then
                                If Mes(Diasemanainicio - 2) = 0 Then
                                    retraso = 2
                                End If
                            End If
                            Dim PeajeOtren As String = ""
                            ' Walks only the settlement days. Index Diasemanainicio is the first
                            ' settlement day, and dia below is its 1-based day number within the
                            ' period.
                            For da = Diasemanainicio To UltimoDia
                                dKmsPorConcepto += Mes(da)
                                ' Persons with a TIPSES.CA session type never accumulate trips, so
                                ' they get no kilometre or toll lines.
                                If Not Persona.TIPOSSESIONES.Any(Function(x) x.ENUMERACIONES.CODIGO = "TIPSES.CA") Then
                                    If Persona.KILOMETROS <= 300 Then
                                        Dim iguales As Integer = 0
                                        ' For distances up to 300, a trip counts when an attended
                                        ' day shares no session-type token with the previous day.
                                        ' The loop steps through the 6-character tokens of the
                                        ' longer text and searches for each one in the other.
                                        If Len(Trim(TextoMes(da))) >= Len(PeajeOtren) Then

                                            If PeajeOtren IsNot Nothing Then

                                                For bucParJP As Integer = 1 To Len(TextoMes(da)) Step 6

                                                    If PeajeOtren.IndexOf(TextoMes(da).Substring((bucParJP - 1), 6)) > -1 Then
                                                        'Comparar si lo que hay en peajeOtren esta en peajes
                                                        'si esta bien sino cogemos el siguiente valor.
                                                        iguales = 1
                                                        ' Setting the loop variable to the text length ends
                                                        ' the For after this pass, because the Step 6
                                                        ' increment then passes the limit.
                                                        bucParJP = Len(TextoMes(da))
                                                    End If

                                                Next
                                            End If
                                        Else

                                            If TextoMes(da) IsNot Nothing Then
                                                For bucParJP As Integer = 1 To Len(PeajeOtren) Step 6

                                                    If TextoMes(da).IndexOf(PeajeOtren.Substring((bucParJP - 1), 6)) > -1 Then
                                                        'Comparar si lo que hay en peajeOtren esta en peajes
                                                        'si esta bien sino cogemos el siguiente valor.
                                                        iguales = 1
                                                        bucParJP = Len(PeajeOtren)
                                                    End If

                                                Next
                                            End If
                                        End If

                                        ' Mes values in this loop are 0 or 1, and Not 1 is -2, so
                                        ' the bitwise And is nonzero only for an attended day with
                                        ' no shared token. Each such day adds 2, one outbound leg
                                        ' and one return leg.
                                        If Mes(da) And (Not iguales) Then
                                            incidenciasKms += 2
                                        End If
                                        ' The previous-day text is replaced every day, including
                                        ' empty days. So attended tokens "|JP   ", "|JP   ",
                                        ' nothing, "|JP   " over four days give 2 + 0 + 0 + 2 = 4.
                                        PeajeOtren = TextoMes(da)
                                    Else
                                        ' Above 300, only the first attended day of each
                                        ' consecutive run adds 2. A previous day marked -1 also
                                        ' counts as attended, because Not -1 is 0.
                                        If Mes(da) And Not Mes(da - 1) Then incidenciasKms += 2
                                    End If
                                End If
                                If Mes(da) = 0 Then
                                    retraso += 1
                                Else
                                    retraso = 0
                                End If
                                Dim dia As Integer = da - Diasemanainicio + 1
                                IncidenciasKM += dia.ToString.PadLeft(3, " ")
                                ' Each attended day adds its "dd/MM" date, padded to 8 characters,
                                ' to SESIONES once. FDIni + dia - 1 turns the period day number
                                ' back into the real date.
                                If Mes(da) > 0 Then
                                    Dim tt = FDAF(FDIni + dia - 1)
                                    Dim ts As String = tt.Day.ToString.PadLeft(2, "0") & "/" & tt.Month.ToString.PadLeft(2, "0")
                                    ts = ts.PadLeft(8, " ")
                                    If DietasTotales.SESIONES Is Nothing Then
                                        DietasTotales.SESIONES = ts
                                    Else
                                        If Not DietasTotales.SESIONES.Contains(ts) Then DietasTotales.SESIONES &= ts
                                    End If
                                End If
                            Next
                            ' The Integer is used as a Boolean, so any counted trip enables the
                            ' travel lines.
                            If incidenciasKms Then
                                If Persona.RENUNCIAKMS = False Then
                                    'Añade la dieta de kms
                                    Dim dc2 As CONCEPTOSGENERALES = (From x In lstConceptos Where x.NOMBRE = "KILOMETROS").First
                                    ' Kilometre pay always uses the first band rate, whatever band
                                    ' the person's distance falls in.
                                    dKms = (From x In lstEnumeraciones Where x.CODIGO = "DIETAS.KMS1").First.VALORNUMERICO1
                                    Dim APP2 As String = dc2.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & dc2.APLICACIONPRESUPUESTARIAALTOSCARGOS
                                    If APP2.Trim.Substring(0, 1) = "." Then APP2 = APP2.Trim.Substring(1)
                                    'El importe que dije erroneamente de los kms
                                    If Persona.KILOMETROS Is Nothing Then Persona.KILOMETROS = 0
                                    ' The zero assigned to a Nothing KILOMETROS is set on the
                                    ' tracked Persona entity, so the next SaveChanges stores it.
                                    ' Periodo takes the first ten characters of each date's text,
                                    ' so its content depends on the culture's date format.
                                    Dim Periodo As String = " Periodo: del " & nomina.FECHAINICIO.ToString.Substring(0, 10) & " al " & nomina.FECHAFIN.ToString.Substring(0, 10)
                                    If nomina.FECHAINICIOLIQUIDACIONDIETA IsNot Nothing Then
                                        Periodo = " Periodo: del " & nomina.FECHAINICIOLIQUIDACIONDIETA.ToString.Substring(0, 10) & " al " & nomina.FECHAFINLIQUIDACIONDIETA.ToString.Substring(0, 10)
                                    End If
                                    If Persona.KILOMETROS Then
                                        ' Quantity is trips times distance. For example, 4 trips
                                        ' at 50 km give 200 km, paid at 200 times the first band
                                        ' rate.
                                        DietasEstancia = AñadeLineaNominaTrabajadorNew(DietasTotales, Persona, dc2.DESCRIPCION & " (" & CStr(incidenciasKms * CDbl(Persona.KILOMETROS.ToString)) & "x" & dKms.ToString & ")" & Periodo, APP2, (incidenciasKms * Persona.KILOMETROS), dKms * incidenciasKms * Persona.KILOMETROS, dc2.RETRIBUCIONES, False, False, 0, 0, 0, dc2, dc2.ORDEN.Value, True, 0, 1, 1, False, False)
                                    End If

                                    ' The toll is charged once per trip leg: 4 legs at a toll of 3
                                    ' give 12.
                                    If Not soloJP And Persona.PEAJESAUTOPISTA Then
                                        dc2 = (From x In lstConceptos Where x.NOMBRE = "PEAJE AUTOPISTA").First
                                        dKms = Persona.PEAJESAUTOPISTA
                                        APP2 = dc2.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & dc2.APLICACIONPRESUPUESTARIAALTOSCARGOS
                                        If APP2.Trim.Substring(0, 1) = "." Then APP2 = APP2.Trim.Substring(1)
                                        DietasEstancia = AñadeLineaNominaTrabajadorNew(DietasTotales, Persona, dc2.DESCRIPCION & " (" & incidenciasKms.ToString & "x" & dKms.ToString & ")", APP2, incidenciasKms, dKms * incidenciasKms, dc2.RETRIBUCIONES, False, False, 0, 0, 0, dc2, dc2.ORDEN.Value, True, 0, 1, 1, False, False)
                                    End If
                                End If
                            End If

                            ' The number of legs counted above is stored on the header.
                            DietasTotales.NUMERODEDESPLAZAMIENTOS = incidenciasKms
                            ' AgrupaNominaTrabajadorLinea runs here on the travel lines and again
                            ' after the incidence lines are added.
                            AgrupaNominaTrabajadorLinea(DietasTotales, Persona, lstConceptos, bdp)

                            DiasMesInteger = nomina.FECHAFIN.Value.Subtract(nomina.FECHAINICIO.Value).TotalDays + 1
                            ' The annual premium is prorated by payroll days and rounded half away
                            ' from zero. For example, 730 a year over 30 days of a 365-day year
                            ' gives 60.00.
                            Dim importeSeguro As Double = Math.Round(CDbl(Persona.SEGUROACCIDENTE) / dias * DiasMesInteger, 2, MidpointRounding.AwayFromZero)

                            Dim IDConceptoSeguro As Integer = (From n In lstConceptos Where n.NOMBRE = "PAGO ESPECIE SEGURO").First.IDCONCEPTOSGENERALES
                            ' The amount of the first TI.SEG.ACC incidence, if there is one,
                            ' replaces the prorated premium.
                            Dim conInc = Persona.INCIDENCIAS.Where(Function(x) x.TIPOSINCIDENCIA IsNot Nothing AndAlso x.TIPOSINCIDENCIA.CODIGO = "TI.SEG.ACC").Count

                            If conInc > 0 Then
                                Dim incid As INCIDENCIAS = Persona.INCIDENCIAS.Where(Function(x) x.TIPOSINCIDENCIA IsNot Nothing AndAlso x.TIPOSINCIDENCIA.CODIGO = "TI.SEG.ACC").First
                                importeSeguro = incid.IMPORTE
                            End If

                            ' The insurance payment in kind is added only for persons with a
                            ' FECHABAJA before the payroll end and a positive amount.
                            If Not Persona.FECHABAJA Is Nothing AndAlso Persona.FECHABAJA < nomina.FECHAFIN AndAlso importeSeguro > 0 Then
                                AñadeNominaTrabajadorPagoEspecie(DietasTotales, Persona, "SEGURO ACCIDENTE", importeSeguro, True)
                            End If
                            ' Incidences are applied in two passes, "R" and then "D".
                            LeeAplicaIncidencia(lstConceptos, DietasTotales, Persona, nomina, "", "R", lstEnumeraciones)
                            LeeAplicaIncidencia(lstConceptos, DietasTotales, Persona, nomina, "", "D", lstEnumeraciones)
                            AgrupaNominaTrabajadorLinea(DietasTotales, Persona, lstConceptos, bdp)
                            ' Settlement headers carry no Social Security bases or sick-leave
                            ' days, so every such field is set to zero explicitly.
                            DietasTotales.BASESEGURIDADSOCIAL100X100 = 0
                            DietasTotales.DIASENFERMOS = 0
                            DietasTotales.DIASMATERNIDAD = 0
                            DietasTotales.DIASFALTA = 0
                            DietasTotales.DIASBASEPAGODIRECTO = 0
                            DietasTotales.DIASENFERMEDADAL60 = 0
                            DietasTotales.BASEENFERMEDADAL60 = 0
                            DietasTotales.DIASENFERMEDADAL75 = 0
                            DietasTotales.BASEENFERMEDADAL75 = 0
                            DietasTotales.DIASACCIDENTES = 0
                            DietasTotales.BASEACCIDENTES = 0
                            DietasTotales.TOTALEPIGRAFE126 = 0
                            DietasTotales.TOTALMATERNIDADPATERNIDAD = 0
                            DietasTotales.TOTALPERMISOSINRETRIBUIR = 0
                            DietasTotales.BASEPAGODIRECTO = 0
                            DietasTotales.TOTALSEGURIDADSOCIAL = 0
                            DietasTotales.BASECCACTI = 0
                            DietasTotales.BASEDYFPACTI = 0
                            DietasTotales.BASECCENF = 0
                            DietasTotales.BASEDYFPENF = 0
                            DietasTotales.BASEMATE = 0
                            DietasTotales.BASEDPNR = 0
                            DietasTotales.IMPORTEPDENF = 0
                            DietasTotales.IMPORTEPDACC = 0
                            Dim tipo0 As Double = 0

                            DietasTotales.TOTALSEGURIDADSOCIALCONCEPTO = 0
                            ' Gross total is the sum of the line retributions, rounded to 2
                            ' decimals half away from zero.
                            DietasTotales.TOTALDEVENGADO = Math.Round(DietasTotales.NOMINATRABAJADORLINEA.Sum(Function(x) x.TOTALRETRIBUCIONES), 2, MidpointRounding.AwayFromZero)
                            ' A line counts toward TOTALHABERES when its retribution, converted by
                            ' Convert.ToInt64 with banker's rounding (0.4 becomes 0), is nonzero
                            ' and its concept has COTIZAIRPF set. The result is the sum of those
                            ' lines.
                            DietasTotales.TOTALHABERES = Math.Round(DietasTotales.NOMINATRABAJADORLINEA.Where(Function(x) Convert.ToInt64(x.TOTALRETRIBUCIONES) And x.CONCEPTOSGENERALES.COTIZAIRPF).Sum(Function(x) x.TOTALRETRIBUCIONES), 2, MidpointRounding.AwayFromZero)
                            DietasTotales.FECHA = Now
                            DietasTotales.IDNOMINA = nomina.IDNOMINAS
                            DietasTotales.IDPERSONA = Persona.IDPERSONA
                            DietasTotales.IDTIPOPERSONA = Persona.IDTIPO.Value
                            ' The group is always the enumeration described as "A1", whatever the
                            ' person's own group.
                            DietasTotales.IDGRUPOFUNCIONARIO = (From n In lstEnumeraciones Where n.DESCRIPCION = "A1").First.IDENUMERACION
                            DietasTotales.NIVEL = CInt(Persona.NIVEL)
                            DietasTotales.PLURIEMPLEO = Persona.PLURIEMPLEO
                            DietasTotales.IDSINDICATO1 = Persona.IDSINDICATO1
                            DietasTotales.IDSINDICATO2 = Persona.IDSINDICATO2
                            DietasTotales.IDMUTUA = Persona.IDMUTUA
                            DietasTotales.NUMEROPLURIEMPLEO = Persona.NUMEROPLURIEMPLEO
                            DietasTotales.MESNOMINA = nomina.MES
                            DietasTotales.AÑONOMINA = nomina.AÑO
                            DietasTotales.TOTALHABERES = Math.Round(DietasTotales.NOMINATRABAJADORLINEA.Where(Function(x) Convert.ToInt64(x.TOTALRETRIBUCIONES) And x.CONCEPTOSGENERALES.COTIZAIRPF).Sum(Function(x) x.TOTALRETRIBUCIONES), 2, MidpointRounding.AwayFromZero)
                            DietasTotales.TOTALDEDUCCIONES = Math.Round(CDec(DietasTotales.NOMINATRABAJADORLINEA.Sum(Function(x) x.TOTALDEDUCCIONES)), 2, MidpointRounding.AwayFromZero)
                            ' Net pay is gross minus deductions, each already rounded.
                            DietasTotales.TOTALLIQUIDO = DietasTotales.TOTALDEVENGADO - DietasTotales.TOTALDEDUCCIONES
                            ' The header goes into the result even when nothing is saved, so
                            ' callers can preview a settlement without touching the database.
                            DietasLiquidadasGenerada.Add(DietasTotales)
                            If GuardarEnBD Then    ' Guardamos sólo si marca la casilla y no es un proceso de recrear
                                bdp.SaveChanges()
                                ' Payslips are skipped for payrolls whose description contains
                                ' "COMPLEMENTARIA". The period is passed as year times 100 plus
                                ' month, so month 7 gives a six-digit value ending in 07. The
                                ' second SaveChanges stores whatever GeneraNominilla changed.
                                If nomina.GENERANOMINILLA And GuardarEnBD And (Not nomina.DESCRIPCION.Contains("COMPLEMENTARIA")) Then
                                    'aquí tiene que generarse la nominilla
                                    ' Generas la nomininilla
                                    Informes.GeneraNominilla(DietasTotales, Persona, bdp, nomina.DESCRIPCION, nomina.AÑO * 100 + nomina.MES, "Liquidacion", sftp, False)
                                    bdp.SaveChanges()
                                End If
                            End If
                            Dim p As New TareaProgreso With {
                                     .id = contador,
                                     .Tipo = TiposTareaProgresoEnum.Proceso,
                                     .Descripcion = "Generando Nómina " & nomina.DESCRIPCION & " de " & Persona.APELLIDOSNOMBRE,
                                     .Progreso = 100,
                                     .FechaInicio = Now
                                    }
                            ' The second report marks this person's task, keyed by contador, as
                            ' complete at 100.
                            If GuardarEnBD Then Worker.ReportProgress(contador * 100 / cantidad, p)
                        Else
                            'Si no está liquidación pasa lo siguiente ya que la estancia y manutención 
                            Dim DietasMensuales = (From na In bdp.NOMINATRABAJADORCABECERA Where na.IDPERSONA = Persona.IDPERSONA And na.IDNOMINA = nomina.IDNOMINAS And na.ESLIQUIDACIONDIPUTADO = True).ToList
                            If DietasMensuales.Count > 0 Then
                                For Each dieta As NOMINATRABAJADORCABECERA In DietasMensuales
                                    Nominas.EliminaNominaTrabajador(bdp, dieta)
                                Next
                            End If
                            ' A header is built only when this person has incidences recorded for
                            ' this payroll.
                            Dim inci As Integer = (From x In bdp.INCIDENCIAS Where (x.IDNOMINA = nomina.IDNOMINAS And x.IDPERSONA = Persona.IDPERSONA)).Count

                            If inci > 0 Then
                                'Aplicamos las incidencias y añadimos los importes
                                DietasTotales = New NOMINATRABAJADORCABECERA
                                ' Unlike the main branch, this header is added to the context only
                                ' when it is to be saved.
                                DietasTotales.IDNOMINA = nomina.IDNOMINAS
                                LeeAplicaIncidencia(lstConceptos, DietasTotales, Persona, nomina, "", "R", lstEnumeraciones)
                                LeeAplicaIncidencia(lstConceptos, DietasTotales, Persona, nomina, "", "D", lstEnumeraciones)

                                ' COmienza generación nómina del mes

                                DietasTotales.BASESEGURIDADSOCIAL100X100 = 0
                                DietasTotales.DIASENFERMOS = 0
                                DietasTotales.DIASMATERNIDAD = 0
                                DietasTotales.DIASFALTA = 0
                                DietasTotales.DIASBASEPAGODIRECTO = 0
                                DietasTotales.DIASENFERMEDADAL60 = 0
                                DietasTotales.BASEENFERMEDADAL60 = 0
                                DietasTotales.DIASENFERMEDADAL75 = 0
                                DietasTotales.BASEENFERMEDADAL75 = 0
                                DietasTotales.DIASACCIDENTES = 0
                                DietasTotales.BASEACCIDENTES = 0
                                DietasTotales.TOTALEPIGRAFE126 = 0
                                DietasTotales.TOTALMATERNIDADPATERNIDAD = 0
                                DietasTotales.TOTALPERMISOSINRETRIBUIR = 0
                                DietasTotales.BASEPAGODIRECTO = 0
                                DietasTotales.TOTALSEGURIDADSOCIAL = 0
                                DietasTotales.BASECCACTI = 0
                                DietasTotales.BASEDYFPACTI = 0
                                DietasTotales.BASECCENF = 0
                                DietasTotales.BASEDYFPENF = 0
                                DietasTotales.BASEMATE = 0
                                DietasTotales.BASEDPNR = 0
                                DietasTotales.IMPORTEPDENF = 0
                                DietasTotales.IMPORTEPDACC = 0
                                DietasTotales.TOTALSEGURIDADSOCIALCONCEPTO = 0
                                ' The totals use the same rounding rules as the main branch.
                                DietasTotales.TOTALDEVENGADO = Math.Round(DietasTotales.NOMINATRABAJADORLINEA.Sum(Function(x) x.TOTALRETRIBUCIONES), 2, MidpointRounding.AwayFromZero)
                                DietasTotales.FECHA = Now
                                DietasTotales.IDNOMINA = nomina.IDNOMINAS
                                DietasTotales.IDPERSONA = Persona.IDPERSONA
                                DietasTotales.IDTIPOPERSONA = Persona.IDTIPO.Value
                                DietasTotales.IDGRUPOFUNCIONARIO = (From n In lstEnumeraciones Where n.DESCRIPCION = "A1").First.IDENUMERACION
                                DietasTotales.NIVEL = CInt(Persona.NIVEL)
                                DietasTotales.PLURIEMPLEO = Persona.PLURIEMPLEO
                                DietasTotales.IDSINDICATO1 = Persona.IDSINDICATO1
                                DietasTotales.IDSINDICATO2 = Persona.IDSINDICATO2
                                DietasTotales.IDMUTUA = Persona.IDMUTUA
                                DietasTotales.NUMEROPLURIEMPLEO = Persona.NUMEROPLURIEMPLEO
                                DietasTotales.MESNOMINA = nomina.MES
                                DietasTotales.AÑONOMINA = nomina.AÑO

                                DietasTotales.TOTALHABERES = Math.Round(DietasTotales.NOMINATRABAJADORLINEA.Where(Function(x) Convert.ToInt64(x.TOTALRETRIBUCIONES) And x.CONCEPTOSGENERALES.COTIZAIRPF).Sum(Function(x) x.TOTALRETRIBUCIONES), 2, MidpointRounding.AwayFromZero)
                                DietasTotales.TOTALDEDUCCIONES = Math.Round(CDec(DietasTotales.NOMINATRABAJADORLINEA.Sum(Function(x) x.TOTALDEDUCCIONES)), 2, MidpointRounding.AwayFromZero)
                                DietasTotales.TOTALLIQUIDO = DietasTotales.TOTALDEVENGADO - DietasTotales.TOTALDEDUCCIONES
                                DietasTotales.ESLIQUIDACIONDIPUTADO = True
                                ' It goes into the result whether or not it is saved.
                                DietasLiquidadasGenerada.Add(DietasTotales)
                                If GuardarEnBD Then    ' Guardamos sólo si marca la casilla y no es un proceso de recrear
                                    bdp.NOMINATRABAJADORCABECERA.AddObject(DietasTotales)
                                    bdp.SaveChanges()
                                    ' No "COMPLEMENTARIA" check is made in this branch.
                                    If nomina.GENERANOMINILLA And GuardarEnBD Then
                                        'aquí tiene que generarse la nominilla
                                        ' Generas la nomininilla
                                        Informes.GeneraNominilla(DietasTotales, Persona, bdp, nomina.DESCRIPCION, nomina.AÑO * 100 + nomina.MES, "Liquidacion", sftp, False)
                                        bdp.SaveChanges()
                                    End If
                                End If
                                Dim pp As New TareaProgreso
                                pp.id = contador
                                pp.Tipo = TiposTareaProgresoEnum.Proceso
                                pp.Descripcion = "Generando Nómina " & nomina.DESCRIPCION & " de " & Persona.NOMBRE & " " & Persona.APELLIDOS
                                pp.Progreso = 100
                                pp.FechaInicio = Now
                                ' contador is not incremented in this branch, so the percentage
                                ' repeats the last value reported.
                                If GuardarEnBD Then Worker.ReportProgress(contador * 100 / cantidad, pp)
                            ElseIf GuardarEnBD Then
                                bdp.SaveChanges()
                            End If
                        End If
                    Next
                    ' Disconnect is called here on both the connected and the unconnected client.
                    sftp.Disconnect()
                    Return DietasLiquidadasGenerada
                End With
            Catch ex As Exception
                ' A cancellation is not reported as an error, but it is still rethrown below.
                If ex.Message <> "PROCESO_CANCELADO" Then
                    If GuardarEnBD Then
                        Dim p As New TareaProgreso
                        p.Tipo = TiposTareaProgresoEnum.ErrorProceso
                        p.Descripcion = ex.Message & "  " & ex.StackTrace
                        Worker.ReportProgress(0, p)
                    End If
                End If
                ' The rethrown exception's message starts with the original message, so a caller
                ' can still find "PROCESO_CANCELADO" at its start.
                Throw New Exception(ex.Message & "  " & ex.StackTrace, ex)
            Finally
                ' Runs on success, error and cancellation alike, so the SFTP client is always
                ' disposed.
                If sftp IsNot Nothing Then sftp.Dispose()
                Debug.WriteLine(DietasLiquidadasGenerada.Count)
            End Try
        End Function

    End Class
End Namespace
