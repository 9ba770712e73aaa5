' Builds, for the month chosen in cbMes and the year in teAño, one row per monthly hours record
' with that person's working-time balances and a mail type, then binds the rows to the grid gc.
' The handler first works out date windows for the month, the current semester and the previous
' semester, and turns every mail-type code into its enumeration id. For each record it adds up
' ordinary and recoverable balances for the month, the semester so far and the previous semester,
' reading the stored decimals as tick counts. A chain of sign tests on those totals then picks the
' mail type, and the handler also picks the recipient address. Any exception closes the splash
' screen and shows its message, and the grid stays empty because it was cleared at the start.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid 'GridControl
Imports zendaVex

Partial Public Class ucEnvioCorreosSaldo
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Runs every time the month editor changes. It reads teAño as it is at that moment, so the
    ''' year has to be set before the month is picked.
    ''' </summary>
    Private Sub cbMes_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbMes.EditValueChanged
        ' Everything, including the database lookups, sits inside one Try, so a missing
        ' enumeration code or bad data stops the whole list and nothing is shown.
        Try
            ' The month comes from the editor as an untyped value and is used as a month number in
            ' DateSerial and in the comparisons with 1 to 12 below.
            Dim mes = cbMes.EditValue
            Dim anio As Integer

            ' The grid is cleared first, so it stays empty if no record falls in the month or if
            ' an exception happens later.
            gc.ItemsSource = Nothing
            Dim lista As New List(Of EnvioCorreoSaldos)

            ' anio is used only in the year tests in the loop. The date arithmetic reads
            ' teAño.EditValue directly.
            anio = teAño.EditValue   ' Notificar que se reciben 6 meses 13/03/2025

            ' The month window runs from the first day of the selected month up to the first day
            ' of the next month.
            Dim fechaInicioMes = DateSerial(teAño.EditValue, mes, 1).Date
            ' DateSerial rolls month 13 over into January of the next year, so choosing December
            ' still gives the correct end of the window.
            Dim fechaFinMes = DateSerial(teAño.EditValue, mes + 1, 1).Date


            ' Start of the current semester. Records from this date up to the start of the
            ' selected month count as earlier months of the semester.
            Dim fechaInicioMesSemestre_1 As Date
            ' Despite its name, this is the lower bound of the previous-semester window used
            ' further down.
            Dim fechaFinMesSemestre_1 As Date
            ' Upper bound, not included, of the previous-semester window.
            Dim fechaInicioMesSemestre_2 As Date
            ' Months 1 to 6 belong to the first half of the year. The year 2020 gets its own
            ' window in each half.
            If mes < 7 Then
                If teAño.EditValue = 2020 Then
                    '-- 13/03/2025 : se reciben 6 meses es notificacion 161 de la VACIF
                    fechaInicioMesSemestre_1 = DateSerial(teAño.EditValue, 1, 1).Date
                    ' For a first-half month in 2020 the previous-semester window starts on 1 July
                    ' of the year before.
                    fechaFinMesSemestre_1 = DateSerial(teAño.EditValue - 1, 7, 1).Date
                    ' With this upper bound the 2020 window spans twelve months and reaches into
                    ' the current semester, so that year's first half is treated as one long
                    ' period.
                    fechaInicioMesSemestre_2 = DateSerial(teAño.EditValue, 7, 1).Date
                Else
                    fechaInicioMesSemestre_1 = DateSerial(teAño.EditValue, 1, 1).Date
                    ' For other years with a first-half month, the window runs from 1 July of the
                    ' previous year to 1 January of the selected year, which is the whole second
                    ' half of that earlier year.
                    fechaFinMesSemestre_1 = DateSerial(teAño.EditValue - 1, 7, 1).Date
                    ' The upper bound here matches the semester start, so the previous-semester
                    ' window ends exactly where the current semester begins.
                    fechaInicioMesSemestre_2 = DateSerial(teAño.EditValue, 1, 1).Date
                End If
            Else
                If teAño.EditValue = 2020 Then
                    '-- 13/03/2025 : se reciben 6 meses es notificacion 161 de la VACIF
                    fechaInicioMesSemestre_1 = DateSerial(teAño.EditValue, 7, 1).Date
                    fechaFinMesSemestre_1 = DateSerial(teAño.EditValue - 1, 7, 1).Date
                    fechaInicioMesSemestre_2 = DateSerial(teAño.EditValue, 7, 1).Date
                Else
                    fechaInicioMesSemestre_1 = DateSerial(teAño.EditValue, 7, 1).Date
                    ' For other years with a second-half month, the previous semester is January
                    ' to June of the same year.
                    fechaFinMesSemestre_1 = DateSerial(teAño.EditValue, 1, 1).Date
                    ' The window runs from 1 January up to 1 July, not included.
                    fechaInicioMesSemestre_2 = DateSerial(teAño.EditValue, 7, 1).Date
                End If
            End If

            ' Each First call throws if its code is missing from ENUMERACIONES. The exception is
            ' caught at the end of the method and shown to the user, and no row is built.
            Dim tpps = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALPOS").IDENUMERACION
            Dim tpne = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALNEG").IDENUMERACION
            Dim tpps_eme = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALPOSEM").IDENUMERACION
            Dim tpne_eme3 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALNEME3H").IDENUMERACION
            Dim tpna_eme3 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALNEMA3H").IDENUMERACION

            ' Real Decreto en proceso de publicación - El derecho a compensar saldos negativos por días completos se ha ampliado hasta 12 meses
            Dim tp_personas_servicio_activo_licencia_preavisada_por_dias_completos = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALPOSCOMPENSACOMPL").IDENUMERACION
            Dim tp_personas_servicio_activo_licencia_no_preavisada_por_dias_completos = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALPOSCOMPENSAPARCI").IDENUMERACION


            ' The next group of ids is used only in the branch for month values outside 1 to 12.
            Dim tp_personas_en_servicio_activo_no_licencia_preavisada = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALSEMANTPOS").IDENUMERACION
            Dim tp_personas_en_servicio_activo_no_licencia_no_preavisada = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALSEMANTNEG").IDENUMERACION
            Dim tp_personas_en_servicio_activo_licencia_preavisada = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALSEMANTPOSYCOM").IDENUMERACION
            Dim tp_personas_en_servicio_activo_licencia_no_preavisada = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALSEMANTPOSYNOCOM").IDENUMERACION
            Dim tp_personas_en_servicio_activo_licencia_no_preavisada_no_puede_compensar = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.SALSEMANTNEGYNOCOM").IDENUMERACION

            ' The numbered codes are the mail types chosen by the month-6 and month-12 sign tests
            ' and by the simple rule for the other months.
            Dim ti = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.1").IDENUMERACION
            Dim tri = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.2").IDENUMERACION
            Dim tipp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.3").IDENUMERACION
            Dim trpp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.4").IDENUMERACION
            Dim trppnc = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.5").IDENUMERACION
            Dim trppinc = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.6").IDENUMERACION
            Dim trpsd = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.7").IDENUMERACION
            Dim trsdc = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.8").IDENUMERACION
            Dim trsicpp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.9").IDENUMERACION
            Dim trsicpnp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.10").IDENUMERACION
            Dim trsicnp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.11").IDENUMERACION
            Dim trsdf = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.12").IDENUMERACION
            Dim trp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.13").IDENUMERACION
            Dim trpyidlm = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.14").IDENUMERACION
            Dim tps = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.15").IDENUMERACION
            Dim tsdc = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.16").IDENUMERACION
            Dim tspsd = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.17").IDENUMERACION
            Dim tsicpp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.18").IDENUMERACION
            Dim tsicpnp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.19").IDENUMERACION
            Dim tspp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.20").IDENUMERACION
            Dim tsppycid = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.21").IDENUMERACION
            Dim tsppync = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.22").IDENUMERACION
            Dim tsppyncyp = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.23").IDENUMERACION
            Dim tstsdss = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.24").IDENUMERACION
            Dim tss = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.25").IDENUMERACION
            Dim tspssd = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.26").IDENUMERACION
            Dim tsppb = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.27").IDENUMERACION
            Dim tsppd = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.28").IDENUMERACION
            Dim tppdc = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.29").IDENUMERACION
            Dim tpdsd = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.30").IDENUMERACION
            Dim trpsny0 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.31").IDENUMERACION
            ' Despite its name, null0 is an ordinary enumeration id from the same table.
            Dim null0 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.32").IDENUMERACION
            Dim trpsdc = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.33").IDENUMERACION
            Dim trpsdc0 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.34").IDENUMERACION
            Dim trpsdcy0 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.35").IDENUMERACION
            Dim tsdsd = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPCOR.36").IDENUMERACION

            ' A record counts as part of the month only if it both starts and ends inside the
            ' window. If there is none, nothing else runs and the grid stays empty.
            If bd.HORASMES.Any(Function(x) x.FECHAINICIO >= fechaInicioMes And x.FECHAFIN <= fechaFinMes) Then
                ' The filter runs in the database. The ordering by name happens in memory after
                ' ToList, so the rows come out sorted by person.
                Dim horasMeses = bd.HORASMES.Where(Function(x) x.FECHAINICIO >= fechaInicioMes And x.FECHAFIN <= fechaFinMes).ToList.OrderBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE)

                ' The splash screen stays open for the whole loop. It is closed on success and in
                ' the Catch block.
                DXSplashScreen.Show(Of SplashScreenJalberen)(Windows.WindowStartupLocation.CenterScreen)

                ' Each record of the month gives exactly one row. A person with two records in the
                ' month would get two rows.
                For Each itm In horasMeses
                    ' Shows which person is being processed while the loop runs.
                    DXSplashScreen.SetState("Generando Saldos. " & itm.PERSONAS.APELLIDOSNOMBRE)
                    Dim envioCorreoSaldo As New EnvioCorreoSaldos
                    envioCorreoSaldo.ApellidosNombre = itm.PERSONAS.APELLIDOSNOMBRE  ' 12-03-2025

                    ' si el mes es Marzo debe sumarse a los meses enero y febrero
                    Dim saldoMes1 As Decimal? = itm.SALDOJORNADAHABITUAL_D + itm.DIASCOMPENSACION.Sum(Function(x) x.NUMEROHORAS_D)
                    ' The same sum is done for recoverable hours, using the recoverable part of
                    ' each compensation day.
                    Dim saldoMesHorasRecuperables1 As Decimal? = itm.SALDOHORARECUPERABLES + itm.DIASCOMPENSACION.Sum(Function(x) x.HORASPARASALDOARECUPERAR_D)

                    ' The totals of earlier months in the semester start at zero, so a person with
                    ' no earlier records gets only the current month.
                    Dim saldoMesANT As Double = 0
                    Dim saldoMesHorasRecuperablesANT As Double = 0

                    ' This stays Nothing unless the earlier months have compensation days.
                    Dim horasCompensacion As Decimal?
                    ' The earlier months are records for this person that start on or after the
                    ' semester start and end no later than the start of the selected month. For
                    ' March in the first half, January and February count and March does not.
                    If bd.HORASMES.Any(Function(x) x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAFIN <= fechaInicioMes And x.IDPERSONA = itm.PERSONAS.IDPERSONA) Then
                        ' The ordinary balances of those earlier months are summed first, without
                        ' compensation.
                        saldoMesANT = Convert.ToDouble(bd.HORASMES.Where(Function(x) x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAFIN <= fechaInicioMes And x.IDPERSONA = itm.PERSONAS.IDPERSONA).Sum(Function(x) x.SALDOJORNADAHABITUAL_D).Value)
                        ' If the earlier months have compensation days, the sum is done again with
                        ' their hours added in.
                        If bd.DIASCOMPENSACION.Any(Function(x) x.HORASMES.FECHAINICIO >= fechaInicioMesSemestre_1 And x.HORASMES.FECHAFIN <= fechaInicioMes And x.HORASMES.IDPERSONA = itm.PERSONAS.IDPERSONA) Then
                            horasCompensacion = bd.DIASCOMPENSACION.Where(Function(x) x.HORASMES.FECHAINICIO >= fechaInicioMesSemestre_1 And x.HORASMES.FECHAFIN <= fechaInicioMes And x.HORASMES.IDPERSONA = itm.PERSONAS.IDPERSONA).Sum(Function(x) x.NUMEROHORAS_D)
                            saldoMesANT = Convert.ToDouble((bd.HORASMES.Where(Function(x) x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAFIN <= fechaInicioMes And x.IDPERSONA = itm.PERSONAS.IDPERSONA).Sum(Function(x) x.SALDOJORNADAHABITUAL_D) + horasCompensacion).Value)
                        End If
                    End If

                    ' The semester balance is the earlier months plus the current month, built
                    ' from the sum read as ticks.
                    envioCorreoSaldo.SaldoSemestre = TimeSpan.FromTicks(saldoMesANT + saldoMes1)

                    ' Recoverable hours get the same treatment as the ordinary balance: earlier
                    ' months from the database, plus their compensation days if there are any.
                    Dim horasCompensacionRecuperables As Decimal?
                    If bd.HORASMES.Any(Function(x) x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAFIN <= fechaInicioMes And x.IDPERSONA = itm.PERSONAS.IDPERSONA) Then
                        saldoMesHorasRecuperablesANT = Convert.ToDouble(bd.HORASMES.Where(Function(x) x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAFIN <= fechaInicioMes And x.IDPERSONA = itm.PERSONAS.IDPERSONA).Sum(Function(x) x.SALDOHORARECUPERABLES).Value)
                        If bd.DIASCOMPENSACION.Any(Function(x) x.HORASMES.FECHAINICIO >= fechaInicioMesSemestre_1 And x.HORASMES.FECHAFIN <= fechaInicioMes And x.HORASMES.IDPERSONA = itm.PERSONAS.IDPERSONA) Then
                            horasCompensacionRecuperables = bd.DIASCOMPENSACION.Where(Function(x) x.HORASMES.FECHAINICIO >= fechaInicioMesSemestre_1 And x.HORASMES.FECHAFIN <= fechaInicioMes And x.HORASMES.IDPERSONA = itm.PERSONAS.IDPERSONA).Sum(Function(x) x.HORASPARASALDOARECUPERAR_D)
                            ' This likewise replaces the first recoverable sum and adds the
                            ' compensation part only once.
                            saldoMesHorasRecuperablesANT = Convert.ToDouble((bd.HORASMES.Where(Function(x) x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAFIN <= fechaInicioMes And x.IDPERSONA = itm.PERSONAS.IDPERSONA).Sum(Function(x) x.SALDOHORARECUPERABLES) + horasCompensacionRecuperables).Value)
                        End If
                    End If

                    ' A missing recoverable month total counts as zero. That keeps the semester
                    ' figure on the next line and the month figure below well defined.
                    If saldoMesHorasRecuperables1 Is Nothing Then saldoMesHorasRecuperables1 = 0D
                    envioCorreoSaldo.SaldoSemestreHorasRecuperables = TimeSpan.FromTicks(saldoMesHorasRecuperablesANT + saldoMesHorasRecuperables1)

                    ' The previous-semester balance starts at zero, and then up to two parts are
                    ' added from the previous-semester window.
                    envioCorreoSaldo.SaldoSemestreAnterior = TimeSpan.FromTicks(0)
                    ' The compensation part comes from the person's loaded records. The end test
                    ' is strict, so a record ending exactly on the upper bound is left out.
                    If itm.PERSONAS.HORASMES.SelectMany(Function(x) x.DIASCOMPENSACION).Any(Function(x) x.HORASMES.FECHAINICIO >= fechaFinMesSemestre_1 And x.HORASMES.FECHAFIN < fechaInicioMesSemestre_2) Then
                        ' The compensation hours are summed and converted to a whole number of
                        ' ticks.
                        envioCorreoSaldo.SaldoSemestreAnterior = TimeSpan.FromTicks(Convert.ToInt64(itm.PERSONAS.HORASMES.SelectMany(Function(x) x.DIASCOMPENSACION).Where(Function(x) x.HORASMES.FECHAINICIO >= fechaFinMesSemestre_1 And x.HORASMES.FECHAFIN < fechaInicioMesSemestre_2).Sum(Function(x) x.NUMEROHORAS_D).Value))
                    End If

                    ' The ordinary balances in the same window come straight from the database for
                    ' this person.
                    If bd.HORASMES.Any(Function(x) x.FECHAINICIO >= fechaFinMesSemestre_1 And x.FECHAFIN < fechaInicioMesSemestre_2 And x.IDPERSONA = itm.PERSONAS.IDPERSONA) Then
                        Dim saldoMesAnterior As TimeSpan = TimeSpan.FromTicks(Convert.ToInt64(bd.HORASMES.Where(Function(x) x.FECHAINICIO >= fechaFinMesSemestre_1 And x.FECHAFIN < fechaInicioMesSemestre_2 And x.IDPERSONA = itm.PERSONAS.IDPERSONA).Sum(Function(x) x.SALDOJORNADAHABITUAL_D).Value))
                        ' The ordinary part is added to the compensation part, so the previous
                        ' semester ends up as balance plus compensation.
                        envioCorreoSaldo.SaldoSemestreAnterior = envioCorreoSaldo.SaldoSemestreAnterior + saldoMesAnterior
                    End If

                    ' Recoverable hours of the previous semester are built the same way:
                    ' compensation recoverable hours plus stored recoverable balances.
                    envioCorreoSaldo.SaldoSemestreAnteriorHorasRecuperables = TimeSpan.FromTicks(0)
                    If itm.PERSONAS.HORASMES.SelectMany(Function(x) x.DIASCOMPENSACION).Any(Function(x) x.HORASMES.FECHAINICIO >= fechaFinMesSemestre_1 And x.HORASMES.FECHAFIN < fechaInicioMesSemestre_2) Then
                        envioCorreoSaldo.SaldoSemestreAnteriorHorasRecuperables = TimeSpan.FromTicks(Convert.ToInt64(itm.PERSONAS.HORASMES.SelectMany(Function(x) x.DIASCOMPENSACION).Where(Function(x) x.HORASMES.FECHAINICIO >= fechaFinMesSemestre_1 And x.HORASMES.FECHAFIN < fechaInicioMesSemestre_2).Sum(Function(x) x.HORASPARASALDOARECUPERAR_D).Value))
                    End If

                    If bd.HORASMES.Any(Function(x) x.FECHAINICIO >= fechaFinMesSemestre_1 And x.FECHAFIN < fechaInicioMesSemestre_2 And x.IDPERSONA = itm.PERSONAS.IDPERSONA) Then
                        Dim saldoMesAnteriorHorasRecuperables As TimeSpan = TimeSpan.FromTicks(Convert.ToInt64(bd.HORASMES.Where(Function(x) x.FECHAINICIO >= fechaFinMesSemestre_1 And x.FECHAFIN < fechaInicioMesSemestre_2 And x.IDPERSONA = itm.PERSONAS.IDPERSONA).Sum(Function(x) x.SALDOHORARECUPERABLES).Value))
                        envioCorreoSaldo.SaldoSemestreAnteriorHorasRecuperables = envioCorreoSaldo.SaldoSemestreAnteriorHorasRecuperables + saldoMesAnteriorHorasRecuperables
                    End If

                    ' For years after 2019, a snapshot saved on the first record of the current
                    ' semester replaces the computed previous-semester values if that record
                    ' exists. Otherwise the computed values from above are kept.
                    If anio > 2019 Then
                        If (mes >= 1) And (mes <= 6) Then
                            ' For first-half months the snapshot is read from the record with MES
                            ' = 1 that starts within one month of the semester start.
                            If itm.PERSONAS.HORASMES.Any(Function(x) x.MES = 1 And x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAINICIO < fechaInicioMesSemestre_1.AddMonths(1)) Then
                                Dim hm = itm.PERSONAS.HORASMES.First(Function(x) x.MES = 1 And x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAINICIO < fechaInicioMesSemestre_1.AddMonths(1))
                                ' A snapshot record with an empty field sets that figure to zero.
                                ' It does not fall back to the computed value.
                                If hm.SALDOSEMESTRE_D IsNot Nothing Then
                                    envioCorreoSaldo.SaldoSemestreAnterior = TimeSpan.FromTicks(Convert.ToInt64(hm.SALDOSEMESTRE_D.Value))
                                Else
                                    envioCorreoSaldo.SaldoSemestreAnterior = TimeSpan.FromTicks(0)
                                End If
                                If hm.SALDOSEMESTREHORASRECUP_D IsNot Nothing Then
                                    envioCorreoSaldo.SaldoSemestreAnteriorHorasRecuperables = TimeSpan.FromTicks(Convert.ToInt64(hm.SALDOSEMESTREHORASRECUP_D.Value))
                                Else
                                    envioCorreoSaldo.SaldoSemestreAnteriorHorasRecuperables = TimeSpan.FromTicks(0)
                                End If
                            End If
                        Else
                            ' For second-half months the snapshot is read from the record with MES
                            ' = 7 that starts within a month of 1 July.
                            If itm.PERSONAS.HORASMES.Any(Function(x) x.MES = 7 And x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAINICIO < fechaInicioMesSemestre_1.AddMonths(1)) Then
                                Dim hm = itm.PERSONAS.HORASMES.First(Function(x) x.MES = 7 And x.FECHAINICIO >= fechaInicioMesSemestre_1 And x.FECHAINICIO < fechaInicioMesSemestre_1.AddMonths(1))
                                If hm.SALDOSEMESTRE_D IsNot Nothing Then
                                    envioCorreoSaldo.SaldoSemestreAnterior = TimeSpan.FromTicks(Convert.ToInt64(hm.SALDOSEMESTRE_D.Value))
                                Else
                                    envioCorreoSaldo.SaldoSemestreAnterior = TimeSpan.FromTicks(0)
                                End If
                                If hm.SALDOSEMESTREHORASRECUP_D IsNot Nothing Then
                                    envioCorreoSaldo.SaldoSemestreAnteriorHorasRecuperables = TimeSpan.FromTicks(Convert.ToInt64(hm.SALDOSEMESTREHORASRECUP_D.Value))
                                Else
                                    envioCorreoSaldo.SaldoSemestreAnteriorHorasRecuperables = TimeSpan.FromTicks(0)
                                End If
                            End If
                        End If
                    End If
                    ' The month figures are stored as durations too. The stored decimal is read as
                    ' a tick count, so 36000000000 becomes one hour.
                    envioCorreoSaldo.SaldoMes = TimeSpan.FromTicks(Convert.ToInt64(saldoMes1.Value))
                    envioCorreoSaldo.SaldoMesHorasRecuperables = TimeSpan.FromTicks(Convert.ToInt64(saldoMesHorasRecuperables1.Value))
                    Dim correo As String = ""
                    Dim Glosa As String = ""

                    ' When the connection string contains one of two environment markers, every
                    ' mail goes to one fixed test mailbox and not to the person's address.
                    If bd.Connection.ConnectionString.Contains("192.168.41") Or bd.Connection.ConnectionString.Contains("servidorpruebas.example") Then
                        correo = "pruebas@correo.example"
                    Else
                        ' Otherwise the address read from the directory on the person record is
                        ' used.
                        correo = itm.PERSONAS.CORREOELECTRONICOLDAP
                    End If
                    ' A directory address that contains "@" and "." and differs from the stored
                    ' one replaces it on the person entity in memory.
                    If correo.Contains("@") And correo.Contains(".") And correo <> itm.PERSONAS.CORREOELECTRONICO Then
                        itm.PERSONAS.CORREOELECTRONICO = correo
                    Else
                        ' If the directory lookup failed, the error is noted and the stored
                        ' address is used, if there is one.
                        If correo = "** ERROR EN LA LECTURA LDAP **" Then
                            Glosa = "ERROR EN LA LECTURA LDAP"
                            If itm.PERSONAS.CORREOELECTRONICO IsNot Nothing Then
                                correo = itm.PERSONAS.CORREOELECTRONICO
                            End If
                        End If
                    End If
                    ' The check runs on the person's stored address after the update above. It
                    ' appends to any note already there, so the note can start with a comma.
                    If itm.PERSONAS.CORREOELECTRONICO Is Nothing OrElse Not itm.PERSONAS.CORREOELECTRONICO.Contains("@") OrElse Not itm.PERSONAS.CORREOELECTRONICO.Contains(".") Then
                        Glosa = Glosa & ", CORREO ELECTRÓNICO INVALIDO"
                    End If
                    ' The row keeps the address picked above, which may be the test mailbox or the
                    ' directory error text if no stored address exists.
                    envioCorreoSaldo.Correo = correo
                    '-- 12-03-2025
                    If (cbMes.EditValue >= 1) And (cbMes.EditValue <= 5) Or (cbMes.EditValue >= 7) And (cbMes.EditValue <= 11) Then
                        ' A negative previous-semester balance gives the type for a negative
                        ' carry-over, and zero or a positive balance gives the plain informative
                        ' type.
                        If envioCorreoSaldo.SaldoSemestreAnterior.Value.TotalMilliseconds < 0 Then
                            envioCorreoSaldo.TipoCorreo = tri
                        Else
                            envioCorreoSaldo.TipoCorreo = ti
                        End If
                    Else
                        ' The semester-closing months run through a chain of independent If
                        ' blocks. Nothing stops the chain, so when several blocks match, the last
                        ' one sets the type and amounts.
                        If cbMes.EditValue = 12 Or cbMes.EditValue = 6 Then
                            ' All four inputs are compared in milliseconds. "ant" is the previous
                            ' semester and "actual" is the current one, each split into ordinary
                            ' (ms) and recoverable (hr_ms) parts.
                            Dim ssant_ms = envioCorreoSaldo.SaldoSemestreAnterior.Value.TotalMilliseconds
                            Dim ssant_hr_ms = envioCorreoSaldo.SaldoSemestreAnteriorHorasRecuperables.Value.TotalMilliseconds
                            Dim ssactual_ms = envioCorreoSaldo.SaldoSemestre.Value.TotalMilliseconds
                            Dim ssactual_hr_ms = envioCorreoSaldo.SaldoSemestreHorasRecuperables.Value.TotalMilliseconds
                            ' The amount to deduct starts at zero. If no block below matches, the
                            ' mail type is left unset and so is the final balance.
                            envioCorreoSaldo.SaldoSemestreAdetraer = TimeSpan.FromMilliseconds(0)
                            ' Both semesters are positive or zero and there are no recoverable
                            ' hours, so the final balance is just the current semester.
                            If ssant_ms >= 0 And ssant_hr_ms = 0 And ssactual_ms >= 0 And ssactual_hr_ms = 0 Then
                                envioCorreoSaldo.TipoCorreo = tipp
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms)
                                ' Only for June 2020 the previous balance is added too, because
                                ' that year's window already overlaps the current semester.
                                If anio = 2020 And cbMes.EditValue = 6 Then  '-- 13/03/2025 se reciben 6 meses de la VACIF
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms + ssant_ms)
                                End If
                            End If
                            ' Previous positive, current negative, and their sum still zero or
                            ' positive. Outside June 2020 the mail type is the compensated one and
                            ' the final balance is zero. For example, 5 h + -3 h = 2 h still gives
                            ' zero.
                            If ssant_ms >= 0 And ssant_hr_ms = 0 And ssactual_ms < 0 And ssactual_hr_ms = 0 And ssant_ms + ssactual_ms >= 0 Then
                                '-- Considerado en todos los meses menos para el semestral del 2020, donde los 6 meses es la notificaicón 161 de la VACIF
                                If anio = 2020 And cbMes.EditValue = 6 Then   '-- 13/03/2025 se reciben 6 meses de la VACIF
                                    envioCorreoSaldo.TipoCorreo = tipp
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms)
                                Else
                                    envioCorreoSaldo.TipoCorreo = trpp
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(0)
                                End If
                            End If
                            ' Previous positive but not enough to cover the current deficit. The
                            ' final balance is the net deficit, so 2 h + -5 h gives -3 h.
                            If ssant_ms >= 0 And ssant_hr_ms = 0 And ssactual_ms < 0 And ssactual_hr_ms = 0 And ssant_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = trppnc
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms)
                            End If
                            ' Both ordinary balances are negative. Outside June 2020 the current
                            ' deficit stays as the final balance and the previous deficit becomes
                            ' the amount to deduct.
                            If ssant_ms < 0 And ssant_hr_ms = 0 And ssactual_ms < 0 And ssactual_hr_ms = 0 Then
                                '-- Considerado en todos los meses menos el semestral del  2020, donde los 6 meses es la notificaicón 161 de la VACIF
                                If anio = 2020 And cbMes.EditValue = 6 Then '-- 13/03/2025 se reciben 6 meses de la VACIF
                                    envioCorreoSaldo.TipoCorreo = trppnc
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms)
                                    envioCorreoSaldo.SaldoSemestreAdetraer = TimeSpan.FromMilliseconds(0)
                                Else
                                    envioCorreoSaldo.TipoCorreo = trppinc
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms)
                                    envioCorreoSaldo.SaldoSemestreAdetraer = TimeSpan.FromMilliseconds(ssant_ms)
                                End If
                            End If
                            ' A previous deficit that the current positive balance does not cover.
                            ' Outside June 2020 the final balance is zero and the whole net
                            ' deficit is deducted, so -5 h + 2 h deducts -3 h.
                            If ssant_ms < 0 And ssant_hr_ms = 0 And ssactual_ms >= 0 And ssactual_hr_ms = 0 And ssant_ms + ssactual_ms < 0 Then
                                '-- Considerado en todos los meses menos el semestral del  2020, donde los 6 meses es la notificaicón 161 de la VACIF
                                If anio = 2020 And cbMes.EditValue = 6 Then '-- 13/03/2025 se reciben 6 meses de la VACIF
                                    envioCorreoSaldo.TipoCorreo = trppnc
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms)
                                    envioCorreoSaldo.SaldoSemestreAdetraer = TimeSpan.FromMilliseconds(0)
                                Else
                                    envioCorreoSaldo.TipoCorreo = trpsd
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(0)
                                    envioCorreoSaldo.SaldoSemestreAdetraer = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms)
                                End If
                                If Not (anio = 2020 And cbMes.EditValue = 6) Then envioCorreoSaldo.SaldoSemestreAdetraer = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms)
                            End If
                            ' A previous deficit that the current surplus covers. The net surplus
                            ' becomes the final balance, so -2 h + 5 h gives 3 h.
                            If ssant_ms < 0 And ssant_hr_ms = 0 And ssactual_ms >= 0 And ssactual_hr_ms = 0 And ssant_ms + ssactual_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = trsdc
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms)
                            End If
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms = 0 Then
                                envioCorreoSaldo.TipoCorreo = trsicpp
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms)
                            End If
                            ' Example: previous 5 h, previous recoverable -8 h, current 4 h. Then
                            ' 5 - 8 = -3 h is below zero, the total is 1 h, this block matches and
                            ' the final balance is 1 h.
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms = 0 And ssant_ms + ssant_hr_ms < 0 And ssant_ms + ssactual_ms + ssant_hr_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = trsicpnp
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms + ssant_hr_ms)
                            End If
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms = 0 And ssant_ms + ssactual_ms + ssant_hr_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = trsicnp
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms + ssant_hr_ms)
                            End If
                            ' A negative current balance that the previous surplus still covers
                            ' after the recoverable hours are taken off gives a final balance of
                            ' zero.
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms < 0 And ssactual_hr_ms = 0 And ssant_ms + ssactual_ms + ssant_hr_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = trsdf
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(0)
                            End If
                            ' The same mix with a negative total keeps that total as the final
                            ' balance.
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms < 0 And ssactual_hr_ms = 0 And ssant_ms + ssactual_ms + ssant_hr_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = trp
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms + ssant_hr_ms)
                            End If
                            ' Both previous parts are negative and the total is still negative.
                            ' The final balance keeps the current surplus plus the previous
                            ' recoverable hours, and the previous ordinary deficit is deducted
                            ' separately.
                            If ssant_ms < 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms = 0 And ssant_ms + ssactual_ms + ssant_hr_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = trpyidlm
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms + ssant_hr_ms)
                                envioCorreoSaldo.SaldoSemestreAdetraer = TimeSpan.FromMilliseconds(ssant_ms)
                            End If
                            ' When the current surplus covers both previous deficits, the whole
                            ' sum is the final balance.
                            If ssant_ms < 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms = 0 And ssant_ms + ssactual_ms + ssant_hr_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = tps
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms + ssant_hr_ms + ssant_ms)
                            End If
                            ' From here on the current semester has negative recoverable hours. In
                            ' this block the previous surplus covers them, so the final balance is
                            ' the current ordinary balance.
                            If ssant_ms >= 0 And ssant_hr_ms = 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssactual_hr_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = tspsd
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms)
                                If anio = 2020 And cbMes.EditValue = 6 Then '-- 13/03/2025 se reciben 6 meses de la VACIF
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms + ssant_ms + ssactual_hr_ms)
                                End If
                            End If
                            If ssant_ms >= 0 And ssant_hr_ms = 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssactual_hr_ms < 0 And ssant_ms + ssactual_hr_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = tsicpp
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            If ssant_ms >= 0 And ssant_hr_ms = 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssactual_hr_ms < 0 And ssant_ms + ssactual_hr_ms + ssactual_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = tsicpnp
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            ' Both current parts are negative and the previous surplus does not
                            ' cover them, so the total deficit is reported.
                            If ssant_ms >= 0 And ssant_hr_ms = 0 And ssactual_ms < 0 And ssactual_hr_ms < 0 And ssant_ms + ssactual_hr_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = tspp
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            ' The strict > 0 test leaves out the case where the previous surplus
                            ' exactly cancels the recoverable hours. That case falls to the
                            ' earlier blocks.
                            If ssant_ms >= 0 And ssant_hr_ms = 0 And ssactual_ms < 0 And ssactual_hr_ms < 0 And ssant_ms + ssactual_hr_ms > 0 And ssant_ms + ssactual_hr_ms + ssactual_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = tsppycid
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(0)
                            End If
                            ' The previous deficit is not carried into the final balance here
                            ' except in June 2020. Only the two current parts are added.
                            If ssant_ms < 0 And ssant_hr_ms = 0 And ssactual_ms < 0 And ssactual_hr_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = tsppync
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_hr_ms + ssactual_ms)
                                If anio = 2020 And cbMes.EditValue = 6 Then '-- 13/03/2025
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms + ssant_ms + ssactual_hr_ms)
                                End If
                            End If
                            ' The final balance shows only the current recoverable deficit, apart
                            ' from June 2020.
                            If ssant_ms < 0 And ssant_hr_ms = 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = tsppyncyp
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_hr_ms)
                                If anio = 2020 And cbMes.EditValue = 6 Then '-- 13/03/2025 se reciben 6 meses de la VACIF
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms + ssant_ms + ssactual_hr_ms)
                                End If
                            End If
                            If ssant_ms < 0 And ssant_hr_ms = 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssactual_ms >= 0 And ssant_ms + ssactual_ms + ssactual_hr_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = tstsdss
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms + ssactual_hr_ms)
                            End If
                            If ssant_ms < 0 And ssant_hr_ms = 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssactual_ms + ssactual_hr_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = tss
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms + ssactual_hr_ms)
                            End If
                            ' All four parts are present here. If the previous surplus covers both
                            ' recoverable parts, the current ordinary balance goes through
                            ' unchanged.
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms >= 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = tspssd
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssactual_ms)
                            End If
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms >= 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = tsppb
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms >= 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = tsppd
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms < 0 And ssant_ms + ssant_hr_ms + ssactual_ms >= 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = tppdc
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms < 0 And ssant_ms + ssant_hr_ms + ssactual_ms >= 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = tpdsd
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms < 0 And ssant_ms + ssant_hr_ms + ssactual_ms < 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = trpsny0
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            ' The strict > 0 tests mean that a total of exactly zero does not give
                            ' this zero-balance type.
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms < 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms > 0 And ssant_ms + ssant_hr_ms + ssactual_ms + ssactual_hr_ms > 0 Then
                                envioCorreoSaldo.TipoCorreo = null0
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(0)
                            End If
                            ' The previous net balance covers the current ordinary deficit but not
                            ' the recoverable hours as well, so the negative total is reported.
                            If ssant_ms >= 0 And ssant_hr_ms < 0 And ssactual_ms < 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms >= 0 And ssant_ms + ssant_hr_ms + ssactual_ms >= 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = trpsdc
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            ' All four parts are negative, so the total is always negative and is
                            ' reported as it is.
                            If ssant_ms < 0 And ssant_hr_ms < 0 And ssactual_ms < 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = trpsdc0
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            ' The current surplus covers the previous ordinary deficit and the
                            ' whole total is zero or positive.
                            If ssant_ms < 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssactual_ms >= 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms >= 0 Then
                                envioCorreoSaldo.TipoCorreo = trpsdcy0
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms)
                            End If
                            ' Example: previous -2 h, previous recoverable -1 h, current 1 h,
                            ' current recoverable -1 h gives a total of -3 h.
                            If ssant_ms < 0 And ssant_hr_ms < 0 And ssactual_ms >= 0 And ssactual_hr_ms < 0 And ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms < 0 Then
                                envioCorreoSaldo.TipoCorreo = tsdsd
                                envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_ms + ssant_hr_ms + ssactual_hr_ms + ssactual_ms)
                                ' In the example above -2 h + 1 h is below zero. The final balance
                                ' becomes -2 h, the recoverable hours only, and the -1 h ordinary
                                ' deficit is deducted.
                                If ssant_ms + ssactual_ms < 0 Then
                                    envioCorreoSaldo.SaldoSemestreFinal = TimeSpan.FromMilliseconds(ssant_hr_ms + ssactual_hr_ms)
                                    envioCorreoSaldo.SaldoSemestreAdetraer = TimeSpan.FromMilliseconds(ssant_ms + ssactual_ms)
                                End If

                            End If
                        Else
                            ' For a month value outside 1 to 12, only the current semester totals
                            ' decide. A negative ordinary balance picks its type first.
                            If envioCorreoSaldo.SaldoSemestre.Value.TotalMilliseconds < 0 Then
                                envioCorreoSaldo.TipoCorreo = tp_personas_en_servicio_activo_licencia_no_preavisada_no_puede_compensar
                            Else
                                ' Otherwise the type depends on whether the recoverable hours push
                                ' the semester total below zero.
                                If envioCorreoSaldo.SaldoSemestre.Value.TotalMilliseconds + envioCorreoSaldo.SaldoSemestreHorasRecuperables.Value.TotalMilliseconds < 0 Then
                                    envioCorreoSaldo.TipoCorreo = tp_personas_en_servicio_activo_licencia_no_preavisada
                                Else
                                    envioCorreoSaldo.TipoCorreo = tp_personas_en_servicio_activo_licencia_preavisada
                                End If
                            End If
                        End If
                    End If

                    ' The record and person ids go with each row so that later steps can tie a row
                    ' back to its data.
                    envioCorreoSaldo.Idhorasmes = itm.IDHORAMES
                    envioCorreoSaldo.Idpersona = itm.PERSONAS.IDPERSONA
                    ' The row is added only after its type and amounts are set, so every record in
                    ' the month ends up in the list.
                    lista.Add(envioCorreoSaldo)
                Next

                ' The splash screen is closed before the grid is bound, and the whole list is
                ' shown at once.
                DXSplashScreen.Close()
                gc.ItemsSource = lista
            End If
        Catch ex As Exception
            ' An exception can happen before the splash screen opens, so it is closed only if it
            ' is active.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ' The exception message is the only feedback. Rows built before the failure are
            ' dropped, because the list is never bound.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub


End Class
