' Builds the Siltra contribution periods of one worker's monthly payroll and totals their bases
' into a BasesRetornoSiltra record. The method first clamps the month to the worker's hire and
' leave dates and fills a per-day base table from the job positions. It then walks the periods
' already on the payroll header and creates ACTI or RJOR tramos through AñadePeriodoTramoSiltra
' for the days those periods leave uncovered, taking the part-time percentage from the worker's
' REDUCCIONDEJORNADA rows. When the header has no periods, the month is split only by working-time
' reductions. Finally it groups the header's periods by type ids looked up by code in
' ENUMERACIONES and sums their tramo amounts according to flags and codes in TIPOSTRAMOS.
Imports System.Data.Objects.SqlClient

Imports Renci.SshNet
Imports Renci.SshNet.Sftp

Imports bd = bdParlamento

Imports DevExpress.DataAccess.Native.Excel
Imports System.Runtime.CompilerServices

Namespace Calculos
    Partial Public Class liquidaciones
        Implements zendaVex.IVentanaProgreso 'Para indicar el progreso de los cálculos

        ''' <summary>
        ''' Inside the body, bd in expressions means this entities parameter, while bd.X in As
        ''' clauses still names the entity types. FechaInicioMes, FechaFinMes and FechaFinNom are
        ''' ByVal, so clamping them changes only local copies. No return type is declared, so
        ''' callers receive the BasesRetornoSiltra record typed as Object.
        ''' </summary>
        Private Shared Function CompletaPeriodosSiltra(ByVal nc As bd.NOMINATRABAJADORCABECERA, ByVal per As bd.PERSONAS, ByVal bd As bd.parlamentoEntities, ByVal ListaPuestosTrabajoEnunMes As PuestosDeTrabajoEnUnMes, ByVal FechaInicioMes As Date, ByVal FechaFinMes As Date, ByVal DiasMes As Integer, ByVal Base As Double, ByVal ProProductividad As Double, ByVal listaDeEnfermedadesEnUnMes As EnfermedadPeriodos, ByVal FechaIniNom As Date, ByVal FechaFinNom As Date)
            Try
                Dim XUltDiaTramo, XPrimerDiaMes As Date
                Dim TotCotPorTramo As Double

                ' When the leave date falls before the month end, tramos stop on that date, and
                ' the payroll end passed to AñadePeriodoTramoSiltra moves with it.
                If FechaFinMes > per.FECHABAJA Then 'si el trabajador causó baja en el mes de la nómina
                    FechaFinMes = per.FECHABAJA
                    FechaFinNom = per.FECHABAJA
                End If

                If per.FECHAALTA > FechaInicioMes Then 'si el trabajador causó alta en el mes de la nómina
                    FechaInicioMes = per.FECHAALTA
                End If

                ' Per-day contribution base, indexed by day of month minus one. Its 32 slots (0 to
                ' 31) leave room for day 31, and days that no position covers stay 0.
                Dim RegistroTrabajadoresSiltra(31) As Double
                ' Percentage of full working time passed with each tramo. It stays 100 unless a
                ' reduction row applies.
                Dim porcentajeTrabajador As Double = 100
                Dim contDiasTramo As Integer = 0
                XPrimerDiaMes = FechaInicioMes
                XUltDiaTramo = FechaFinMes
                ' Inclusive day count of the clamped month. For example, a hire on the 5th of a
                ' 31-day month gives 31 - 5 + 1 = 27. Only the final no-reduction branch uses this
                ' value.
                contDiasTramo = XUltDiaTramo.Day - XPrimerDiaMes.Day + 1

                ' Positions are applied in start order, so where two overlap, the later position's
                ' daily base wins. Each day gets BaseSegSocialPuesto / 30, so a base of 1500 gives
                ' 50 per day. The loop stops one day before FechaFin.Day, so a position's last day
                ' keeps another position's value or 0. Only day numbers are used, so positions are
                ' taken as lying within this month.
                For Each puesto In ListaPuestosTrabajoEnunMes.puestos.OrderBy(Function(x) x.FechaInicio)
                    For i As Integer = puesto.FechaInicio.Day To puesto.FechaFin.Day - 1
                        RegistroTrabajadoresSiltra(i - 1) = puesto.BaseSegSocialPuesto / 30
                    Next
                Next

                ' Starts at the month end and is lowered to the earliest period start or gap start
                ' seen. The leading-gap block below uses it to decide whether days at the start of
                ' the month are still uncovered.
                Dim FechaIniPrimerPeriodoNomSil = XUltDiaTramo
                If nc.PERIODOSSILTRA.Count > 0 Then
                    Dim FechaInicioPrimerPeriodo, FechaFinPrimerPeriodo As Date
                    Dim DiaInicioNomina As Integer = FechaInicioMes.Day
                    Dim DiaFinNomina As Integer = FechaFinMes.Day
                    porcentajeTrabajador = 100
                    Dim HayTramoEnfermedad As Integer = 0
                    Dim IdTipoPeriodoTramoPeriodo As Integer
                    ' Periods are taken oldest first, and XPrimerDiaMes is the first day not yet
                    ' covered. Despite their names, after the loop FechaInicioPrimerPeriodo,
                    ' FechaFinPrimerPeriodo and IdTipoPeriodoTramoPeriodo hold the last period's
                    ' values.
                    For Each period In nc.PERIODOSSILTRA.OrderBy(Function(x) x.FECHAINICIO).ToList
                        ' Type id 209 is remembered for the one-period day adjustment computed
                        ' after the loop.
                        If period.IDTIPOPERIODOTRAMO = 209 Then
                            HayTramoEnfermedad = 1
                        End If
                        porcentajeTrabajador = 100

                        FechaFinPrimerPeriodo = period.FECHAFIN
                        FechaInicioPrimerPeriodo = period.FECHAINICIO
                        IdTipoPeriodoTramoPeriodo = period.IDTIPOPERIODOTRAMO
                        If period.FECHAINICIO < FechaIniPrimerPeriodoNomSil Then FechaIniPrimerPeriodoNomSil = period.FECHAINICIO

                        ' A period lying strictly inside the uncovered range leaves a gap from
                        ' XPrimerDiaMes to the day before it, and that gap becomes an ACTI tramo.
                        ' For example, first uncovered day 1 and a period from the 10th to the
                        ' 15th give a tramo of days 1–9, 9 days, and the next uncovered day
                        ' becomes the 16th.
                        If period.FECHAINICIO > XPrimerDiaMes And period.FECHAFIN < FechaFinMes Then
                            XUltDiaTramo = DateAdd("d", -1, period.FECHAINICIO)
                            contDiasTramo = XUltDiaTramo.Day - XPrimerDiaMes.Day + 1
                            For i As Integer = XPrimerDiaMes.Day To XUltDiaTramo.Day
                                TotCotPorTramo = TotCotPorTramo + RegistroTrabajadoresSiltra(i - 1)
                            Next

                            ' The first reduction row overlapping this existing period sets the
                            ' percentage as PORCENTAJEDEREDUCCION × 100, so 0.5 gives 50. The
                            ' tramo created covers the gap before that period.
                            If per.REDUCCIONDEJORNADA.Count(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO <= period.FECHAFIN And x.FECHAFIN >= period.FECHAINICIO And (x.FECHA <= period.FECHAFIN Or (x.FECHAFIN Is Nothing And x.FECHA <= period.FECHAFIN))) <> 0 Then
                                porcentajeTrabajador = CDec(per.REDUCCIONDEJORNADA.First(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO <= period.FECHAFIN And x.FECHAFIN >= period.FECHAINICIO And (x.FECHA <= period.FECHAFIN Or (x.FECHAFIN Is Nothing And x.FECHA <= period.FECHAFIN))).PORCENTAJEDEREDUCCION) * 100
                            End If
                            AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "ACTI", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)

                            ' Recording the gap start lowers FechaIniPrimerPeriodoNomSil to the
                            ' month start when the first gap began there, so the leading-gap block
                            ' further down does not add those days again.
                            If XPrimerDiaMes < FechaIniPrimerPeriodoNomSil Then FechaIniPrimerPeriodoNomSil = XPrimerDiaMes

                            TotCotPorTramo = 0

                            ' The next uncovered day becomes the day after this period.
                            If XUltDiaTramo < FechaFinMes Then XPrimerDiaMes = DateAdd("D", 1, period.FECHAFIN)

                            contDiasTramo = 0

                        ElseIf period.FECHAINICIO = FechaInicioMes And period.FECHAFIN < FechaFinMes Then
                            ' A period that begins on the month start leaves no gap, so the
                            ' uncovered range just moves past it. Periods that reach the month end
                            ' change nothing here, and the tail check handles them.
                            XPrimerDiaMes = DateAdd("d", 1, period.FECHAFIN)
                        End If
                    Next

                    ' True only when the header holds exactly one period, a 209 period was seen,
                    ' and the month has 31 days. When set, it adds one day to the tail and
                    ' leading-gap counts.
                    Dim NomSilTraHayAccidenteTrabajoPeriodosYUnSoloPeriodo As Boolean = nc.PERIODOSSILTRA.Count = 1 And HayTramoEnfermedad = 1 And DiasMes = 31


                    ' Tail gap after the last period by start date. Its count leaves out one day:
                    ' a period ending on the 10th of a 31-day month gives 31 - 11 = 20, so with a
                    ' 1–10 period the month totals 30. When DiasMes is 30 the day is added back
                    ' (30 - 11 + 1 = 20), again totalling 30.
                    If FechaFinPrimerPeriodo < FechaFinMes Then
                        porcentajeTrabajador = 100
                        XPrimerDiaMes = DateAdd("d", 1, FechaFinPrimerPeriodo)
                        XUltDiaTramo = FechaFinMes


                        contDiasTramo = XUltDiaTramo.Day - XPrimerDiaMes.Day

                        If DiasMes = 30 Then
                            contDiasTramo = contDiasTramo + 1
                        End If

                        If NomSilTraHayAccidenteTrabajoPeriodosYUnSoloPeriodo Then contDiasTramo = contDiasTramo + 1

                        For i As Integer = XPrimerDiaMes.Day To XUltDiaTramo.Day
                            TotCotPorTramo = TotCotPorTramo + RegistroTrabajadoresSiltra(i - 1)
                        Next

                        ' This reduction test checks only the start date and FECHA or an open end,
                        ' not overlap with the tail, and the first match wins.
                        If per.REDUCCIONDEJORNADA.Count(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO <= XUltDiaTramo And (x.FECHA <= XUltDiaTramo Or x.FECHAFIN Is Nothing)) <> 0 Then

                            Dim ReducJor As bd.REDUCCIONDEJORNADA = per.REDUCCIONDEJORNADA.First(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO <= XUltDiaTramo And (x.FECHA <= XUltDiaTramo Or x.FECHAFIN Is Nothing))
                            porcentajeTrabajador = CDec(ReducJor.PORCENTAJEDEREDUCCION) * 100

                            ' A reduction ending inside the tail splits it: days from
                            ' XPrimerDiaMes to the reduction end get the reduced percentage, then
                            ' the rest gets 100. FechaFinPrimerPeriodo briefly holds the original
                            ' tail end. When FECHAFIN is Nothing, the nullable comparison is not
                            ' True, so the tail stays whole in the Else branch.
                            If ReducJor.FECHAFIN < XUltDiaTramo Then
                                FechaFinPrimerPeriodo = XUltDiaTramo
                                XUltDiaTramo = ReducJor.FECHAFIN
                                ' Inclusive count for the reduced part, so days 11 to 20 give 10.
                                contDiasTramo = XUltDiaTramo.Day - XPrimerDiaMes.Day + 1

                                AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "ACTI", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)

                                XPrimerDiaMes = DateAdd("d", 1, XUltDiaTramo)
                                XUltDiaTramo = FechaFinPrimerPeriodo
                                porcentajeTrabajador = 100


                                ' The remainder follows the tail rule of one day fewer unless
                                ' DiasMes is 30, so days 21 to 31 give 10.
                                contDiasTramo = XUltDiaTramo.Day - XPrimerDiaMes.Day

                                If DiasMes = 30 Then
                                    contDiasTramo = contDiasTramo + 1
                                End If

                                AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "ACTI", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)
                            Else
                                AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "ACTI", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)
                            End If
                        Else
                            AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "ACTI", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)
                        End If


                        FechaFinPrimerPeriodo = XUltDiaTramo


                    End If
                    ' Leading gap: the earliest start seen is after the month start, so the days
                    ' before it get an ACTI tramo with an inclusive count. For example, an
                    ' earliest period on the 8th gives days 1–7, 7 days, plus one when the
                    ' one-period flag is set. This block runs only when the header already had
                    ' periods.
                    If FechaIniPrimerPeriodoNomSil > FechaInicioMes Then
                        porcentajeTrabajador = 100
                        XUltDiaTramo = FechaIniPrimerPeriodoNomSil.AddDays(-1)
                        XPrimerDiaMes = FechaInicioMes


                        contDiasTramo = XUltDiaTramo.Day - XPrimerDiaMes.Day + 1
                        If NomSilTraHayAccidenteTrabajoPeriodosYUnSoloPeriodo Then contDiasTramo = contDiasTramo + 1

                        For i As Integer = XPrimerDiaMes.Day To XUltDiaTramo.Day
                            TotCotPorTramo = TotCotPorTramo + RegistroTrabajadoresSiltra(i - 1)
                        Next

                        ' Same start-based reduction test as in the tail, evaluated at the gap
                        ' end.
                        Dim NumReducJor As Integer = per.REDUCCIONDEJORNADA.Count(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO <= XUltDiaTramo And (x.FECHA <= XUltDiaTramo Or x.FECHAFIN Is Nothing))
                        If NumReducJor <> 0 Then
                            porcentajeTrabajador = CDec(per.REDUCCIONDEJORNADA.First(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO <= XUltDiaTramo And (x.FECHA <= XUltDiaTramo Or x.FECHAFIN Is Nothing)).PORCENTAJEDEREDUCCION) * 100
                        End If

                        AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "ACTI", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)

                        ' Applies only when a leading gap was added, the month has 31 days, and
                        ' the last period's type is 208. The first 208 period then loses one day,
                        ' and each of its tramos is recomputed as the 100% illness base / 30 × the
                        ' remaining days, rounded half away from zero to cents. For example, base
                        ' 3000 with 16 → 15 days gives 1500.00. The First call throws if the
                        ' illness list has no 208 entry for this DNI.
                        If DiasMes = 31 And IdTipoPeriodoTramoPeriodo = 208 Then
                            Dim PeriodoTramo As bd.PERIODOSSILTRA = nc.PERIODOSSILTRA.First(Function(x) x.IDTIPOPERIODOTRAMO = IdTipoPeriodoTramoPeriodo)
                            Dim BaseEnfermedadPeriodoSiltraALiquidar As Double = listaDeEnfermedadesEnUnMes.enfermedad.First(Function(x) x.DNITRABAJADOR = nc.DNITRABAJADOR And x.IDTIPOPERIODOTRAMO = 208).BaseEnfermedad100x100
                            PeriodoTramo.DIAS = PeriodoTramo.DIAS - 1
                            For Each tramo In PeriodoTramo.TRAMOSSILTRA.ToList
                                tramo.IMPORTE = Math.Round(CDbl(BaseEnfermedadPeriodoSiltraALiquidar / 30 * PeriodoTramo.DIAS), 2, MidpointRounding.AwayFromZero)
                            Next
                        End If

                    End If ' If FechaIniPrimerPeriodoNomSil > FechaInicioMes

                Else

                    ' No periods on the header, so only working-time reductions split the month. A
                    ' reduction already in force at the month start covers the whole month as
                    ' RJOR, counted as min(30, DiasMes), so 31 gives 30. This count is used even
                    ' when a hire date moved the start later.
                    If per.REDUCCIONDEJORNADA.Count(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO <= FechaInicioMes And (x.FECHA <= FechaInicioMes Or x.FECHAFIN Is Nothing)) <> 0 Then
                        porcentajeTrabajador = CDec(per.REDUCCIONDEJORNADA.First(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO <= FechaInicioMes And (x.FECHA <= FechaInicioMes Or x.FECHAFIN Is Nothing)).PORCENTAJEDEREDUCCION) * 100
                        AñadePeriodoTramoSiltra(per, FechaInicioMes, FechaFinMes, Math.Min(30, DiasMes), "RJOR", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)
                    Else
                        ' A reduction that starts and ends within the month gives RJOR from the
                        ' month start, not the reduction start, to the reduction end, counted
                        ' inclusively. The rest of the month is ACTI at 100 and follows the tail
                        ' rule of one day fewer unless DiasMes is 30.
                        If per.REDUCCIONDEJORNADA.Count(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO >= FechaInicioMes And x.FECHAFIN <= FechaFinMes) > 0 Then
                            Dim ReducJor As bd.REDUCCIONDEJORNADA
                            ReducJor = per.REDUCCIONDEJORNADA.First(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO >= FechaInicioMes And x.FECHAFIN <= FechaFinMes)
                            porcentajeTrabajador = CDec(ReducJor.PORCENTAJEDEREDUCCION) * 100
                            contDiasTramo = ReducJor.FECHAFIN.Value.Day - FechaInicioMes.Day + 1
                            XPrimerDiaMes = FechaInicioMes
                            XUltDiaTramo = ReducJor.FECHAFIN

                            AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "RJOR", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)

                            XPrimerDiaMes = DateAdd("d", 1, XUltDiaTramo)
                            XUltDiaTramo = FechaFinMes
                            contDiasTramo = FechaFinMes.Day - XPrimerDiaMes.Day
                            If DiasMes = 30 Then contDiasTramo = contDiasTramo + 1
                            porcentajeTrabajador = 100
                            AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "ACTI", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)

                        Else
                            ' A reduction that starts inside the month and runs to the month end
                            ' or stays open gives ACTI at 100 up to the day before it, then RJOR
                            ' from its start to the month end. Both parts are counted inclusively,
                            ' so a start on the 12th of a 31-day month gives 11 and 20 days.
                            If per.REDUCCIONDEJORNADA.Count(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO >= FechaInicioMes And (x.FECHAFIN >= FechaFinMes Or x.FECHAFIN Is Nothing)) > 0 Then
                                Dim ReducJor As bd.REDUCCIONDEJORNADA
                                ReducJor = per.REDUCCIONDEJORNADA.First(Function(x) x.PORCENTAJEDEREDUCCION >= 0 And x.FECHAINICIO >= FechaInicioMes And (x.FECHAFIN >= FechaFinMes Or x.FECHAFIN Is Nothing))
                                porcentajeTrabajador = 100
                                XPrimerDiaMes = FechaInicioMes
                                XUltDiaTramo = DateAdd("d", -1, ReducJor.FECHAINICIO)

                                contDiasTramo = XUltDiaTramo.Day - XPrimerDiaMes.Day + 1

                                AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "ACTI", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)

                                porcentajeTrabajador = CDec(ReducJor.PORCENTAJEDEREDUCCION) * 100
                                XPrimerDiaMes = ReducJor.FECHAINICIO
                                XUltDiaTramo = FechaFinMes


                                contDiasTramo = XUltDiaTramo.Day - XPrimerDiaMes.Day + 1

                                AñadePeriodoTramoSiltra(per, XPrimerDiaMes, XUltDiaTramo, contDiasTramo, "RJOR", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)

                            Else
                                ' No reduction applies, so one ACTI tramo at 100 covers the whole
                                ' clamped month, using the inclusive count from the top capped at
                                ' 30.
                                AñadePeriodoTramoSiltra(per, FechaInicioMes, FechaFinMes, Math.Min(30, contDiasTramo), "ACTI", Base, 0, porcentajeTrabajador, FechaIniNom, FechaFinNom, nc)
                            End If

                        End If

                    End If

                End If

                Dim DiasTotalPeriodosTrabajadorSiltra As Integer = nc.PERIODOSSILTRA.Sum(Function(x) x.DIAS)

                Dim BasesRetSilRecord As New BasesRetornoSiltra

                ' Tramo amounts are summed per period type, with each type id looked up by code in
                ' ENUMERACIONES. The First call throws if a code is missing. The Count in each If
                ' converts to Boolean, so any nonzero count enters the block.
                Dim codTipoTramoActiv As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.ACTI").IDENUMERACION

                If nc.PERIODOSSILTRA.Count(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoActiv) Then
                    Dim listaPeriodosSilTra As List(Of bd.PERIODOSSILTRA) = nc.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoActiv).ToList
                    For Each PeriodoTramo As bd.PERIODOSSILTRA In listaPeriodosSilTra
                        For Each tramo In PeriodoTramo.TRAMOSSILTRA.ToList
                            ' TIPOSTRAMOS flags choose the totals: COTIZATRABAJADORCC feeds the CC
                            ' base and COTIZACIONTRABAJADORDYFP the DyFP base, so one amount can
                            ' count in both. The First call throws if a tramo's type id has no
                            ' row.
                            Dim TipoTramo As bd.TIPOSTRAMOS = bd.TIPOSTRAMOS.First(Function(x) x.IDTIPOTRAMOS = tramo.IDTIPOTRAMO)

                            If TipoTramo.COTIZATRABAJADORCC Then BasesRetSilRecord.BaseCCACTI = BasesRetSilRecord.BaseCCACTI + tramo.IMPORTE
                            If TipoTramo.COTIZACIONTRABAJADORDYFP Then BasesRetSilRecord.BaseDyFPACTI = BasesRetSilRecord.BaseDyFPACTI + tramo.IMPORTE
                        Next
                    Next
                End If

                ' RJOR tramos add into the same ACTI totals as ACTI tramos.
                Dim codTipoTramoRJOR As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.RJOR").IDENUMERACION
                If nc.PERIODOSSILTRA.Count(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoRJOR) Then
                    Dim listaPeriodosSilTra As List(Of bd.PERIODOSSILTRA) = nc.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoRJOR).ToList
                    For Each PeriodoTramo As bd.PERIODOSSILTRA In listaPeriodosSilTra
                        For Each tramo In PeriodoTramo.TRAMOSSILTRA.ToList
                            Dim TipoTramo As bd.TIPOSTRAMOS = bd.TIPOSTRAMOS.First(Function(x) x.IDTIPOTRAMOS = tramo.IDTIPOTRAMO)

                            If TipoTramo.COTIZATRABAJADORCC Then BasesRetSilRecord.BaseCCACTI = BasesRetSilRecord.BaseCCACTI + tramo.IMPORTE
                            If TipoTramo.COTIZACIONTRABAJADORDYFP Then BasesRetSilRecord.BaseDyFPACTI = BasesRetSilRecord.BaseDyFPACTI + tramo.IMPORTE
                        Next
                    Next
                End If

                ' PARA ENFERMEDAD
                Dim codTipoTramoEnferm As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.ENF").IDENUMERACION
                ' Illness periods feed the ENF totals.
                If nc.PERIODOSSILTRA.Count(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoEnferm) Then
                    Dim listaPeriodosSilTra As List(Of bd.PERIODOSSILTRA) = nc.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoEnferm).ToList

                    For Each PeriodoTramo As bd.PERIODOSSILTRA In listaPeriodosSilTra
                        For Each tramo In PeriodoTramo.TRAMOSSILTRA.ToList
                            Dim TipoTramo As bd.TIPOSTRAMOS = bd.TIPOSTRAMOS.First(Function(x) x.IDTIPOTRAMOS = tramo.IDTIPOTRAMO)

                            If TipoTramo.COTIZATRABAJADORCC Then BasesRetSilRecord.BaseCCENF = BasesRetSilRecord.BaseCCENF + tramo.IMPORTE
                            If TipoTramo.COTIZACIONTRABAJADORDYFP Then BasesRetSilRecord.BaseDyFENF = BasesRetSilRecord.BaseDyFENF + tramo.IMPORTE
                        Next
                    Next
                End If

                ' PARA ENFERMEDAD-PREDS
                codTipoTramoEnferm = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.ENF-PD").IDENUMERACION
                ' ENF-PD periods also add to the ENF totals, and tramo code 563 is additionally
                ' summed into ImportePDENF. codTipoTramoEnferm is reused for each of the following
                ' types.
                If nc.PERIODOSSILTRA.Count(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoEnferm) Then
                    Dim listaPeriodosSilTra As List(Of bd.PERIODOSSILTRA) = nc.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoEnferm).ToList

                    For Each PeriodoTramo As bd.PERIODOSSILTRA In listaPeriodosSilTra
                        For Each tramo In PeriodoTramo.TRAMOSSILTRA.ToList
                            Dim TipoTramo As bd.TIPOSTRAMOS = bd.TIPOSTRAMOS.First(Function(x) x.IDTIPOTRAMOS = tramo.IDTIPOTRAMO)

                            If TipoTramo.COTIZATRABAJADORCC Then BasesRetSilRecord.BaseCCENF = BasesRetSilRecord.BaseCCENF + tramo.IMPORTE
                            If TipoTramo.COTIZACIONTRABAJADORDYFP Then BasesRetSilRecord.BaseDyFENF = BasesRetSilRecord.BaseDyFENF + tramo.IMPORTE

                            If TipoTramo.CODIGO = "563" Then BasesRetSilRecord.ImportePDENF = BasesRetSilRecord.ImportePDENF + tramo.IMPORTE
                        Next
                    Next
                End If

                ' PARA ACCIDENTETRABAJO
                codTipoTramoEnferm = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.ACC").IDENUMERACION
                ' Work-accident periods also sum into the ENF bases, and tramo code 663
                ' additionally goes to ImportePDACC.
                If nc.PERIODOSSILTRA.Count(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoEnferm) Then
                    Dim listaPeriodosSilTra As List(Of bd.PERIODOSSILTRA) = nc.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoEnferm).ToList

                    For Each PeriodoTramo As bd.PERIODOSSILTRA In listaPeriodosSilTra
                        For Each tramo In PeriodoTramo.TRAMOSSILTRA.ToList
                            Dim TipoTramo As bd.TIPOSTRAMOS = bd.TIPOSTRAMOS.First(Function(x) x.IDTIPOTRAMOS = tramo.IDTIPOTRAMO)

                            If TipoTramo.COTIZATRABAJADORCC Then BasesRetSilRecord.BaseCCENF = BasesRetSilRecord.BaseCCENF + tramo.IMPORTE
                            If TipoTramo.COTIZACIONTRABAJADORDYFP Then BasesRetSilRecord.BaseDyFENF = BasesRetSilRecord.BaseDyFENF + tramo.IMPORTE

                            If TipoTramo.CODIGO = "663" Then BasesRetSilRecord.ImportePDACC = BasesRetSilRecord.ImportePDACC + tramo.IMPORTE

                        Next
                    Next
                End If

                ' PARA MATERNIDAD
                codTipoTramoEnferm = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.MAT").IDENUMERACION
                ' MAT periods add nothing to the CC or DyFP bases. Only tramo code 509 is summed,
                ' and it goes into ImportePDENF.
                If nc.PERIODOSSILTRA.Count(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoEnferm) Then
                    Dim listaPeriodosSilTra As List(Of bd.PERIODOSSILTRA) = nc.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoEnferm).ToList

                    For Each PeriodoTramo As bd.PERIODOSSILTRA In listaPeriodosSilTra
                        For Each tramo In PeriodoTramo.TRAMOSSILTRA.ToList
                            Dim TipoTramo As bd.TIPOSTRAMOS = bd.TIPOSTRAMOS.First(Function(x) x.IDTIPOTRAMOS = tramo.IDTIPOTRAMO)

                            If TipoTramo.CODIGO = "509" Then BasesRetSilRecord.ImportePDENF = BasesRetSilRecord.ImportePDENF + tramo.IMPORTE

                        Next
                    Next
                End If

                ' PARA RJOM
                Dim codTipoTramoRJOM As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.RJOM").IDENUMERACION
                ' RJOM periods feed the ENF bases, and their code 635 tramos are also summed into
                ' BaseMATE.
                If nc.PERIODOSSILTRA.Count(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoRJOM) Then
                    Dim listaPeriodosSilTra As List(Of bd.PERIODOSSILTRA) = nc.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoRJOM).ToList

                    For Each PeriodoTramo As bd.PERIODOSSILTRA In listaPeriodosSilTra
                        For Each tramo In PeriodoTramo.TRAMOSSILTRA.ToList
                            Dim TipoTramo As bd.TIPOSTRAMOS = bd.TIPOSTRAMOS.First(Function(x) x.IDTIPOTRAMOS = tramo.IDTIPOTRAMO)

                            If TipoTramo.COTIZATRABAJADORCC Then BasesRetSilRecord.BaseCCENF = BasesRetSilRecord.BaseCCENF + tramo.IMPORTE
                            If TipoTramo.COTIZACIONTRABAJADORDYFP Then BasesRetSilRecord.BaseDyFENF = BasesRetSilRecord.BaseDyFENF + tramo.IMPORTE

                            If TipoTramo.CODIGO = "635" Then BasesRetSilRecord.BaseMATE = BasesRetSilRecord.BaseMATE + tramo.IMPORTE

                        Next
                    Next
                End If

                'Para DPNR
                Dim codTipoTramoDPNR As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.DPNR").IDENUMERACION
                ' DPNR periods contribute only their code 509 tramos, summed into BaseDPNR.
                If nc.PERIODOSSILTRA.Count(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoDPNR) Then
                    Dim listaPeriodosSilTra As List(Of bd.PERIODOSSILTRA) = nc.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO = codTipoTramoDPNR).ToList

                    For Each PeriodoTramo As bd.PERIODOSSILTRA In listaPeriodosSilTra
                        For Each tramo In PeriodoTramo.TRAMOSSILTRA.ToList
                            Dim TipoTramo As bd.TIPOSTRAMOS = bd.TIPOSTRAMOS.First(Function(x) x.IDTIPOTRAMOS = tramo.IDTIPOTRAMO)

                            If TipoTramo.CODIGO = "509" Then BasesRetSilRecord.BaseDPNR = BasesRetSilRecord.BaseDPNR + tramo.IMPORTE

                        Next
                    Next
                End If

                ' The totals cover every period the header holds at this point, in whatever order
                ' the grouping above met them.
                Return BasesRetSilRecord
            Catch ex As Exception
                ' Any failure, including a First call with no match, is rethrown as a plain
                ' Exception with the same message and the original kept as InnerException. Callers
                ' lose the specific exception type but can still reach its stack trace.
                Throw New Exception(ex.Message, ex)
            End Try

        End Function

    End Class
End Namespace
