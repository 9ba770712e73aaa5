' Works out, for one person and one payroll period, the illness and accident leave segments that
' fall inside that period, and returns them in an EnfermedadPeriodos collection. Illness and
' non-work-accident leaves are handled first. Each one is clipped to the period, and its running
' day count since the leave began (including earlier leaves chained through CONTINUIDAD) decides
' how many days fall in the 60% band and the 75% band. The window may then be split into a benefit
' part and an earlier part. Work accidents are handled afterwards with a single 75% daily rate.
' Every segment is added to the result and also reported through AñadePeriodoTramoSiltra, together
' with its amounts, tariff data and the database context.
Imports bdParlamento
Imports norbeno.Extensiones

Namespace Calculos
    Partial Public Class Nominas
        Implements zendaVex.IVentanaProgreso
#Region "Propiedades"
#Region "Calculos"
        ''' <summary>
        ''' Runs in two passes over per.ENFERMEDADES, illnesses first and then accidents. Both
        ''' passes write into the same local variables, so every loop resets the fields it does not
        ''' use before it builds a row. An exception from any step is rethrown with its message kept
        ''' and the original exception attached as the inner one.
        ''' </summary>
        Public Shared Function EnfermedadMes(ByVal idTipoEnfermedad As Integer, ByVal idTipoAccidente As Integer, ByVal idTipoAccidentenoLaboral As Integer, ByVal per As PERSONAS, ByVal nomina As bdParlamento.NOMINAS, ByVal basemes As Double, ByVal FechaInicioPuestoAgrupado As Date?, ByVal FechaFinPuestoAgrupado As Date?, ByVal diasnaturales As Integer, ByVal nc As NOMINATRABAJADORCABECERA, ByVal Tmiss As Double, ByVal Tmxss As Double, ByVal Bd As parlamentoEntities, ByVal GrupoTarifa As String)
            Try
                Dim dias As Integer = 0
                Dim diasantes As Integer = 0
                Dim diasantes_60 As Integer = 0
                Dim diasantes_75 As Integer = 0
                Dim diassinsalario As Integer = 0
                Dim BaseRegulador As Double = 0
                Dim cuantia As Double = 0
                Dim importe60 As Double = 0
                Dim importe75 As Double = 0
                Dim diasaccidente As Integer = 0
                Dim diasmes As Integer = 0
                Dim cuantiaentera As Double = 0
                Dim importe75Accidente As Double = 0
                ' Collects one enfermedades row per segment. This is the value the method returns.
                Dim Enfermedad As New EnfermedadPeriodos
                'Si tiene enfermedad durante el mes
                Dim ListaEnfermedades = per.ENFERMEDADES.Where(Function(x) (x.TIPOENFERMEDADESID = idTipoEnfermedad OrElse x.TIPOENFERMEDADESID = idTipoAccidentenoLaboral) AndAlso x.FECHAINICIO <= nomina.FECHAFIN AndAlso (Not x.FECHAFIN.HasValue OrElse x.FECHAFIN >= nomina.FECHAINICIO)).OrderBy(Function(x) x.FECHAINICIO).ToList()
                ' Declared outside both loops and reset for each leave and each accident.
                Dim prorrateoDiasMes As Integer = 0
                For Each itemEnfermedad As bdParlamento.ENFERMEDADES In ListaEnfermedades
                    With itemEnfermedad

                        ' February is the only month that sets this value in the illness pass, so
                        ' it has to be cleared for each leave.
                        prorrateoDiasMes = 0

                        Dim diasdespues As Integer = 0
                        Dim FechaFinEnfermedad As Date? = .FECHAFIN
                        If .FECHAFIN Is Nothing Then
                            FechaFinEnfermedad = nomina.FECHAFIN
                            Select Case nomina.MES
                                Case 2
                                    ' An open leave in February is topped up to 30 days. For
                                    ' example, a period ending on 28 February gives 30 - 28 = 2
                                    ' extra days.
                                    prorrateoDiasMes = 30 - nomina.FECHAFIN.Value.Day
                            End Select
                        End If
                        ' The start combines the grouped-post start, the payroll start and the
                        ' leave start through Maximo. The end combines the matching end dates
                        ' through Minimo. The day counts below are taken from this combined
                        ' window.
                        Dim FechaInicioEnfermedad As Date? = FechaInicioPuestoAgrupado.Maximo(nomina.FECHAINICIO.Maximo(.FECHAINICIO))
                        FechaFinEnfermedad = FechaFinPuestoAgrupado.Minimo(nomina.FECHAFIN.Minimo(FechaFinEnfermedad))

                        ' Counts the window inclusively, adds any February top-up and clamps the
                        ' result to 0..30. For example, 10 to 31 January gives 22 days.
                        dias = Math.Min(30, Math.Max(0, (FechaFinEnfermedad - FechaInicioEnfermedad).Value.TotalDays + 1 + prorrateoDiasMes))

                        If FechaFinEnfermedad < nomina.FECHAFIN And nomina.FECHAINICIO.Value.Month = 2 Then
                        End If

                        ' Uses the same inclusive count but without the top-up and without the cap
                        ' of 30. This is the real number of days the leave covers in the period.
                        Dim factorDiasMes As Double = Math.Max(0, (FechaFinEnfermedad - FechaInicioEnfermedad).Value.TotalDays + 1)

                        ' A leave that covers the whole of February counts as a full 30-day month.
                        If nomina.FECHAINICIO = FechaInicioEnfermedad And nomina.MES = 2 And nomina.FECHAFIN = FechaFinEnfermedad Then dias = 30

                        'tratamiento de la baja de una enfermedad y consecutivamente otra
                        Dim enfermedadesPeriodos As Integer = 0
                        Dim enfermedadesConsalarioPeriodos As Integer = 0
                        If .CONTINUIDAD Then
                            ' Looks at every earlier leave of any type, newest first. It adds up
                            ' their inclusive lengths and stops after the first one that is not
                            ' itself a continuation, but that leave's days are still counted. Each
                            ' of these leaves needs an end date for the subtraction.
                            Dim todas = per.ENFERMEDADES.Where(Function(x) x.FECHAINICIO < itemEnfermedad.FECHAINICIO).OrderByDescending(Function(x) x.FECHAINICIO).ToList()
                            For Each ENf In todas
                                diasdespues += Math.Max(0, (ENf.FECHAFIN - ENf.FECHAINICIO).Value.TotalDays + 1)
                                If Not ENf.CONTINUIDAD Then Exit For
                            Next
                            enfermedadesPeriodos += Math.Max(0, Math.Min(diasdespues, 20) - 15) 'Los 16 17 18 19 20 dias solo corresponden si el total de dias de la ultima baja juntando bajas es superior a 20
                            ' This works out to Max(0, total - 20). For example, a previous total
                            ' of 25 gives 5 days already past day 20.
                            enfermedadesConsalarioPeriodos += Math.Min(diasdespues, Math.Max(0, diasdespues - 20)) '21 dias en adelante
                        End If

                        ' Counts from the leave's own start, not from the clipped start. This
                        ' makes diasdespues the running day number of the chain at the end of this
                        ' period.
                        diasdespues += Math.Max(0, (FechaFinEnfermedad - .FECHAINICIO).Value.TotalDays + 1)
                        BaseRegulador = 0
                        If per.BASEANTERIORALABAJA.HasValue Then BaseRegulador = per.BASEANTERIORALABAJA.Value
                        ' A base stored on the leave takes precedence over the person's base. An
                        ' empty base on the leave is written back as 0 on the entity. If no base
                        ' has been found at all, the month's base is used.
                        If .BASE.HasValue Then BaseRegulador = .BASE.Value Else .BASE = 0
                        If BaseRegulador = 0 Then
                            BaseRegulador = basemes
                        End If
                        Dim BaseMensualOriginal As Double = BaseRegulador

                        diasantes = Math.Min(30, dias)
                        cuantia = Math.Round(BaseRegulador / 30 * diasantes, 2)
                        ' These are daily benefit rates, 60% and 75% of one thirtieth of the base.
                        ' They are not totals.
                        importe60 = (BaseRegulador / 30) * 0.6
                        importe75 = (BaseRegulador / 30) * 0.75

                        ' Gives the days in this period that are days 16 to 20 of the running
                        ' count. For example, a leave starting on 10 January gives factor 22 and
                        ' running count 22, so 20 - Max(0, 15) = 5 days, which are 25 to 29
                        ' January.
                        diasantes_60 = Math.Max(0, Math.Max(0, Math.Min(diasdespues, 20) - Math.Max(diasdespues - factorDiasMes, 15)))
                        ' Gives the days in this period past day 20, less the days already past
                        ' day 20 in the chained earlier leaves. In the 10 January example this is
                        ' Min(22, 2) = 2 days.
                        diasantes_75 = Math.Min(factorDiasMes, Math.Max(0, diasdespues - 20)) - enfermedadesConsalarioPeriodos

                        If .CONTINUIDAD And enfermedadesConsalarioPeriodos > 0 Then
                            ' When the chain had already passed day 20, every day of this period
                            ' is paid at 75%.
                            diasantes_75 = factorDiasMes
                        End If
                        ' In the 10 January example this is Min(13, 22 - 2) minus 0 = 13. The
                        ' subtraction only takes effect when the leave started before the payroll
                        ' period.
                        Dim diassinsalario9 As Integer = Math.Min(13, diasdespues - diasantes_75) - Math.Max(0, (nomina.FECHAINICIO - .FECHAINICIO).Value.TotalDays)


                        ' Clears the accident fields so that illness rows carry zeros in them.
                        diasaccidente = 0 : diasmes = 0 : cuantiaentera = 0 : diassinsalario = 0 : importe75Accidente = 0

                        ' The benefit days cover only part of the window, so the window is split.
                        ' The benefit days form the tail of the window, and the earlier days form
                        ' a separate row.
                        If diasantes_60 + diasantes_75 > 0 And diasantes_60 + diasantes_75 <> factorDiasMes Then 'significa que esta de baja larga enfermedad
                            Dim FechaFinFICTICIO As Date = FechaFinEnfermedad
                            Dim FechaInicioFICTICIO As Date = FechaInicioEnfermedad
                            Dim diasmesFICTICIOS = dias
                            Dim importe60FICTICIO = cuantia
                            Dim diasnaturalesenfFICTICIO = 0

                            '1- sacamos los dias de la ultima baja para prorratearlo en el mes siguiente
                            If nomina.FECHAINICIO = .FECHAINICIO And nomina.FECHAFIN = FechaFinEnfermedad And nomina.FECHAFIN.Value.Day = 31 Then
                                ' For a leave that exactly fills a 31-day period from its own
                                ' start, one 75% day is removed so the month counts as 30.
                                diasnaturalesenfFICTICIO = 1
                            End If
                            ' The benefit segment is measured back from the window end, and this
                            ' is done before the 31-day deduction. In the 10 January example the
                            ' result is 25 to 31 January, with the 60% band from 25 to 29 and the
                            ' 75% band on 30 and 31.
                            FechaInicioEnfermedad = DateAdd("d", -(diasantes_60 + diasantes_75 - 1), FechaFinFICTICIO)
                            Dim FechaIniBajaPartida = DateAdd("d", 0 - (diasantes_60 + diasantes_75 - 1), FechaFinFICTICIO)
                            Dim FechaIniBajaPartida1 = DateAdd("d", 0 - (diasantes_75 - 1), FechaFinFICTICIO)
                            Dim FechaFinBajaPartida1 = DateAdd("d", -1, FechaIniBajaPartida1)
                            diasantes_75 -= diasnaturalesenfFICTICIO

                            'Hay que calcular los dias de la ultima baja y prorratearlos en el mes siguiente si los dias desde la fecha fin del mes son menores que los dias restantes de la enfermedad para prorrateo a 30
                            dias = diasantes_60 + diasantes_75 + prorrateoDiasMes
                            'calculo de los dias de la ultima baja
                            Dim Ultimadias = diasantes
                            diasantes = Math.Min(30, dias)

                            cuantia = Math.Round(BaseRegulador / 30 * diasantes, 2)

                            Dim importe7_60 As Double = (BaseRegulador / 30) * diasantes_60

                            Dim importe7_75 As Double = (BaseRegulador / 30) * diasantes_75

                            If nomina.FECHAFIN = FechaFinEnfermedad And prorrateoDiasMes > 0 Then
                                ' When the segment ends at the payroll end, the February top-up
                                ' days are paid at the 75% band.
                                importe7_75 = Math.Round((BaseRegulador / 30) * (diasantes_75 + prorrateoDiasMes), 2)
                            End If
                            Enfermedad.enfermedad.Add(New enfermedades(FechaInicioEnfermedad, FechaFinEnfermedad, .IDENFERMEDADES, dias, diasantes, cuantia, diasantes_60, importe60, diasantes_75, importe75, diasaccidente, diasmes, cuantiaentera, diassinsalario, importe75Accidente, BaseMensualOriginal))
                            ' A nonzero day count is treated as True. Each band is reported as its
                            ' own "ENF-PD" tranche, with the benefit computed as days times daily
                            ' rate and rounded away from zero.
                            If diasantes_60 Then AñadePeriodoTramoSiltra(per, FechaIniBajaPartida, FechaFinBajaPartida1, diasantes_60, "ENF-PD", importe7_60, Math.Round(diasantes_60 * importe60, 2, MidpointRounding.AwayFromZero), 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, importe60, Bd, nomina, GrupoTarifa)
                            If diasantes_75 Then AñadePeriodoTramoSiltra(per, FechaIniBajaPartida1, FechaFinEnfermedad, diasantes_75, "ENF-PD", importe7_75, Math.Round(diasantes_75 * importe75, 2, MidpointRounding.AwayFromZero), 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, importe60, Bd, nomina, GrupoTarifa)

                            '2- BAJA REDUCIDA A MOSTRAR:  dias -  dias de la baja anterior.
                            FechaFinEnfermedad = DateAdd("d", -1, FechaInicioEnfermedad)
                            FechaInicioEnfermedad = FechaInicioFICTICIO
                            dias = diasmesFICTICIOS - (diasantes_60 + diasantes_75 + prorrateoDiasMes)
                            diasantes = dias
                            cuantia = Math.Round(BaseRegulador / 30 * diasantes, 2)
                            ' The rates are zeroed, so the "ENF" tranche below reports a benefit
                            ' of 0.
                            diasantes_60 = 0 : diasantes_75 = 0 : importe60 = 0 : importe75 = 0
                            Enfermedad.enfermedad.Add(New enfermedades(FechaInicioEnfermedad, FechaFinEnfermedad, .IDENFERMEDADES, dias, diasantes, cuantia, diasantes_60, importe60, diasantes_75, importe75, diasaccidente, diasmes, cuantiaentera, diassinsalario, importe75Accidente, BaseMensualOriginal))
                            AñadePeriodoTramoSiltra(per, FechaInicioEnfermedad, FechaFinEnfermedad, dias, "ENF", cuantia, Math.Round(diasantes_60 * importe60 + diasantes_75 * importe75, 2, MidpointRounding.AwayFromZero), 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, diassinsalario9, BaseRegulador / 30 * 0.6, Bd, nomina, GrupoTarifa)


                        Else
                            ' This branch is reached when the benefit days cover the whole window,
                            ' so there is no split. For example, continuing the 10 January leave
                            ' through February gives running count 50 and 28 days at 75%.
                            If diasantes_60 + diasantes_75 Then
                                Dim FechaIniFICTICIO As Date = FechaFinEnfermedad
                                Dim FechaFinFICTICIO As Date = FechaInicioEnfermedad
                                Dim diasmesFICTICIOS = dias
                                ' The bands are placed back from the window end. The 75% band
                                ' comes last.
                                Dim FechaIniBajaPartida = DateAdd("d", 0 - (diasantes_60 + diasantes_75 - 1), FechaIniFICTICIO)
                                Dim FechaIniBajaPartida1 = DateAdd("d", 0 - (diasantes_75 - 1), FechaIniFICTICIO)
                                Dim FechaFinBajaPartida = DateAdd("d", -1, FechaIniBajaPartida1)
                                Dim importe7_60 As Double = Math.Round((BaseRegulador / 30) * diasantes_60, 2)
                                Dim importe7_75 As Double = Math.Round((BaseRegulador / 30) * diasantes_75, 2)
                                If diasantes_60 + diasantes_75 = 31 Then
                                    ' A full 31-day band is paid as 30 days.
                                    importe7_75 = Math.Round((BaseRegulador / 30) * (diasantes_75 - 1), 2)
                                End If
                                If nomina.MES = 2 And diasantes_60 + diasantes_75 >= 28 Then
                                    ' When February is fully covered, the 75% amount is topped up
                                    ' to 30 days. This check comes after the 31-day rule, so it
                                    ' takes its place in February.
                                    importe7_75 = Math.Round((BaseRegulador / 30) * (diasantes_75 + 30 - nomina.FECHAFIN.Value.Day), 2)
                                End If

                                Enfermedad.enfermedad.Add(New enfermedades(FechaInicioEnfermedad, FechaFinEnfermedad, .IDENFERMEDADES, dias, diasantes, cuantia, diasantes_60, importe60, diasantes_75, importe75, diasaccidente, diasmes, cuantiaentera, diassinsalario, importe75Accidente, BaseMensualOriginal))

                                If diasantes_60 > 0 Then

                                    AñadePeriodoTramoSiltra(per, FechaIniBajaPartida, FechaFinBajaPartida, diasantes_60, "ENF-PD", importe7_60, Math.Round(diasantes_60 * importe60, 2, MidpointRounding.AwayFromZero), 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, importe60, Bd, nomina, GrupoTarifa)
                                End If
                                If diasantes_75 > 0 Then
                                    AñadePeriodoTramoSiltra(per, FechaIniBajaPartida1, FechaFinEnfermedad, diasantes_75, "ENF-PD", importe7_75, Math.Round(diasantes_75 * importe75, 2, MidpointRounding.AwayFromZero), 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, importe60, Bd, nomina, GrupoTarifa)
                                End If

                            Else
                                ' There are no benefit days, for example within the first 15 days
                                ' of the leave. The whole window becomes a single "ENF" row.
                                Enfermedad.enfermedad.Add(New enfermedades(FechaInicioEnfermedad, FechaFinEnfermedad, .IDENFERMEDADES, dias, diasantes, cuantia, diasantes_60, importe60, diasantes_75, importe75, diasaccidente, diasmes, cuantiaentera, diassinsalario, importe75Accidente, BaseMensualOriginal))

                                AñadePeriodoTramoSiltra(per, FechaInicioEnfermedad, FechaFinEnfermedad, dias, "ENF", cuantia, Math.Round(diasantes_60 * importe60 + diasantes_75 * importe75, 2, MidpointRounding.AwayFromZero), 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, diassinsalario9, BaseRegulador / 30 * 0.6, Bd, nomina, GrupoTarifa)

                            End If

                        End If
                    End With
                Next

                'Si tiene Accidente de Trabajo durante el mes, no es concurrente
                Dim ListaAccidentes = per.ENFERMEDADES.Where(Function(x) x.TIPOENFERMEDADESID = idTipoAccidente AndAlso x.FECHAINICIO <= nomina.FECHAFIN AndAlso (Not x.FECHAFIN.HasValue OrElse x.FECHAFIN >= nomina.FECHAINICIO)).OrderBy(Function(x) x.FECHAINICIO).ToList()
                ' Only accidents that overlap the period are taken, open-ended ones
                ' included.
                For Each Accidentes As bdParlamento.ENFERMEDADES In ListaAccidentes
                    With Accidentes

                        prorrateoDiasMes = 0
                        Dim FechaFinEnfermedad As Date? = .FECHAFIN
                        If .FECHAFIN Is Nothing Then
                            FechaFinEnfermedad = nomina.FECHAFIN
                            ' The top-up here applies in any month, not only in February. A 31-day
                            ' month gives Max(-1, 0) = 0.
                            prorrateoDiasMes = Math.Max(30 - nomina.FECHAFIN.Value.Day, 0)
                        End If

                        Dim FechaInicioEnfermedad As Date? = FechaInicioPuestoAgrupado.Maximo(nomina.FECHAINICIO.Maximo(.FECHAINICIO))

                        If .FECHAINICIO >= nomina.FECHAINICIO And .FECHAINICIO <= nomina.FECHAFIN Then
                            ' When the accident starts inside the period, counting begins on the
                            ' following day. An accident on 10 January is counted from 11 January.
                            FechaInicioEnfermedad = CDate(FechaInicioEnfermedad).AddDays(1)
                        End If

                        FechaFinEnfermedad = FechaFinPuestoAgrupado.Minimo(nomina.FECHAFIN.Minimo(FechaFinEnfermedad))
                        ' Unlike the illness count, this one is capped by diasnaturales instead of
                        ' 30.
                        diasaccidente = Math.Min(diasnaturales, Math.Max(0, (FechaFinEnfermedad - FechaInicioEnfermedad).Value.TotalDays + 1))
                        cuantiaentera = 0
                        ' The same base rules as for illness apply here. Despite its name,
                        ' cuantiaentera holds the base, not an amount.
                        If per.BASEANTERIORALABAJA.HasValue Then cuantiaentera = per.BASEANTERIORALABAJA.Value
                        If .BASE.HasValue Then cuantiaentera = .BASE.Value Else .BASE = 0
                        If cuantiaentera = 0 Then
                            cuantiaentera = basemes
                        End If

                        Dim baseoriginalAntesEnfermedad As Double = cuantiaentera
                        diasmes = Math.Min(30, diasaccidente + prorrateoDiasMes)
                        ' For an open accident from 11 to 28 February, 18 days plus 2 gives
                        ' diasmes 20, and the amount is the base times 20/30.
                        cuantia = Math.Round(cuantiaentera / 30 * diasmes, 2, MidpointRounding.AwayFromZero)
                        importe75Accidente = cuantiaentera / 30 * 0.75
                        ' Keeps the real days before the top-up is added to diasaccidente. The
                        ' benefit below is paid on these real days only.
                        diassinsalario = diasaccidente
                        diasaccidente = diasaccidente + prorrateoDiasMes
                        ' Zeroes the illness fields so the accident row carries only accident
                        ' values.
                        diasantes = 0 : dias = 0 : importe60 = 0 : importe75 = 0 : diasantes_60 = 0 : diasantes_75 = 0
                        Enfermedad.enfermedad.Add(New enfermedades(FechaInicioEnfermedad, FechaFinEnfermedad, .IDENFERMEDADES, dias, diasantes, cuantia, diasantes_60, importe60, diasantes_75, importe75, diasaccidente, diasmes, cuantiaentera, diassinsalario, importe75Accidente, baseoriginalAntesEnfermedad))

                        ' The benefit is the real days times 75% of the daily base, rounded away
                        ' from zero. The top-up days are not paid.
                        AñadePeriodoTramoSiltra(per, FechaInicioEnfermedad, FechaFinEnfermedad, diasaccidente, "ACC", cuantia, Math.Round(diassinsalario * importe75Accidente, 2, MidpointRounding.AwayFromZero), 0, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, importe60, Bd, nomina, GrupoTarifa)
                    End With
                Next


                Return Enfermedad
            Catch ex As Exception
                Throw New Exception(ex.Message, ex)
            End Try

        End Function
#End Region
#End Region
    End Class
End Namespace
