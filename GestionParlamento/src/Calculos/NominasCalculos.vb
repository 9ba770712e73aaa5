' Computes, for one worker and one pay period, the factor that prorates the extra payment, as a
' Shared member of the partial Nominas class that keeps no state between calls. It reads the
' person's working-time reductions, strikes, unpaid leave and maternity or paternity records,
' clips each one to the pay period, and sums plain days and percentage-weighted days. When
' GeneraObs is set, it also appends one text line per reduction, leave or maternity span to the
' header's OBSERVACIONES, cut to 549 characters, so the header changes as a side effect. The
' totals go into one formula and come back with the intermediate counts in an eight-slot Double
' array typed as Object.
Imports System.Data.Objects.SqlClient.SqlFunctions
Imports zendaVex
Imports GestionParlamento.ListadosParlamento
Imports bdParlamento
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.Entity
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Printing


Namespace Calculos
Partial Public Class Nominas
    Implements zendaVex.IVentanaProgreso


#Region "Calcular Nóminas "

#Region "Declaraciones"




#End Region

#Region "Complementos a La nomina "


    ''' <summary>
    ''' Returns a Double array whose slots hold: 0 the final factor, 1 clipped unpaid-leave days, 2
    ''' maternity or paternity days, 3 reduced days, 4 days in the period, 5 strike day-equivalents,
    ''' 6 the factor from reductions alone, 7 days worked in a post that ends in the period. Callers
    ''' must cast the result back to Double(). FactorPagaExtra and DiasaRertar are ByVal, so changes
    ''' to them stay local.
    ''' </summary>
    Private Shared Function CalculaFactorPagaExtra(ByVal bd As parlamentoEntities, ByVal nc As NOMINATRABAJADORCABECERA, ByVal per As PERSONAS, ByVal nom As bdParlamento.NOMINAS,
                                                   ByVal FactorPagaExtra As Double, ByVal FechaInicioPaga As Date, ByVal FechaFinPaga As Date,
                                                   ByVal DiasaRertar As Double, ByVal PorJorARestar As Integer,
                                                   ByVal GeneraObs As Boolean, ByVal PersonalEnBaja As Boolean, ByVal puesto As PUESTOSTRABAJO) As Object

        '----------------------------------------
        ' Calculo de el factor de la paga extra
        '----------------------------------------

        Try

            ' Overlap test with both ends inclusive. Below, only whether this count is zero
            ' matters.
            Dim NumReducciones As Integer = per.REDUCCIONDEJORNADA.Where(Function(x) x.FECHAFIN >= FechaInicioPaga AndAlso x.FECHAINICIO <= FechaFinPaga).Count
            ' First throws if no enumeration has this code, and the Catch below then rethrows.
            ' Unpaid leave counts only when its applied payroll has this type.
            Dim IDNominaDIasPP As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.N").IDENUMERACION
            ' Keeps only leave that lies wholly inside the period and is already assigned to a
            ' payroll. The later unpaid-leave loop uses an overlap filter instead.
            Dim DiasPPSR As List(Of PERMISOSSINRETRIBUCION) = per.PERMISOSSINRETRIBUCION.Where(Function(x) x.FECHAFIN <= FechaFinPaga AndAlso x.IDNOMINAAPLICACION IsNot Nothing AndAlso x.FECHAINICIO >= FechaInicioPaga).ToList
            ' True only for a strike that starts on or before the period start and ends exactly on
            ' its last day. The strike block below runs only in that case.
            Dim NumHuelgas As Boolean = per.HUELGAS.Any(Function(x) x.FECHAINICIO <= FechaInicioPaga AndAlso x.FECHAFIN = FechaFinPaga)

            ' Strike time as whole-day equivalents, later divided by DiasFechaInicio and
            ' subtracted from the factor.
            Dim DiasDiferencia As Double = 0
            Dim DiasFechaInicio As Integer = 0
            ' Reused below as the number of strikes with no recorded hours.
            Dim DiasFechaInicio1 As Integer = 0
            Dim DiasFechaInicio2 As Integer = 0

            ' DiasFechaInicio is the length of the half-year the pay covers and serves only as the
            ' divisor of the strike deduction. Months 1 to 6 use 1 December of the previous year
            ' to 31 May, which is 182 days, or 183 when February has 29. Later months use 1 June
            ' to 30 November, always 183.
            If nc.NOMINAS.MES <= 6 Then
                DiasFechaInicio = (New Date(nom.FECHAINICIO.Value.Year, 5, 31) - New Date(nom.FECHAINICIO.Value.Year - 1, 12, 1)).TotalDays + 1
            Else
                Dim FechaInicioSegundaMitad As Date = New Date(nom.FECHAINICIO.Value.Year, 6, 1)
                Dim FechaFinSegundaMitad As Date = New Date(nom.FECHAINICIO.Value.Year, 11, 30)
                DiasFechaInicio = (FechaFinSegundaMitad - FechaInicioSegundaMitad).TotalDays + 1
                ' In December only, a post that started after 1 June and by 30 November sets the
                ' inclusive days from the period start to that post's end, which replace
                ' DiasaRertar. For example, a period starting 1 June and a post ending 30
                ' September give 122. FECHAFIN must have a value here.
                If nc.NOMINAS.MES = 12 AndAlso per.PUESTOSTRABAJO.Any(Function(x) x.FECHAINICIO > FechaInicioSegundaMitad AndAlso x.FECHAINICIO <= FechaFinSegundaMitad) Then
                    DiasFechaInicio2 = (per.PUESTOSTRABAJO.First(Function(x) x.FECHAINICIO > FechaInicioSegundaMitad AndAlso x.FECHAINICIO <= FechaFinSegundaMitad).FECHAFIN.Value - FechaInicioPaga).TotalDays + 1
                    DiasaRertar = DiasFechaInicio2
                End If
            End If


            ' Reduced days and percentage-days that fall inside the departing post. They are
            ' subtracted from the period totals further down when DiasaRertar is nonzero.
            Dim DiasRJSinConfirmar As Integer = 0
            Dim PorciRJSinConfirmar As Double = 0

            ' This runs after the December check, so a departure from a parliamentary post
            ' inside the pay period overrides the DiasaRertar and DiasFechaInicio2 set above.
            ' Last takes the final match in collection order.
            If per.PUESTOSTRABAJO.Any(Function(x) x.CARGOSPARLAMENTARIOS IsNot Nothing AndAlso x.CARGOSPARLAMENTARIOS.FECHABAJA <= FechaFinPaga AndAlso x.CARGOSPARLAMENTARIOS.FECHABAJA >= FechaInicioPaga) Then

                Dim puestoSalida As PUESTOSTRABAJO = per.PUESTOSTRABAJO.Last(Function(x) x.CARGOSPARLAMENTARIOS IsNot Nothing AndAlso
                                                                    x.CARGOSPARLAMENTARIOS.FECHABAJA <= FechaFinPaga AndAlso x.CARGOSPARLAMENTARIOS.FECHABAJA >= FechaInicioPaga)


                ' Inclusive days from the period start to the post's end. FECHAFIN must have a
                ' value or .Value throws.
                DiasFechaInicio2 = (puestoSalida.FECHAFIN.Value - FechaInicioPaga).TotalDays + 1
                DiasaRertar = DiasFechaInicio2

                ' In Integer And Boolean, True converts to -1, whose bits keep the count, and
                ' False converts to 0. So the block runs when there is at least one reduction and
                ' either the payroll is an extra payment or the worker is on leave.
                If NumReducciones And (nom.PAGAEXTRA Or PersonalEnBaja) Then
                    ' Needs FECHAFIN strictly after the period start, unlike the inclusive count
                    ' above. A reduction ending on the first day is counted there but not summed
                    ' here.
                    Dim ReduccionesJornada As List(Of REDUCCIONDEJORNADA) = per.REDUCCIONDEJORNADA.Where(Function(x) x.FECHAFIN > FechaInicioPaga AndAlso x.FECHAINICIO <= FechaFinPaga).ToList
                    For Each reduccion As REDUCCIONDEJORNADA In ReduccionesJornada
                        Dim fechaRedIni As Date = reduccion.FECHAINICIO.Value
                        Dim fechaRedFin As Date = reduccion.FECHAFIN.Value

                        ' Clipped to the post's dates, not the pay period. A null date makes the
                        ' comparison Nothing, which If treats as False, so the reduction keeps its
                        ' own date.
                        If reduccion.FECHAINICIO < puestoSalida.FECHAINICIO Then
                            fechaRedIni = puestoSalida.FECHAINICIO.Value
                        End If
                        If reduccion.FECHAFIN > puestoSalida.FECHAFIN Then
                            fechaRedFin = puestoSalida.FECHAFIN
                        End If
                        ' Percentage-days: a reduction stored as 0.5 over 10 days adds 500 here
                        ' and 10 to the day count.
                        PorciRJSinConfirmar += (reduccion.PORCENTAJEDEREDUCCION * 100) * ((fechaRedFin - fechaRedIni).TotalDays + 1)
                        DiasRJSinConfirmar += (fechaRedFin - fechaRedIni).TotalDays + 1
                    Next
                End If
            End If

            Dim DiasHuelgas As Integer = 0
            Dim PorctHJornada As Double = 1
            ' Unless the strike test above matched, DiasDiferencia stays 0 and PorctHJornada stays
            ' 1, so the strike term at the end vanishes.
            If NumHuelgas Then
                ' Only the strikes inside the pay period count. A recorded strike of 0 hours
                ' counts a day, and one with hours counts only through its hours below.
                Dim HuelgasPaga As IEnumerable(Of HUELGAS) = per.HUELGAS.Where(Function(x) x.FECHAINICIO <= FechaFinPaga AndAlso x.FECHAFIN >= FechaInicioPaga)
                If HuelgasPaga.Any(Function(x) x.HORAS IsNot Nothing AndAlso x.HORAS = 0) Then
                    DiasDiferencia += HuelgasPaga.Count(Function(x) x.HORAS IsNot Nothing AndAlso x.HORAS = 0)
                End If
                ' Hours of the strikes that have them are spread over the strikes without hours at
                ' 7 hours a day. For example, 14 hours and 2 hour-less strikes give 14 / (7 × 2) =
                ' 1 day.
                If HuelgasPaga.Any(Function(x) x.HORAS Is Nothing) Then
                    DiasFechaInicio1 = HuelgasPaga.Count(Function(x) x.HORAS Is Nothing)
                    DiasHuelgas = HuelgasPaga.Where(Function(x) x.HORAS IsNot Nothing).Sum(Function(x) x.HORAS)
                    DiasDiferencia += DiasHuelgas / (7 * DiasFechaInicio1)
                End If

                Dim PorcReduccHuelgas As Double
                ' Only strikes covering the whole period count here. For each one, the percentage
                ' of the first reduction active on the strike's start is added, as a fraction.
                For Each huelga As HUELGAS In per.HUELGAS.Where(Function(x) x.FECHAINICIO <= FechaInicioPaga AndAlso x.FECHAFIN >= FechaFinPaga).ToList
                    If per.REDUCCIONDEJORNADA.Any(Function(x) x.FECHAINICIO <= huelga.FECHAINICIO AndAlso x.FECHAFIN >= huelga.FECHAINICIO) Then
                        PorcReduccHuelgas += per.REDUCCIONDEJORNADA.First(Function(x) x.FECHAINICIO <= huelga.FECHAINICIO AndAlso x.FECHAFIN >= huelga.FECHAINICIO).PORCENTAJEDEREDUCCION
                    End If
                Next

                ' A nonzero sum replaces the default weight of 1 on the strike days, so 0.5 halves
                ' the strike deduction. A sum over several strikes can exceed 1.
                If PorcReduccHuelgas > 0 Then
                    PorctHJornada = PorcReduccHuelgas
                End If
            End If

            Dim DiasPermisosSR As Integer = 0

            ' Inclusive days per leave, taken from day-of-year values. Only whether this total is
            ' nonzero is used below.
            For Each permiso As PERMISOSSINRETRIBUCION In DiasPPSR
                ' First throws if the applied payroll is not found.
                If bd.NOMINAS.First(Function(x) x.IDNOMINAS = permiso.IDNOMINAAPLICACION).IDTIPO = IDNominaDIasPP Then
                    DiasPermisosSR += (permiso.FECHAFIN.Value.DayOfYear - permiso.FECHAINICIO.Value.DayOfYear) + 1
                End If
            Next

            ' Counts only when a record spans the whole period. In months 7 to 11 it is dropped
            ' when the period ends before the payroll's end.
            Dim MaternidadPaternidad As Boolean = per.MATERNIDADES.Any(Function(x) x.FECHAINICIO <= FechaInicioPaga AndAlso x.FECHAFIN >= FechaFinPaga)
            If FechaFinPaga < nom.FECHAFIN AndAlso (nom.MES > 6 And nom.MES <= 11) Then
                MaternidadPaternidad = False
            End If


            Dim DiasFaltAnioActual As Double = 0
            Dim PorcReduccActuall As Double = 0
            Dim DiasacumFaltAnioActual As Integer = 0
            ' Inclusive length of the pay period and the denominator of the final factor; 1 June
            ' to 30 November gives 183.
            Dim DiasAnioActual As Integer = (FechaFinPaga - FechaInicioPaga).TotalDays + 1

            Dim DiasPermisosSRSeguidos As Integer = 0
            Dim DiasPaternidad As Integer = 0
            ' Same gate as in the departing-post block, but here each reduction is clipped to the
            ' pay period.
            If NumReducciones And (nom.PAGAEXTRA Or PersonalEnBaja) Then
                Dim ReduccionesJornada As List(Of REDUCCIONDEJORNADA) = per.REDUCCIONDEJORNADA.Where(Function(x) x.FECHAFIN > FechaInicioPaga AndAlso x.FECHAINICIO <= FechaFinPaga).ToList
                For Each reduccion As REDUCCIONDEJORNADA In ReduccionesJornada
                    Dim fechaRedIni As Date = reduccion.FECHAINICIO.Value
                    Dim fechaRedFin As Date = reduccion.FECHAFIN.Value

                    If reduccion.FECHAINICIO < FechaInicioPaga Then
                        fechaRedIni = FechaInicioPaga
                    End If
                    If reduccion.FECHAFIN > FechaFinPaga Then
                        fechaRedFin = FechaFinPaga
                    End If
                    PorcReduccActuall += (reduccion.PORCENTAJEDEREDUCCION * 100) * ((fechaRedFin - fechaRedIni).TotalDays + 1)
                    DiasacumFaltAnioActual += (fechaRedFin - fechaRedIni).TotalDays + 1

                    ' A note is written when there are no observations yet, or when the clipped
                    ' start is before the payroll's start and the range is not already in the
                    ' text. With existing observations, a reduction starting within the payroll
                    ' adds no note.
                    If GeneraObs Then
                        If nc.OBSERVACIONES Is Nothing OrElse (fechaRedIni < nc.NOMINAS.FECHAINICIO AndAlso Not nc.OBSERVACIONES.Contains("Perido reducción de jornada del " & fechaRedIni.Day.ToString.PadLeft(2, "0") _
                                               & "/" & fechaRedIni.Month.ToString.PadLeft(2, "0") & "/" & fechaRedIni.Year.ToString & " hasta el " & fechaRedFin.Day.ToString.PadLeft(2, "0") _
                                               & "/" & fechaRedFin.Month.ToString.PadLeft(2, "0") & "/" & fechaRedFin.Year.ToString)) Then

                            ' The text is built once to measure it so the stored result can be cut
                            ' to at most 549 characters. A Nothing OBSERVACIONES concatenates as
                            ' empty.
                            Dim len As Integer = (nc.OBSERVACIONES & "Perido reducción de jornada del " & fechaRedIni.Day.ToString.PadLeft(2, "0") _
                                           & "/" & fechaRedIni.Month.ToString.PadLeft(2, "0") & "/" & fechaRedIni.Year.ToString & " hasta el " & fechaRedFin.Day.ToString.PadLeft(2, "0") _
                                           & "/" & fechaRedFin.Month.ToString.PadLeft(2, "0") & "/" & fechaRedFin.Year.ToString & "=" & ((fechaRedFin - fechaRedIni).TotalDays + 1).ToString _
                                           & " días al " & (reduccion.PORCENTAJEDEREDUCCION * 100).ToString & "%" & vbCrLf).Length

                            nc.OBSERVACIONES = (nc.OBSERVACIONES & "Perido reducción de jornada del " & fechaRedIni.Day.ToString.PadLeft(2, "0") _
                                    & "/" & fechaRedIni.Month.ToString.PadLeft(2, "0") & "/" & fechaRedIni.Year.ToString & " hasta el " & fechaRedFin.Day.ToString.PadLeft(2, "0") _
                                    & "/" & fechaRedFin.Month.ToString.PadLeft(2, "0") & "/" & fechaRedFin.Year.ToString & "=" & ((fechaRedFin - fechaRedIni).TotalDays + 1).ToString _
                                    & " días al " & (reduccion.PORCENTAJEDEREDUCCION * 100).ToString & "%" & vbCrLf).Substring(0, Math.Min(549, len))
                        End If
                    End If
                Next
            End If
            ' When a post ended inside the period, the reduction already summed for that post is
            ' taken out of both totals, with each result floored at zero.
            If Not DiasaRertar = 0 Then
                If DiasacumFaltAnioActual <> 0 AndAlso DiasRJSinConfirmar <> 0 Then
                    DiasacumFaltAnioActual = Math.Max(0, DiasacumFaltAnioActual - DiasRJSinConfirmar)
                    PorcReduccActuall = Math.Max(0, PorcReduccActuall - PorciRJSinConfirmar)
                End If
            End If

            ' Runs when leave of the matching payroll type was found and the extra-pay or on-leave
            ' flag holds, by the same Integer And Boolean rule.
            If DiasPermisosSR And (nom.PAGAEXTRA Or PersonalEnBaja) Then
                Dim PermisosSR As List(Of PERMISOSSINRETRIBUCION) = per.PERMISOSSINRETRIBUCION.Where(Function(x) x.FECHAFIN > FechaInicioPaga AndAlso x.FECHAINICIO <= FechaFinPaga).ToList
                ' Ordered by start so the notes come out in date order. Each overlapping leave is
                ' checked again against the payroll type and then clipped.
                For Each permiso As PERMISOSSINRETRIBUCION In PermisosSR.OrderBy(Function(x) x.FECHAINICIO)
                    If bd.NOMINAS.Count(Function(x) x.IDNOMINAS = permiso.IDNOMINAAPLICACION And x.IDTIPO = IDNominaDIasPP) > 0 Then
                        Dim fechaPPSRinic As Date = permiso.FECHAINICIO
                        Dim fechaPPSRFin As Date = permiso.FECHAFIN

                        If permiso.FECHAINICIO < FechaInicioPaga Then
                            fechaPPSRinic = FechaInicioPaga
                        End If
                        If permiso.FECHAFIN > FechaFinPaga Then
                            fechaPPSRFin = FechaFinPaga
                        End If

                        DiasPermisosSRSeguidos += (fechaPPSRFin - fechaPPSRinic).TotalDays + 1


                        ' A leave day weighs 100 unless a reduction covers the whole clipped
                        ' leave. In that case the last such reduction sets the weight, so 10 days
                        ' at 0.5 add 500 and 10 days with no reduction add 1000.
                        Dim PorcReduccPP As Double = 1
                        Dim HayReduccionPP As Boolean = per.REDUCCIONDEJORNADA.Any(Function(x) x.FECHAINICIO <= FechaInicioPaga)
                        HayReduccionPP = per.REDUCCIONDEJORNADA.Any(Function(x) x.FECHAINICIO <= fechaPPSRinic AndAlso x.FECHAFIN >= fechaPPSRFin)
                        If HayReduccionPP Then
                            PorcReduccPP = per.REDUCCIONDEJORNADA.Where(Function(x) x.FECHAINICIO <= fechaPPSRinic AndAlso x.FECHAFIN >= fechaPPSRFin).Last.PORCENTAJEDEREDUCCION
                        End If

                        DiasFaltAnioActual += PorcReduccPP * 100 * ((fechaPPSRFin - fechaPPSRinic).TotalDays + 1)

                        ' The duplicate check uses the leave's own dates without the day count.
                        ' The written line shows the unclipped dates with the clipped count.
                        If GeneraObs Then
                            If nc.OBSERVACIONES Is Nothing OrElse Not nc.OBSERVACIONES.Contains("Días Permiso sin retribuir del " & permiso.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") _
                                                               & "/" & permiso.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & permiso.FECHAINICIO.Value.Year.ToString & " hasta el " & permiso.FECHAFIN.Value.Day.ToString.PadLeft(2, "0") _
                                                               & "/" & permiso.FECHAFIN.Value.Month.ToString.PadLeft(2, "0") & "/" & permiso.FECHAFIN.Value.Year.ToString) Then

                                Dim len As Integer = (nc.OBSERVACIONES & "Días Permiso sin retribuir del " & permiso.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") _
                                               & "/" & permiso.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & permiso.FECHAINICIO.Value.Year.ToString & " hasta el " & permiso.FECHAFIN.Value.Day.ToString.PadLeft(2, "0") _
                                               & "/" & permiso.FECHAFIN.Value.Month.ToString.PadLeft(2, "0") & "/" & permiso.FECHAFIN.Value.Year.ToString & "=" & ((fechaPPSRFin - fechaPPSRinic).TotalDays + 1).ToString & " días " & vbCrLf).Length
                                nc.OBSERVACIONES = (nc.OBSERVACIONES & "Días Permiso sin retribuir del " & permiso.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") _
                                        & "/" & permiso.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & permiso.FECHAINICIO.Value.Year.ToString & " hasta el " & permiso.FECHAFIN.Value.Day.ToString.PadLeft(2, "0") _
                                        & "/" & permiso.FECHAFIN.Value.Month.ToString.PadLeft(2, "0") & "/" & permiso.FECHAFIN.Value.Year.ToString & "=" & ((fechaPPSRFin - fechaPPSRinic).TotalDays + 1).ToString & " días " & vbCrLf).Substring(0, Math.Min(549, len))
                            End If
                        End If
                    End If
                Next
            End If


            If MaternidadPaternidad And (nom.PAGAEXTRA Or PersonalEnBaja) Then
                Dim Maternidad As IEnumerable(Of bdParlamento.MATERNIDADES) = per.MATERNIDADES.Where(Function(x) x.FECHAFIN > FechaInicioPaga AndAlso x.FECHAINICIO <= FechaFinPaga)
                Dim tipo As String = "Maternidad"
                ' Only a description of exactly HOMBRE switches the label; any other value keeps
                ' Maternidad.
                If per.SEXO.DESCRIPCION = "HOMBRE" Then
                    tipo = "Paternidad"
                End If
                ' Each record that overlaps the period is clipped to it. Its days go into
                ' DiasPaternidad, which removes them from the worked days at the end.
                For Each reduccion In Maternidad
                    Dim fechaMatIni As Date = reduccion.FECHAINICIO
                    Dim fechaMatFin As Date = reduccion.FECHAFIN
                    If reduccion.FECHAINICIO < FechaInicioPaga Then
                        fechaMatIni = FechaInicioPaga
                    End If
                    If reduccion.FECHAFIN > FechaFinPaga Then
                        fechaMatFin = FechaFinPaga
                    End If

                    DiasPaternidad += (fechaMatFin - fechaMatIni).TotalDays + 1

                    ' This duplicate check includes the day count, so the same range with a
                    ' different clipped count is written again.
                    If GeneraObs Then
                        If nc.OBSERVACIONES Is Nothing OrElse Not nc.OBSERVACIONES.Contains("Días del " & tipo & " del " & reduccion.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") _
                                                           & "/" & reduccion.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & reduccion.FECHAINICIO.Value.Year.ToString & " hasta el " & reduccion.FECHAFIN.Value.Day.ToString.PadLeft(2, "0") _
                                                           & "/" & reduccion.FECHAFIN.Value.Month.ToString.PadLeft(2, "0") & "/" & reduccion.FECHAFIN.Value.Year.ToString & "=" & ((fechaMatFin - fechaMatIni).TotalDays + 1).ToString & " días ") Then

                            Dim len As Integer = (nc.OBSERVACIONES & "Días del " & tipo & " del " & reduccion.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") _
                                           & "/" & reduccion.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & reduccion.FECHAINICIO.Value.Year.ToString & " hasta el " & reduccion.FECHAFIN.Value.Day.ToString.PadLeft(2, "0") _
                                           & "/" & reduccion.FECHAFIN.Value.Month.ToString.PadLeft(2, "0") & "/" & reduccion.FECHAFIN.Value.Year.ToString & "=" & ((fechaMatFin - fechaMatIni).TotalDays + 1).ToString & " días " & vbCrLf).Length
                            nc.OBSERVACIONES = (nc.OBSERVACIONES & "Días del " & tipo & " del " & reduccion.FECHAINICIO.Value.Day.ToString.PadLeft(2, "0") _
                                    & "/" & reduccion.FECHAINICIO.Value.Month.ToString.PadLeft(2, "0") & "/" & reduccion.FECHAINICIO.Value.Year.ToString & " hasta el " & reduccion.FECHAFIN.Value.Day.ToString.PadLeft(2, "0") _
                                    & "/" & reduccion.FECHAFIN.Value.Month.ToString.PadLeft(2, "0") & "/" & reduccion.FECHAFIN.Value.Year.ToString & "=" & ((fechaMatFin - fechaMatIni).TotalDays + 1).ToString & " días " & vbCrLf).Substring(0, Math.Min(549, len))
                        End If
                    End If

                Next
            End If

            ' Example with a 182-day period, a start factor of 1 and one 30-day reduction at 0.5:
            ' PorcReduccActuall is 1500 and reduced days are 30, so (1500 + 152 × 100) / 182 / 100
            ' ≈ 0.9176. Each DiasaRertar day removes 100 × PorJorARestar. The strike term is
            ' subtracted after the multiplication and is not scaled by the incoming factor; one
            ' strike day in a 182-day half-year takes off about 0.0055.
            FactorPagaExtra = FactorPagaExtra * (((PorcReduccActuall - DiasFaltAnioActual - (DiasaRertar * 100 * PorJorARestar)) + ((DiasAnioActual - DiasPaternidad - DiasacumFaltAnioActual) * 100)) / (DiasAnioActual) / 100) - ((DiasDiferencia * PorctHJornada) / DiasFechaInicio)
            ' VB array bounds are inclusive, so (7) gives eight slots, indices 0 to 7.
            Dim InfoCalPaga(7) As Double
            InfoCalPaga(0) = FactorPagaExtra
            InfoCalPaga(1) = DiasPermisosSRSeguidos
            InfoCalPaga(2) = DiasPaternidad
            InfoCalPaga(3) = DiasacumFaltAnioActual
            InfoCalPaga(4) = DiasAnioActual
            InfoCalPaga(5) = DiasDiferencia
            ' Factor from reductions alone; for the example above, (182 − 30 + 1500 / 100) / 182 ≈
            ' 0.9176. When there are both reductions and weighted unpaid leave, the final factor
            ' is stored here instead.
            InfoCalPaga(6) = ((DiasAnioActual - InfoCalPaga(3)) + (PorcReduccActuall / 100)) / DiasAnioActual
            If PorcReduccActuall > 0 And DiasFaltAnioActual > 0 Then
                InfoCalPaga(6) = FactorPagaExtra
            End If
            InfoCalPaga(7) = DiasFechaInicio2
            Return InfoCalPaga
        Catch ex As Exception
            ' Rethrows as a plain Exception with the same message and the original as the inner
            ' exception. Callers see the base type but can still reach the cause.
            Throw New Exception(ex.Message, ex)
        End Try

    End Function

#End Region

#End Region

End Class
End Namespace
