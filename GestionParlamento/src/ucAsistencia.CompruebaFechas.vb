' Validates the attendance entry currently bound to the control before it is stored, and returns a
' message describing why it should not be accepted. The single function here reads the entry from
' apCL's DataContext and looks up the person and incidence type through the bd context. It walks
' every day in the requested range to find duplicates, holidays and worked hours. It then applies
' whichever limit rule matches the incidence: a day count, a compensable-hours quota or a recovery
' allowance. Each rule can overwrite the message, so only the last triggered rule's text survives.
Imports System.Drawing.Printing
Imports System.Data
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraPrinting
Imports DevExpress.DataAccess.Sql
Imports DevExpress.Utils.OAuth
Imports DevExpress.Mvvm.Native
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraExport.Xls
Imports System.Windows.Markup
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraReports.Expressions
Imports DevExpress.XtraSpreadsheet.Model.NumberFormatting
Imports DevExpress.Utils
Imports Microsoft.VisualBasic.Logging
Imports DevExpress.Data.Mask
Imports System.Data.Entity.Validation
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.Pdf.Native.BouncyCastle
Imports DevExpress.Utils.Drawing
Imports ListadosParlamento
Imports System.Reflection.Emit
Imports bdParlamento


Partial Public Class ucAsistencia : Inherits System.Windows.Controls.UserControl : Implements zendaVex.IApCabLin


#Region "funciones"

    ''' <summary>
    ''' Returns an empty string when no rule fires, otherwise the text of the last rule that did;
    ''' exceptions from lookups surface as a plain Exception. FechaInicio and FechaFin are compared
    ''' by date only, so time parts are ignored.
    ''' </summary>
    Private Function CompruebaAsistenciaEntreFechas(ByVal Genera As Boolean, ByVal FechaInicio As Date, ByVal FechaFin As Date) As String
        Dim itdWorker As ASISTENCIAS
        Dim itePersona As PERSONAS
        Dim itx As Integer
        Dim ContieneAsistencia As Boolean = False
        Dim ts As TimeSpan
        Dim DiasFiesta As Integer = 0
        Dim IncidenciaDIA As INCIDENCIASCONTROLHORARIO
        Dim RetornaMensaje As String = ""

        Try
            ' The entry being created or edited; its IDASISTENCIA is excluded from every count
            ' below so an edit is not counted against itself.
            itdWorker = Me.apCL.DataContext
            ' First throws if the person or incidence row is missing, which ends up in the Catch
            ' block.
            itePersona = (From x In bd.PERSONAS Where x.IDPERSONA = itdWorker.IDPERSONA).First
            ' The loop below is inclusive of both ends: from the 3rd to the 5th this gives 2, and
            ' itx runs 0, 1 and 2, covering three days.
            Dim DiasEntreFechas As Integer = (FechaFin.Date - FechaInicio.Date).Days
            IncidenciaDIA = (From x In bd.INCIDENCIASCONTROLHORARIO Where x.IDINCIDENCIA = itdWorker.IDINCIDENCIACONTROLHORARIO).First

            itx = 0
            While itx <= DiasEntreFechas
                Dim fecha As Date = FechaInicio.AddDays(itx)
                ' Looks for another entry of the same person and incidence on this exact date; the
                ' result only matters when IDASISTENCIA is 0.
                Dim existeAsistencia As Boolean = bd.ASISTENCIAS.Any(Function(x) x.IDASISTENCIA <> itdWorker.IDASISTENCIA And x.IDPERSONA = itdWorker.IDPERSONA And x.IDINCIDENCIACONTROLHORARIO = itdWorker.IDINCIDENCIACONTROLHORARIO And x.FECHAOCURRENCIA = fecha)
                If existeAsistencia And itdWorker.IDASISTENCIA = 0 Then
                    'Aqui tenemos una asistencia vigente para la fecha existente
                    ContieneAsistencia = True
                    If RetornaMensaje.Trim = "" Then
                        ' The first duplicate starts the message and later ones are appended as ",
                        ' dd/MM/yyyy", so a range with clashes on the 3rd and 4th lists both
                        ' dates.
                        RetornaMensaje = "Existen asistencias en los siguientes dias: " & fecha.Date.Day.ToString.PadLeft(2, "0") & "/" & fecha.Date.Month.ToString.PadLeft(2, "0") & "/" & fecha.Date.Year.ToString
                    Else
                        RetornaMensaje = RetornaMensaje & ", " & fecha.Date.Day.ToString.PadLeft(2, "0") & "/" & fecha.Date.Month.ToString.PadLeft(2, "0") & "/" & fecha.Date.Year.ToString
                    End If
                End If
                ' A day is skipped as non-working if it appears in FIESTAS or falls on Saturday or
                ' Sunday.
                Dim esFiesta As Boolean = bd.FIESTAS.Any(Function(x) x.FECHA = fecha) Or fecha.DayOfWeek = DayOfWeek.Sunday Or fecha.DayOfWeek = DayOfWeek.Saturday

                If Not esFiesta Then
                    ' Despite its name, DiasFiesta counts the working days in the range, and that
                    ' count is what the limit checks below add to the existing usage.
                    DiasFiesta += 1
                    ' A missing afternoon value is set to zero on the bound entry itself, so the
                    ' sum on the next line never meets Nothing.
                    If itdWorker.HORASTRABAJADASTARDE Is Nothing Then itdWorker.HORASTRABAJADASTARDE = TimeSpan.Zero
                    ' ts gathers morning plus afternoon hours once per working day; a three-day
                    ' range with 7h and 0h adds 21h, used later by the hours quota.
                    ts = ts + itdWorker.HORASTRABAJADASMAÑANA + itdWorker.HORASTRABAJADASTARDE
                Else
                    ' Holidays are silently accepted for codes starting with VA or types described
                    ' IGNORAR; otherwise the message is replaced, dropping any duplicate-date list
                    ' built so far.
                    If IncidenciaDIA.CODIGO.Substring(0, 2) = "VA" OrElse IncidenciaDIA.TIPOINCIDENCIA.DESCRIPCION = "IGNORAR" Then
                    Else
                        RetornaMensaje = "Día de Fiesta, Sabado o Domingo no se genera incidencia "
                    End If
                End If
                itx += 1
            End While

            ' With a nonzero day maximum and a type other than INASISTENCIA, one of three
            ' day-limit rules applies, chosen by the incidence description.
            If IncidenciaDIA.NUMEROMAXOCURRENCIASDIAS And Not IncidenciaDIA.TIPOINCIDENCIA.DESCRIPCION.Trim = "INASISTENCIA" Then
                If IncidenciaDIA.DESCRIPCION.Contains("VACACIONES") Then
                    ' The year comes from characters 2 and 3 of the code, so a code such as VA24
                    ' gives 2024.
                    Dim AñoVacaciones As Integer = Integer.Parse("20" & IncidenciaDIA.CODIGO.Substring(2, 2))
                    Dim minus As Integer = 0
                    ' minus is how many years the vacation year lies past three years before the
                    ' triennium date; for 2024 and a date in 2025 it is 2024 - 2022 = 2, and never
                    ' below 0.
                    If itePersona.FECHACUMPLIMIENTOTRIENIO IsNot Nothing Then minus = Math.Max(0, AñoVacaciones - (itePersona.FECHACUMPLIMIENTOTRIENIO.Value.Year - 3))
                    Dim trienios As Integer = itePersona.TRIENIOSADMINISTRACIONA1 + itePersona.TRIENIOSADMINISTRACIONA2 + itePersona.TRIENIOSADMINISTRACIONC1 + itePersona.TRIENIOSADMINISTRACIONC2 + itePersona.TRIENIOSADMINISTRACIONE + itePersona.TRIENIOSPARLAMENTOA1 + itePersona.TRIENIOSPARLAMENTOA2 + itePersona.TRIENIOSPARLAMENTOC1 + itePersona.TRIENIOSPARLAMENTOC2 + itePersona.TRIENIOSPARLAMENTOE
                    Dim MaxOcurrencias As Integer = IncidenciaDIA.NUMEROMAXOCURRENCIASDIAS
                    Dim TotalDias As Integer = trienios * 3 + minus
                    ' Each threshold passed adds one extra day: 5 triennia and minus 2 give
                    ' TotalDias 17, which adds one; 26 would add three, and above 30 adds four.
                    If TotalDias > 15 Then MaxOcurrencias += 1
                    If TotalDias > 20 Then MaxOcurrencias += 1
                    If TotalDias > 25 Then MaxOcurrencias += 1
                    If TotalDias > 30 Then MaxOcurrencias += 1
                    Dim RealizadosAño As Integer = 0
                    ' No date filter is applied, so every entry of this incidence for the person
                    ' counts, except the entry being edited. Holidays and weekends among them are left out.
                    For Each w As ASISTENCIAS In (From x In bd.ASISTENCIAS Where x.IDPERSONA = itePersona.IDPERSONA And x.IDINCIDENCIACONTROLHORARIO = itdWorker.IDINCIDENCIACONTROLHORARIO And x.IDASISTENCIA <> itdWorker.IDASISTENCIA)
                        'Calculamos los realizados en el año de la solicitud
                        Dim esFiesta As Boolean = bd.FIESTAS.Any(Function(x) x.FECHA = w.FECHAOCURRENCIA) Or w.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Sunday Or w.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Saturday
                        ' Only existing entries on working days count toward the quota, matching
                        ' how DiasFiesta counts the requested days.
                        If Not esFiesta Then RealizadosAño += 1
                    Next
                    ' Example: maximum 22 raised to 23, 20 days already taken and 4 working days
                    ' requested gives 24 > 23, so the entry is refused.
                    If RealizadosAño + DiasFiesta > MaxOcurrencias Then ContieneAsistencia = True : RetornaMensaje = "Numero de Asistencia a introducir supera el maximo permitido de " & MaxOcurrencias.ToString

                Else
                    If IncidenciaDIA.DESCRIPCION.Contains("ASUNTOS PARTICULARES") Then
                        Dim AñoVacaciones As Integer = Integer.Parse("20" & IncidenciaDIA.CODIGO.Substring(2, 2))
                        Dim minus As Integer = 0
                        If itePersona.FECHACUMPLIMIENTOTRIENIO IsNot Nothing Then minus = Math.Max(0, AñoVacaciones - (itePersona.FECHACUMPLIMIENTOTRIENIO.Value.Year - 3))
                        Dim trienios As Integer = itePersona.TRIENIOSADMINISTRACIONA1 + itePersona.TRIENIOSADMINISTRACIONA2 + itePersona.TRIENIOSADMINISTRACIONC1 + itePersona.TRIENIOSADMINISTRACIONC2 + itePersona.TRIENIOSADMINISTRACIONE + itePersona.TRIENIOSPARLAMENTOA1 + itePersona.TRIENIOSPARLAMENTOA2 + itePersona.TRIENIOSPARLAMENTOC1 + itePersona.TRIENIOSPARLAMENTOC2 + itePersona.TRIENIOSPARLAMENTOE
                        Dim MaxOcurrencias As Integer = IncidenciaDIA.NUMEROMAXOCURRENCIASDIAS
                        Dim TotalDias As Integer = trienios * 3 + minus
                        ' Personal-day extras depend on triennia alone: more than 5 adds 2, and
                        ' from 8 upward one more per triennium beyond 7, so 9 triennia add 2 + 2 =
                        ' 4.
                        If trienios > 5 Then MaxOcurrencias += 2
                        If trienios >= 8 Then MaxOcurrencias += (trienios - 7)
                        Dim RealizadosAño As Integer = 0
                        For Each w As ASISTENCIAS In (From x In bd.ASISTENCIAS Where x.IDPERSONA = itePersona.IDPERSONA And x.IDINCIDENCIACONTROLHORARIO = itdWorker.IDINCIDENCIACONTROLHORARIO And x.IDASISTENCIA <> itdWorker.IDASISTENCIA)
                            'Calculamos los realizados en el año de la solicitud
                            Dim esFiesta As Boolean = bd.FIESTAS.Any(Function(x) x.FECHA = w.FECHAOCURRENCIA) Or w.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Sunday Or w.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Saturday
                            If Not esFiesta Then RealizadosAño += 1
                        Next
                        If RealizadosAño + DiasFiesta > MaxOcurrencias Then ContieneAsistencia = True : RetornaMensaje = "Numero de Asistencia a introducir supera el maximo permitido de " & MaxOcurrencias.ToString

                    Else
                        ' Any other incidence with a day maximum uses the stored maximum
                        ' unchanged, counted the same way.
                        Dim RealizadosAño As Integer = 0
                        For Each w As ASISTENCIAS In (From x In bd.ASISTENCIAS Where x.IDPERSONA = itePersona.IDPERSONA And x.IDINCIDENCIACONTROLHORARIO = itdWorker.IDINCIDENCIACONTROLHORARIO And x.IDASISTENCIA <> itdWorker.IDASISTENCIA)
                            'Calculamos los realizados en el año de la solicitud
                            Dim esFiesta As Boolean = bd.FIESTAS.Any(Function(x) x.FECHA = w.FECHAOCURRENCIA) Or w.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Sunday Or w.FECHAOCURRENCIA.Value.DayOfWeek = DayOfWeek.Saturday
                            If Not esFiesta Then RealizadosAño += 1
                        Next
                        If RealizadosAño + DiasFiesta > IncidenciaDIA.NUMEROMAXOCURRENCIASDIAS Then ContieneAsistencia = True : RetornaMensaje = "Numero de Asistencia a introducir supera el maximo permitido de " & IncidenciaDIA.NUMEROMAXOCURRENCIASDIAS.ToString

                    End If
                End If
            End If

            'Si la incidencia, tiene un número de horas computa horas de horas
            If Not IncidenciaDIA.NUMEROMAXOCURRENCIASHORAS_D Is Nothing AndAlso IncidenciaDIA.NUMEROMAXOCURRENCIASHORAS.Value.Ticks > 0 And (IncidenciaDIA.CODIGO.Contains("CONC") Or IncidenciaDIA.CODIGO.Contains("CFAU")) Then
                ' Unlike the vacation rule, the year prefix here is the first two characters of
                ' the code, and both the CONC and CFAU incidences of that year must exist or First
                ' throws.
                Dim AñoVacaciones As String = "20" & IncidenciaDIA.CODIGO.Substring(0, 2)
                Dim incidenciaVA As INCIDENCIASCONTROLHORARIO = (From x In bd.INCIDENCIASCONTROLHORARIO Where x.CODIGO = AñoVacaciones.Substring(2, 2) & "CONC").First
                Dim incidenciaCF As INCIDENCIASCONTROLHORARIO = (From x In bd.INCIDENCIASCONTROLHORARIO Where x.CODIGO = AñoVacaciones.Substring(2, 2) & "CFAU").First
                ' Entries of both incidences share one hour quota, taken from the CONC incidence
                ' alone.
                Dim HorasAsistencia As IEnumerable(Of ASISTENCIAS) = itePersona.ASISTENCIAS.Where(Function(x) x.IDINCIDENCIACONTROLHORARIO = incidenciaVA.IDINCIDENCIA And x.IDASISTENCIA <> itdWorker.IDASISTENCIA)
                Dim HorasAsistenciaVacaciones As IEnumerable(Of ASISTENCIAS) = itePersona.ASISTENCIAS.Where(Function(x) x.IDINCIDENCIACONTROLHORARIO = incidenciaCF.IDINCIDENCIA And x.IDASISTENCIA <> itdWorker.IDASISTENCIA)
                Dim ts1 As TimeSpan = incidenciaVA.NUMEROMAXOCURRENCIASHORAS
                Dim rest As Integer = 0
                If itePersona.FECHACUMPLIMIENTOTRIENIO IsNot Nothing Then rest = Math.Max(0, AñoVacaciones - (itePersona.FECHACUMPLIMIENTOTRIENIO.Value.Year - 3))
                Dim trienios As Integer = itePersona.TRIENIOSADMINISTRACIONA1 + itePersona.TRIENIOSADMINISTRACIONA2 + itePersona.TRIENIOSADMINISTRACIONC1 + itePersona.TRIENIOSADMINISTRACIONC2 + itePersona.TRIENIOSADMINISTRACIONE + itePersona.TRIENIOSPARLAMENTOA1 + itePersona.TRIENIOSPARLAMENTOA2 + itePersona.TRIENIOSPARLAMENTOC1 + itePersona.TRIENIOSPARLAMENTOC2 + itePersona.TRIENIOSPARLAMENTOE


                ' The _D fields are summed as tick counts together with the requested ts.Ticks;
                ' the nullable Sum yields 0 for an empty set, so ts4 always has a value here.
                Dim ts4 As Decimal? = (From x In HorasAsistencia.ToList Select x.HORASTRABAJADASMAÑANA_D).Sum + (From x In HorasAsistencia.ToList Select x.HORASTRABAJADASTARDE_D).Sum + (From x In HorasAsistenciaVacaciones.ToList Select x.HORASTRABAJADASMAÑANA_D).Sum + (From x In HorasAsistenciaVacaciones.ToList Select x.HORASTRABAJADASTARDE_D).Sum + ts.Ticks

                Dim ts2 As New TimeSpan(Convert.ToInt64(ts4.Value))
                Dim tsre As New TimeSpan(ts1.Ticks - ts2.Ticks)


                ' A negative remainder means the stored hours plus the requested hours exceed the
                ' quota.
                If tsre.Ticks < 0 Then ContieneAsistencia = True : RetornaMensaje = "Numero de Horas a introducir supera el maximo permitido de " & ts1.Hours.ToString.PadLeft(2, "0") & ":" & ts1.Minutes.ToString.PadLeft(2, "0")

            End If
            If IncidenciaDIA.TIPOINCIDENCIA.DESCRIPCION.Trim = "INASISTENCIA" Then
                ' Recovery rules use the two-character prefix to find that year's four recovery
                ' incidences, DRECI, HRECS, DRECT and HRECT.
                Dim AñoVacaciones As String = IncidenciaDIA.CODIGO.Substring(0, 2)
                Dim incidenciaDR As INCIDENCIASCONTROLHORARIO = (From x In bd.INCIDENCIASCONTROLHORARIO Where x.CODIGO = AñoVacaciones & "DRECI").First
                Dim incidenciaHR As INCIDENCIASCONTROLHORARIO = (From x In bd.INCIDENCIASCONTROLHORARIO Where x.CODIGO = AñoVacaciones & "HRECS").First
                Dim incidenciaDT As INCIDENCIASCONTROLHORARIO = (From x In bd.INCIDENCIASCONTROLHORARIO Where x.CODIGO = AñoVacaciones & "DRECT").First
                Dim incidenciaHT As INCIDENCIASCONTROLHORARIO = (From x In bd.INCIDENCIASCONTROLHORARIO Where x.CODIGO = AñoVacaciones & "HRECT").First
                Dim count As Integer = 0


                ' Only codes whose third character is H or D are checked; any other letter falls
                ' through with no limit.
                Select Case IncidenciaDIA.CODIGO.Chars(2)
                    Case "H", "D"
                        Dim ts1 As TimeSpan = incidenciaHR.NUMEROMAXOCURRENCIASHORAS


                        Dim ts3 As Decimal?
                        Dim ts4 As Decimal?
                        Dim ts2 As Double
                        If itePersona.ASISTENCIAS.Any(Function(x) x.IDINCIDENCIACONTROLHORARIO = incidenciaDR.IDINCIDENCIA Or x.IDINCIDENCIACONTROLHORARIO = incidenciaDT.IDINCIDENCIA) Then
                            ' count includes every DRECI or DRECT entry of the person, the edited
                            ' entry among them.
                            count = (From x In itePersona.ASISTENCIAS Where x.IDINCIDENCIACONTROLHORARIO = incidenciaDR.IDINCIDENCIA Or x.IDINCIDENCIACONTROLHORARIO = incidenciaDT.IDINCIDENCIA).Count
                            ts3 = (From x In itePersona.ASISTENCIAS Where x.IDINCIDENCIACONTROLHORARIO = incidenciaDR.IDINCIDENCIA Or x.IDINCIDENCIACONTROLHORARIO = incidenciaDT.IDINCIDENCIA Select x.HORASTRABAJADASMAÑANA_D).Sum
                            ' The morning sums are negated before use, so ts2 holds the combined
                            ' day and hour recovery total with its sign flipped, compared against
                            ' a positive tick limit.
                            ts3 = -ts3
                            ts2 = CType(ts3.Value, Double)
                        End If

                        If itePersona.ASISTENCIAS.Any(Function(x) x.IDINCIDENCIACONTROLHORARIO = incidenciaHR.IDINCIDENCIA Or x.IDINCIDENCIACONTROLHORARIO = incidenciaHT.IDINCIDENCIA) Then
                            Dim ts5 As Double = ts2
                            ts3 = (From x In itePersona.ASISTENCIAS Where x.IDINCIDENCIACONTROLHORARIO = incidenciaHR.IDINCIDENCIA Or x.IDINCIDENCIACONTROLHORARIO = incidenciaHT.IDINCIDENCIA Select x.HORASTRABAJADASMAÑANA_D).Sum
                            ts3 = ts3 * -1
                            ts4 = ts3
                            Dim ts6 As Double = CType(ts4.Value, Double)
                            ts2 = ts5 + ts6
                        End If
                        If IncidenciaDIA.CODIGO.Substring(2).Trim = "DRECI" Then
                            ' A new entry counts as one more day: with a maximum of 5 and 5
                            ' stored, 5 < 6 refuses it, while an edit compares 5 < 5 and passes.
                            If incidenciaDR.NUMEROMAXOCURRENCIASDIAS < count + If(itdWorker.IDASISTENCIA = 0, 1, 0) Then
                                ContieneAsistencia = True
                                RetornaMensaje = "Numero de Dias a introducir supera el maximo permitido de " & incidenciaDR.NUMEROMAXOCURRENCIASDIAS.ToString
                            Else
                                Dim ts5 As Double = ts1.Ticks
                                Dim ts6 As Double = ts2
                                ts3 = itdWorker.HORASTRABAJADASMAÑANA_D
                                ts4 = ts3 * -1
                                ' The current entry's negated morning value is added to the total;
                                ' if that value is Nothing, ts8 is Nothing and the comparison
                                ' produces no message.
                                Dim ts8 As Double? = ts6 + ts4
                                If ts5 < ts8 And itdWorker.IDASISTENCIA = 0 Then
                                    ContieneAsistencia = True
                                    RetornaMensaje = "Numero de horas a introducir supera el maximo permitido de " & incidenciaHR.NUMEROMAXOCURRENCIASHORASSTRING
                                End If
                            End If
                        Else
                            ' For every other H or D code, only the stored total is compared,
                            ' without the current entry and whether it is new or edited.
                            Dim ts5 As Double = ts1.Ticks
                            If ts5 < ts2 Then
                                ContieneAsistencia = True
                                RetornaMensaje = "Numero de horas a introducir supera el maximo permitido de " & incidenciaHR.NUMEROMAXOCURRENCIASHORASSTRING
                            End If
                        End If


                End Select


            End If

            Return RetornaMensaje

        Catch ex As Exception
            ' Only the message is kept, so callers receive a plain Exception without the original
            ' type or inner exception.
            Throw New Exception(ex.Message)
        End Try


    End Function


#End Region


End Class
