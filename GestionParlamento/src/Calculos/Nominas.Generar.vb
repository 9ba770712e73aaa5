Imports System.ComponentModel
Imports bdParlamento
Imports norbeno.Datos
Imports zendaVex

Namespace Calculos
Partial Public Class Nominas
    Implements IVentanaProgreso

#Region "Generar Nóminas"

    ''' <summary>
    ''' Concepts whose lines RehacerNominaIt may prorate or remove: all but the two IT concepts
    ''' (PREECOITACOM, PREPORDIRREENIT). Filled at the start of each run. Kept in EstadoCalculoNominas:
    ''' a Shared field here would make Mono lay out this class, whose interface names WPF types.
    ''' </summary>
    Private Shared ReadOnly Property IDsNoIt As List(Of Integer?)
        Get
            ' The list is replaced, not added to, at the start of each GenerarNominas run, so it
            ' holds the concepts of the latest run; before any run it is the empty list the field
            ' starts with.
            Return EstadoCalculoNominas.IDsNoIt
        End Get
    End Property

    ''' <summary>
    ''' Builds the payslip of each person of ListaPersonas for the payroll idNomina and returns the
    ''' headers. Per person: earlier unaccumulated payslip of the payroll removed, lines from the
    ''' job-post concepts of the month (prorated to a 30-day month, extra-pay concepts only in
    ''' extra-pay payrolls), pay in kind of loans, incidences, SILTRA periods of sick leave,
    ''' maternity, direct payment, unpaid leave and strikes, IT rebuild, grouping, activity periods
    ''' for the uncovered days, solidarity bands, the worker's contribution and IRPF lines, and the
    ''' header totals. Saved per person when GuardarEnBD. With Worker Nothing nothing is reported.
    ''' </summary>
    Public Shared Function GenerarNominas(ByVal Worker As BackgroundWorker, idNomina As Integer, ListaPersonas As List(Of Integer), bd As BBDD, GuardarEnBD As Boolean,
                                          GeneraObservaciones As Boolean, PersonalEnBaja As Boolean) As List(Of NOMINATRABAJADORCABECERA)
        ' Headers are added in the order of ListaPersonas, and a person skipped for having an
        ' accumulated payslip gets no entry, so the result can be shorter than the input list.
        Dim Generadas As New List(Of NOMINATRABAJADORCABECERA)
        Try
            ' Every entity read, added or deleted below lives in this one context, and SaveChanges
            ' is called once per person, so the persons before a failure stay saved when
            ' GuardarEnBD is set.
            Dim bdp As parlamentoEntities = bdParlamento.Utilidades.NuevaConexion(bd, NivelLogs.NINGUNO, "", "")
            ' Enumerations and general concepts are read into memory once, so ValorEnumeracion,
            ' IdEnumeracion, GrupoFuncionario and the concept lookups for each person search these
            ' lists instead of querying again.
            Dim lstEnumeraciones As List(Of ENUMERACIONES) = bdp.ENUMERACIONES.ToList
            Dim conceptos As List(Of CONCEPTOSGENERALES) = bdp.CONCEPTOSGENERALES.ToList
            ' First throws when the payroll id does not exist; the catch at the end rethrows it
            ' wrapped with the same message.
            Dim nomina As bdParlamento.NOMINAS = bdp.NOMINAS.First(Function(x) x.IDNOMINAS = idNomina)
            ' The accumulated check applies only when saving, so an accumulated payroll can still
            ' be calculated in memory.
            If GuardarEnBD AndAlso nomina.ENUMERACIONES IsNot Nothing AndAlso nomina.ENUMERACIONES.CODIGO = "SITNOM.ACUMULADA" Then
                Throw New Exception("La nómina " & nomina.DESCRIPCION & " está acumulada")
            End If
            ' ValorEnumeracion returns 0 when the code is missing, and each later use of Tmiss or
            ' Tmxss tests for a value above 0, so a missing value turns that floor or ceiling off.
            Dim Tmiss As Double = ValorEnumeracion(lstEnumeraciones, "NOM.TMISS")
            Dim Tmxss As Double = ValorEnumeracion(lstEnumeraciones, "NOM.TMXSS")
            ' IdEnumeracion returns 0 for a missing code; EsEnfermedadComun then treats no leave
            ' as common illness.
            Dim idEnfermedad As Integer = IdEnumeracion(lstEnumeraciones, "TIPENF.EC")
            Dim idAccidente As Integer = IdEnumeracion(lstEnumeraciones, "TIPENF.AT")
            Dim idAccidenteNoLaboral As Integer = IdEnumeracion(lstEnumeraciones, "TIPENF.ANL")
            ' Set before the person loop because EsEnfermedadComun reads it while the helpers run;
            ' being Shared, it holds the value of the latest run in the process.
            EstadoCalculoNominas.IdTipoEnfermedadComun = idEnfermedad
            ' The names are compared exactly, so the two IT concepts are left out only under those
            ' exact names; the ids are converted to Integer? so they compare directly with the
            ' nullable concept ids on the lines.
            EstadoCalculoNominas.IDsNoIt = conceptos.Where(Function(x) x.NOMBRE <> "PREECOITACOM" AndAlso x.NOMBRE <> "PREPORDIRREENIT").Select(Function(x) CType(x.IDCONCEPTOSGENERALES, Integer?)).ToList
            ' Inclusive count of the payroll's days, for example 1 to 31 March gives 31 and a
            ' 29-day February gives 29; it caps accident days in EnfermedadMes and goes to
            ' RehacerNominaIt.
            Dim diasNaturales As Integer = CInt((nomina.FECHAFIN.Value - nomina.FECHAINICIO.Value).TotalDays + 1)

            Dim contador As Integer = 0
            For Each idPersona In ListaPersonas
                ' Cancellation is checked once per person, before any work on them; the
                ' PROCESO_CANCELADO message is recognised in the catch so no error is reported,
                ' and persons already saved stay saved.
                If Worker IsNot Nothing AndAlso Worker.CancellationPending Then Throw New Exception("PROCESO_CANCELADO")
                contador += 1
                Dim per As PERSONAS = bdp.PERSONAS.First(Function(x) x.IDPERSONA = idPersona)
                ' The overall percentage comes from the person's position in the list; the last
                ' argument is the detail progress, 0 here and 100 once the person is finished.
                If Worker IsNot Nothing Then Informa(Worker, contador, ListaPersonas.Count, "Generando Nómina " & nomina.DESCRIPCION & " de " & per.APELLIDOSNOMBRE, 0)

                ' When saving, an accumulated payslip is closed (the person is skipped) and any other
                ' earlier payslip of this payroll is replaced; a calculation in memory leaves them alone.
                If GuardarEnBD Then
                    ' Deputy settlement payslips are excluded, so they are neither checked for
                    ' accumulation nor deleted.
                    Dim anteriores = bdp.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDPERSONA = idPersona AndAlso x.IDNOMINA = idNomina AndAlso Not x.ESLIQUIDACIONDIPUTADO).ToList
                    If anteriores.Any(Function(x) x.ACUMULADA) Then Continue For
                    For Each anterior In anteriores
                        EliminaNominaTrabajador(bdp, anterior)
                    Next
                End If

                ' NuevaCabecera adds the header to the context at once, so it is tracked even when
                ' GuardarEnBD is False; only the SaveChanges further down writes it.
                Dim nc As NOMINATRABAJADORCABECERA = NuevaCabecera(bdp, per, nomina)
                ' The rate is 0 when the person has no current IRPF situation or it has no rate;
                ' it is passed to every earnings line added below.
                Dim irpf As Double = If(per.SITUACIONACTUALIRPF Is Nothing, 0, CDbl(If(per.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR, 0)))
                Dim grupo As String = GrupoFuncionario(lstEnumeraciones, per)

                ' Lines of the job-post concepts, one set per stretch of the month.
                Dim puestosMes As PuestosDeTrabajoEnUnMes = PuestosTrabajoMes(per.PUESTOSTRABAJO.ToList, nomina, per)
                ' With no stretches the whole payroll period is used and GrupoTarifa stays empty,
                ' so AñadePeriodoTramoSiltra falls back to the tariff group of the person's
                ' latest-starting post.
                Dim FechaIniPuesto As Date = nomina.FECHAINICIO.Value
                Dim FechaFinPuesto As Date = nomina.FECHAFIN.Value
                Dim GrupoTarifa As String = ""
                Dim diasPuestos As Double = 0
                ' The span runs from the earliest stretch start to the latest stretch end, and the
                ' tariff group comes from the last stretch in list order.
                If puestosMes.puestos.Count > 0 Then
                    FechaIniPuesto = puestosMes.puestos.Min(Function(x) x.FechaInicio)
                    FechaFinPuesto = puestosMes.puestos.Max(Function(x) x.FechaFin)
                    GrupoTarifa = puestosMes.puestos.Last.GrupoTarifa
                End If
                For Each tramo In puestosMes.puestos
                    Dim puesto As PUESTOSTRABAJO = per.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = tramo.idPuesto)
                    ' For example, a stretch of 31 days ending on 31 March gives 30, and one from
                    ' 15 to 28 February gives 14 + 2 = 16.
                    Dim dias As Double = DiasNormalizados(tramo, nomina)
                    diasPuestos += dias
                    Dim factorExtra As Double = 1
                    ' The factor is worked out for each stretch of an extra-pay payroll, but the
                    ' extra concepts below use it only on the post's first stretch.
                    If nomina.PAGAEXTRA Then factorExtra = FactorPagaExtraPuesto(bdp, nc, per, nomina, puesto, GeneraObservaciones, PersonalEnBaja)
                    For Each cps In puesto.CONCEPTOSPUESTOSDETRABAJO.ToList
                        ' If(..., False) turns a comparison with a null concept id into False, so
                        ' a job-post concept with no general concept finds nothing and is skipped.
                        Dim cg As CONCEPTOSGENERALES = conceptos.FirstOrDefault(Function(x) If(x.IDCONCEPTOSGENERALES = cps.IDCONCEPTOGENERAL, False))
                        If cg Is Nothing Then Continue For
                        Dim cantidad As Double = dias
                        ' The monthly amount prorated on a 30-day month, for example 1500 over 30
                        ' days gives 1500 and over 15 days gives 750.
                        Dim importe As Double = CDbl(If(cps.IMPORTE, 0)) / 30 * dias
                        If cps.EXTRA Then
                            ' Extra-pay concepts are paid only in extra-pay payrolls, once a post (on its first
                            ' stretch), by the factor, which already weighs the semester's reductions.
                            If Not nomina.PAGAEXTRA OrElse tramo IsNot puestosMes.puestos.First(Function(t) t.idPuesto = tramo.idPuesto) Then Continue For
                            ' For example, an IMPORTE of 1200 with a factor of 0.5 gives one unit
                            ' of 600.
                            cantidad = 1
                            importe = CDbl(If(cps.IMPORTE, 0)) * factorExtra
                        End If
                        ' Lines with no amount are not added, which includes extra concepts whose
                        ' factor came out as 0.
                        If importe = 0 Then Continue For
                        Dim descripcion As String = If(String.IsNullOrWhiteSpace(cps.DESCRIPCION), cg.DESCRIPCION, cps.DESCRIPCION)
                        ' Extra concepts pass 1 as the reduced-hours factor, so they are not
                        ' reduced by it again, while the part-time factor always comes from the
                        ' stretch.
                        AñadeLineaNominaTrabajadorNew(nc, per, descripcion, AplicacionPresupuestaria(cg, per, grupo, cps.CONCEPTOAPLPRES, cps.APLICACIONPRESUPUESTARIA), cantidad, importe,
                                                      cg.RETRIBUCIONES, cg.COTIZAIRPF, cg.COTIZASEGURIDADSOCIAL, puesto.IDPUESTOSTRABAJO, cps.IDCONCEPTOSPUESTOSDETRABAJO, tramo.idTipoPersona,
                                                      cg, If(cg.ORDEN, 0), True, irpf, If(cps.EXTRA, 1, tramo.PorRedJor), tramo.PorRedTra, False, False, tramo.FechaInicio, tramo.FechaFin)
                    Next
                Next

                ' Pay in kind (loan interest) and the loan instalment of the month.
                For Each amortizacion In per.PRESTAMOS.SelectMany(Function(x) x.AMORTIZACIONESPRESTAMOS).Where(Function(x) If(x.AÑO = nomina.AÑO AndAlso x.MES = nomina.MES, False)).ToList
                    ' Pay in kind is added only for a positive amount and when the person has a
                    ' current IRPF situation.
                    If If(amortizacion.IMPORTEPAGOESPECIE, 0) > 0 AndAlso per.SITUACIONACTUALIRPF IsNot Nothing Then
                        AñadeNominaTrabajadorPagoEspecie(nc, per, "PRESTAMOS", CDbl(amortizacion.IMPORTEPAGOESPECIE), True, 1)
                    End If
                    ' The loan concept is the first general concept whose description contains
                    ' PRESTAMOS; with none, no instalment line is added but the pay in kind still
                    ' is.
                    Dim cgPrestamo = conceptos.FirstOrDefault(Function(x) x.DESCRIPCION IsNot Nothing AndAlso x.DESCRIPCION.Contains("PRESTAMOS"))
                    If cgPrestamo IsNot Nothing AndAlso If(amortizacion.CANTIDADAMORTIZADA, 0) > 0 Then
                        ' The instalment goes in with quantity 1, not as earnings, with post id 0
                        ' and the person's own type rather than a stretch's.
                        AñadeLineaNominaTrabajadorNew(nc, per, cgPrestamo.DESCRIPCION, AplicacionPresupuestaria(cgPrestamo, per, grupo, Nothing, Nothing), 1, CDbl(amortizacion.CANTIDADAMORTIZADA),
                                                      False, cgPrestamo.COTIZAIRPF, cgPrestamo.COTIZASEGURIDADSOCIAL, 0, 0, CInt(If(per.IDTIPO, 0)), cgPrestamo, If(cgPrestamo.ORDEN, 0), False, irpf, 1, 1, False, False, nomina.FECHAINICIO, nomina.FECHAFIN)
                    End If
                Next

                ' Incidences: earnings, then deductions.
                Dim periodosAntes = nc.PERIODOSSILTRA.ToList
                ' Earnings incidences are applied before deductions, both receiving the number of
                ' stretches of the month.
                LeeAplicaIncidencia(conceptos, nc, per, nomina, grupo, "R", Tmiss, Tmxss, puestosMes.puestos.Count, bdp, GrupoTarifa)
                LeeAplicaIncidencia(conceptos, nc, per, nomina, grupo, "D", Tmiss, Tmxss, puestosMes.puestos.Count, bdp, GrupoTarifa)
                QuitaDesligados(bdp, nc.PERIODOSSILTRA, periodosAntes)

                ' Monthly contribution base: what the month pays subject to Social Security, plus the
                ' extra-pay proration and the pay in kind.
                Dim basemes As Double = Math.Round(CDbl(nc.TOTALSEGURIDADSOCIAL + nc.PRORRATAPAGAEXTRA + nc.TOTALSEGURIDADSOCIALPAGOENESPECIE), 2, MidpointRounding.AwayFromZero)
                ' TOTALSEGURIDADSOCIAL keeps this base only until the header totals, where it is
                ' overwritten with the worker's contribution, so the base is kept here.
                nc.TOTALSEGURIDADSOCIALCONCEPTO = basemes
                nc.BASESEGURIDADSOCIAL100X100 = basemes

                ' Leave periods of the month.
                Dim enfermedades As EnfermedadPeriodos = EnfermedadMes(idEnfermedad, idAccidente, idAccidenteNoLaboral, per, nomina, basemes, FechaIniPuesto, FechaFinPuesto, diasNaturales, nc, Tmiss, Tmxss, bdp, GrupoTarifa)
                Dim maternidades As MaternidadesPeriodos = MaternidadMes(per, nomina, basemes, FechaIniPuesto, FechaFinPuesto, nc, Tmiss, Tmxss, bdp, GrupoTarifa)
                Dim pagosDirectos As PagoDirectoSeguridadSocial = PagoDirectoMes(per, nomina, basemes, FechaIniPuesto, FechaFinPuesto, nc, Tmiss, Tmxss, bdp, GrupoTarifa)
                Dim permisos As PermisosSinRetribuirPeriodos = PermisosSinRetribuirMes(bdp, per, nomina, basemes, FechaIniPuesto, FechaFinPuesto, nc, Tmiss, Tmxss, GrupoTarifa)
                Dim huelgas As PeriodosHuelgas = HuelgaMes(bdp, per, nomina, basemes, FechaIniPuesto, FechaFinPuesto, nc, Tmiss, Tmxss, GrupoTarifa)

                ' EnfermedadMes leaves DiasAccidente at 0 on sick-leave rows and fills it on
                ' accident rows, which is how the rows are told apart here.
                Dim enfermos = enfermedades.enfermedad.Where(Function(x) x.DiasAccidente = 0).ToList
                Dim accidentes = enfermedades.enfermedad.Where(Function(x) x.DiasAccidente > 0).ToList
                nc.DIASENFERMOS = enfermos.Sum(Function(x) x.Dias)
                nc.DIASENFERMEDADAL60 = enfermos.Sum(Function(x) x.Dias60)
                nc.DIASENFERMEDADAL75 = enfermos.Sum(Function(x) x.Dias75)
                ' Each row is rounded before summing, as the amounts passed to the SILTRA periods
                ' are, for example 5 days at 37.5 gives 187.5.
                nc.BASEENFERMEDADAL60 = enfermos.Sum(Function(x) Math.Round(x.Dias60 * x.Importe60, 2, MidpointRounding.AwayFromZero))
                nc.BASEENFERMEDADAL75 = enfermos.Sum(Function(x) Math.Round(x.Dias75 * x.Importe75, 2, MidpointRounding.AwayFromZero))
                nc.DIASACCIDENTES = accidentes.Sum(Function(x) x.DiasAccidente)
                ' The accident base uses the real days without salary, not DiasAccidente, which
                ' also holds the days prorated to 30.
                nc.BASEACCIDENTES = accidentes.Sum(Function(x) Math.Round(x.DiasSinSalario * x.Importe75Accidente, 2, MidpointRounding.AwayFromZero))
                nc.DIASMATERNIDAD = maternidades.maternidad.Sum(Function(x) x.DiasPeriodoMaternidadnormalizada30)
                nc.TOTALMATERNIDADPATERNIDAD = maternidades.maternidad.Sum(Function(x) x.BaseMaternidad)
                nc.DIASBASEPAGODIRECTO = pagosDirectos.PagoDirecto.Sum(Function(x) x.DiasPeriodoPagosDirectosnormalizada30)
                nc.BASEPAGODIRECTO = pagosDirectos.PagoDirecto.Sum(Function(x) x.BasePagoDirecto)
                nc.DIASPERMISOSSINRETRIBUIR = permisos.permisosinretribuir.Sum(Function(x) x.DiasPeriodoPermisosSinRetribuir)
                nc.TOTALPERMISOSINRETRIBUIR = permisos.permisosinretribuir.Sum(Function(x) x.BasePeriodoPermisosSinRetribuir)
                Dim diasHuelga As Integer = huelgas.Huelgas.Sum(Function(x) x.DiasHuelga)
                ' For example, 30 post days less 10 sick days and 5 unpaid days gives 15; the
                ' result never goes below 0.
                nc.DIASEFECTIVOS = Math.Max(0, CDbl(diasPuestos - nc.DIASENFERMOS - nc.DIASACCIDENTES - nc.DIASMATERNIDAD - nc.DIASBASEPAGODIRECTO - nc.DIASPERMISOSSINRETRIBUIR - diasHuelga))

                ' Sick pay: complement and direct-payment lines.
                If enfermedades.enfermedad.Count > 0 OrElse pagosDirectos.PagoDirecto.Count > 0 Then
                    Dim lineasAntes = PreparaLineas(bdp, nc)
                    ' The direct payments are passed as a summed base and a summed number of days
                    ' normalised to 30.
                    RehacerNominaIt(bdp, nc, conceptos, diasNaturales, per, nomina, enfermedades, puestosMes.puestos.Count,
                                    pagosDirectos.PagoDirecto.Sum(Function(x) x.BasePagoDirecto), CInt(pagosDirectos.PagoDirecto.Sum(Function(x) x.DiasPeriodoPagosDirectosnormalizada30)))
                    QuitaDesligados(bdp, nc.NOMINATRABAJADORLINEA, lineasAntes)
                End If

                ' Lines of one concept, rate and budget item are merged.
                Dim lineasAgrupar = PreparaLineas(bdp, nc)
                AgrupaNominaTrabajadorLinea(nc, per, conceptos, bdp, FechaIniPuesto, FechaFinPuesto, CInt(nc.DIASPERMISOSSINRETRIBUIR), diasHuelga)
                QuitaDesligados(bdp, nc.NOMINATRABAJADORLINEA, lineasAgrupar)

                ' Activity periods for the days of each stretch no other period covers. AñadePeriodoTramoSiltra
                ' prorates a month's base (30 days) to a period's days: the month pays basemes for diasPuestos days.
                For Each tramo In puestosMes.puestos
                    ' For example, a base of 1000 for 15 post days becomes 2000 as a 30-day base,
                    ' which AñadePeriodoTramoSiltra prorates back to 1000 over those 15 days.
                    CompletaPeriodosActividad(per, nc, nomina, tramo, If(diasPuestos > 0, basemes / diasPuestos * 30, basemes), Tmiss, Tmxss, bdp, GrupoTarifa)
                Next

                ' Solidarity contribution on what exceeds the maximum base (from 2025).
                Dim cotizacionSolidaria As Double = 0
                ' With Tmxss at 0 or a base within it, no solidarity bands are added and the share
                ' stays 0.
                If nomina.AÑO >= 2025 AndAlso Tmxss > 0 AndAlso basemes > Tmxss Then
                    cotizacionSolidaria = AñadeTramosSolidaridad(bdp, nc, per, basemes, Tmxss, CInt(nomina.AÑO))
                End If
                ' A period is recalculated only when each of its bands found its band type; this
                ' comes after the solidarity bands so they are included.
                For Each periodo In nc.PERIODOSSILTRA.ToList
                    If periodo.TRAMOSSILTRA.All(Function(x) x.TIPOSTRAMOS IsNot Nothing) Then RecalculaAcumuladoPeriodoSiltra(bdp, periodo)
                Next

                ' Worker's contribution and IRPF withholding.
                Dim cotizacion As Double = AñadeLineaCotizacion(nc, per, grupo, conceptos, basemes, Tmiss, Tmxss, cotizacionSolidaria, If(puestosMes.puestos.Count > 0, diasPuestos, 30))
                ' The contribution line carries no PORCENTAJEIRPF, so it stays out of the IRPF
                ' groups.
                Dim retencion As Double = AñadeLineasIRPF(nc, grupo, conceptos)

                ' Header totals.
                ' Lines from incidences and groupings carry person type 0: the header keeps the person's.
                If If(nc.IDTIPOPERSONA, 0) = 0 Then nc.IDTIPOPERSONA = per.IDTIPO
                ' Only lines whose concept is subject to IRPF count, and deduction lines add 0
                ' since their TOTALRETRIBUCIONES is 0.
                nc.TOTALHABERES = Math.Round(nc.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES IsNot Nothing AndAlso x.CONCEPTOSGENERALES.COTIZAIRPF).Sum(Function(x) CDbl(x.TOTALRETRIBUCIONES)), 2, MidpointRounding.AwayFromZero)
                nc.TOTALIRPF = retencion
                ' From here on TOTALSEGURIDADSOCIAL holds the worker's contribution, not the base
                ' it held before the leave calculations.
                nc.TOTALSEGURIDADSOCIAL = cotizacion
                nc.TOTALDEVENGADO = Math.Round(nc.NOMINATRABAJADORLINEA.Sum(Function(x) CDbl(x.TOTALRETRIBUCIONES)), 2, MidpointRounding.AwayFromZero)
                nc.TOTALDEDUCCIONES = Math.Round(nc.NOMINATRABAJADORLINEA.Sum(Function(x) CDbl(x.TOTALDEDUCCIONES)), 2, MidpointRounding.AwayFromZero)
                ' For example, 2500 accrued less 400 deducted gives 2100.
                nc.TOTALLIQUIDO = nc.TOTALDEVENGADO - nc.TOTALDEDUCCIONES
                Generadas.Add(nc)

                If GuardarEnBD Then
                    ' Decimals are rounded before each save, because each person is saved on their
                    ' own.
                    AjustaDecimales(bdp)
                    bdp.SaveChanges()
                    ' The complementary-payroll step runs only after the save and only for
                    ' payrolls of type TIPONOM.C.
                    If nomina.ENUMERACIONES1 IsNot Nothing AndAlso nomina.ENUMERACIONES1.CODIGO = "TIPONOM.C" Then Generatramoscomple(bdp, nc)
                End If
                If Worker IsNot Nothing Then Informa(Worker, contador, ListaPersonas.Count, "Generando Nómina " & nomina.DESCRIPCION & " de " & per.APELLIDOSNOMBRE, 100)
            Next
            Return Generadas
        Catch ex As Exception
            ' A cancellation is not reported as an error but is still rethrown, with the same
            ' message so a caller can recognise it.
            If ex.Message <> "PROCESO_CANCELADO" AndAlso Worker IsNot Nothing Then
                Worker.ReportProgress(0, New TareaProgreso With {.Tipo = TiposTareaProgresoEnum.ErrorProceso, .Descripcion = ex.Message & "  " & ex.StackTrace})
            End If
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    ''' <summary>Rounds the decimals of the rows to save to the 4 places the columns keep (unit prices
    ''' such as 1700 / 30): MariaDB would round them with a warning, which MySql.Data 6.9 cannot read.</summary>
    Private Shared Sub AjustaDecimales(bdp As parlamentoEntities)
        ' DetectChanges first, so entities whose properties were set without notification show up
        ' as Added or Modified.
        bdp.DetectChanges()
        For Each entrada In bdp.ObjectStateManager.GetObjectStateEntries(System.Data.Entity.EntityState.Added Or System.Data.Entity.EntityState.Modified)
            If entrada.IsRelationship OrElse entrada.Entity Is Nothing Then Continue For
            ' Only writable Decimal? properties are checked, so non-nullable Decimal columns are
            ' left as they are.
            For Each propiedad In entrada.Entity.GetType.GetProperties.Where(Function(x) x.PropertyType Is GetType(Decimal?) AndAlso x.CanWrite)
                Dim valor = CType(propiedad.GetValue(entrada.Entity, Nothing), Decimal?)
                ' For example, 1700 / 30 stored as 56.666666... becomes 56.6667; values that
                ' already fit in 4 places are not written again.
                If valor.HasValue AndAlso Math.Round(valor.Value, 4) <> valor.Value Then propiedad.SetValue(entrada.Entity, CType(Math.Round(valor.Value, 4, MidpointRounding.AwayFromZero), Decimal?), Nothing)
            Next
        Next
    End Sub

    Private Shared Sub Informa(Worker As BackgroundWorker, contador As Integer, total As Integer, descripcion As String, progreso As Integer)
        ' For example, the 3rd person of 12 gives 25; Math.Max keeps an empty list from dividing
        ' by 0.
        Worker.ReportProgress(CInt(contador * 100 / Math.Max(1, total)), New TareaProgreso With {.id = contador, .Progreso = progreso, .Tipo = TiposTareaProgresoEnum.Proceso, .Descripcion = descripcion, .FechaInicio = Now})
    End Sub

    Private Shared Function ValorEnumeracion(lista As List(Of ENUMERACIONES), codigo As String) As Double
        ' Only the stored code is trimmed; the code searched for has to match it exactly.
        Dim e = lista.FirstOrDefault(Function(x) x.CODIGO IsNot Nothing AndAlso x.CODIGO.Trim = codigo)
        ' A missing enumeration and an empty VALORNUMERICO1 both give 0.
        Return If(e Is Nothing, 0, CDbl(If(e.VALORNUMERICO1, 0)))
    End Function

    Private Shared Function IdEnumeracion(lista As List(Of ENUMERACIONES), codigo As String) As Integer
        Dim e = lista.FirstOrDefault(Function(x) x.CODIGO IsNot Nothing AndAlso x.CODIGO.Trim = codigo)
        Return If(e Is Nothing, 0, e.IDENUMERACION)
    End Function

    ''' <summary>Official's group (enumeration description, e.g. "A1"); "A1" when the person has none
    ''' or the concepts carry no budget column for it.</summary>
    Private Shared Function GrupoFuncionario(lista As List(Of ENUMERACIONES), per As PERSONAS) As String
        ' If(..., False) turns a comparison with a person who has no group into False, so that
        ' person gets "A1".
        Dim e = lista.FirstOrDefault(Function(x) If(x.IDENUMERACION = per.IDGRUPOFUNCIONARIO, False))
        Dim grupo As String = If(e Is Nothing OrElse e.DESCRIPCION Is Nothing, "A1", e.DESCRIPCION.Trim)
        ' The group is kept only when the concepts have a matching column, for example "C2" needs
        ' APLICACIONPRESUPUESTARIAFUNCIONARIOC2; otherwise "A1" is used.
        If GetType(CONCEPTOSGENERALES).GetProperty("APLICACIONPRESUPUESTARIAFUNCIONARIO" & grupo) Is Nothing Then grupo = "A1"
        Return grupo
    End Function

    ''' <summary>Budget item of a line: the job-post concept's own when it has one, else the general
    ''' concept's by person type (99 eventual, 100 senior posts, 25 labour, others by group), as
    ''' LeeAplicaIncidencia does.</summary>
    Private Shared Function AplicacionPresupuestaria(cg As CONCEPTOSGENERALES, per As PERSONAS, grupo As String, conceptoPuesto As String, aplicacionPuesto As String) As String
        Dim apres As String
        If Not String.IsNullOrWhiteSpace(aplicacionPuesto) Then
            apres = conceptoPuesto & "." & aplicacionPuesto
        Else
            ' The column is read by reflection, and GrupoFuncionario has already checked that it
            ' exists; the person-type cases below then replace this value.
            apres = cg.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & CStr(cg.GetType.GetProperty("APLICACIONPRESUPUESTARIAFUNCIONARIO" & grupo).GetValue(cg, Nothing))
            Select Case CInt(If(per.IDTIPO, 0))
                Case 99 : apres = cg.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & cg.APLICACIONPRESUPUESTARIAEVENTUAL
                Case 100 : apres = cg.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & cg.APLICACIONPRESUPUESTARIAALTOSCARGOS
                Case 25 : apres = cg.CONCEPTOAPLICACIONPRESUPUESTARIA & "." & cg.APLICACIONPRESUPUESTARIALABORAL
            End Select
        End If
        ' An empty concept part leaves a leading dot, for example ".123" becomes "123".
        If apres.Trim.StartsWith(".") Then apres = apres.Trim.Substring(1)
        Return apres
    End Function

    ''' <summary>Days of a stretch on a 30-day month: a stretch ending on the last day of the period
    ''' gets 30 minus that day added (31 → -1, 28 February → +2); 0 to 30.</summary>
    Private Shared Function DiasNormalizados(tramo As PuestoDeTrabajo, nomina As bdParlamento.NOMINAS) As Double
        Dim dias As Double = tramo.diasPuesto
        ' Only a stretch ending on the payroll's last day is topped up or cut to 30; earlier
        ' stretches keep their own days.
        If tramo.FechaFin.Date = nomina.FECHAFIN.Value.Date Then dias += 30 - nomina.FECHAFIN.Value.Day
        Return Math.Max(0, Math.Min(30, dias))
    End Function

    Private Shared Function NuevaCabecera(bdp As parlamentoEntities, per As PERSONAS, nomina As bdParlamento.NOMINAS) As NOMINATRABAJADORCABECERA
        Dim nc As New NOMINATRABAJADORCABECERA
        ' The header is added to the context before its fields are set, so everything attached to
        ' it afterwards is tracked with it.
        bdp.NOMINATRABAJADORCABECERA.AddObject(nc)
        nc.NOMINAS = nomina
        ' IDNOMINA and IDNOMINAS are both set to the payroll id.
        nc.IDNOMINA = nomina.IDNOMINAS
        nc.IDNOMINAS = nomina.IDNOMINAS
        nc.PERSONAS = per
        nc.IDPERSONA = per.IDPERSONA
        nc.FECHA = Now
        nc.MESNOMINA = nomina.MES
        nc.AÑONOMINA = nomina.AÑO
        nc.IDTIPO = nomina.IDTIPO
        nc.IDTIPOPERSONA = per.IDTIPO
        nc.PERSONALTIPOPERSONA = per.TIPOPERSONALDESCRIPCION
        nc.IDGRUPOFUNCIONARIO = per.IDGRUPOFUNCIONARIO
        nc.NIVEL = per.NIVEL
        nc.PLURIEMPLEO = per.PLURIEMPLEO
        nc.NUMEROPLURIEMPLEO = per.NUMEROPLURIEMPLEO
        nc.IDSINDICATO1 = per.IDSINDICATO1
        nc.IDSINDICATO2 = per.IDSINDICATO2
        nc.IDMUTUA = per.IDMUTUA
        nc.ESLIQUIDACIONDIPUTADO = False
        nc.ACUMULADA = False
        ' The totals start at 0 rather than Nothing, because nullable arithmetic with Nothing
        ' gives Nothing and the sums in GenerarNominas would be lost.
        nc.TOTALIRPF = 0 : nc.TOTALSEGURIDADSOCIAL = 0 : nc.OTRASDEDUCCIONES = 0 : nc.TOTALPAGOESPECIE = 0
        nc.TOTALSEGURIDADSOCIALPAGOENESPECIE = 0 : nc.PRORRATAPAGAEXTRA = 0 : nc.PRORRATAPRODUCTIVIDAD = 0
        nc.DIASENFERMOS = 0 : nc.DIASACCIDENTES = 0 : nc.DIASMATERNIDAD = 0 : nc.DIASBASEPAGODIRECTO = 0 : nc.DIASEFECTIVOS = 0
        nc.DIASFALTA = 0 : nc.DIASPERMISOSSINRETRIBUIR = 0 : nc.DIASENFERMEDADAL60 = 0 : nc.DIASENFERMEDADAL75 = 0
        nc.BASEENFERMEDADAL60 = 0 : nc.BASEENFERMEDADAL75 = 0 : nc.BASEACCIDENTES = 0 : nc.BASEPAGODIRECTO = 0
        nc.TOTALMATERNIDADPATERNIDAD = 0 : nc.TOTALPERMISOSINRETRIBUIR = 0 : nc.TOTALEPIGRAFE126 = 0
        Return nc
    End Function

    ''' <summary>Deletes a payslip with its lines, breakdowns, pay in kind and SILTRA periods; its
    ''' incidences are released.</summary>
    Friend Shared Sub EliminaNominaTrabajador(bdp As parlamentoEntities, nc As NOMINATRABAJADORCABECERA)
        ' Incidences are only unlinked from the header, not deleted, so a later run can apply them
        ' again.
        For Each incidencia In nc.INCIDENCIAS.ToList
            incidencia.IDNOMINACABECERA = Nothing
            nc.INCIDENCIAS.Remove(incidencia)
        Next
        For Each linea In nc.NOMINATRABAJADORLINEA.ToList
            ' Breakdowns are deleted before their line, bands before their period and the header
            ' last; ToList copies each collection so deleting does not change the one being looped
            ' over.
            For Each desglose In linea.NOMINATRABAJADORLINEADESGLOSE.ToList : bdp.DeleteObject(desglose) : Next
            bdp.DeleteObject(linea)
        Next
        For Each especie In nc.NOMINATRABAJADORPAGOESPECIE.ToList : bdp.DeleteObject(especie) : Next
        For Each periodo In nc.PERIODOSSILTRA.ToList
            For Each tramo In periodo.TRAMOSSILTRA.ToList : bdp.DeleteObject(tramo) : Next
            bdp.DeleteObject(periodo)
        Next
        bdp.DeleteObject(nc)
    End Sub

    ''' <summary>Attaches every line to the context before a helper detaches some; returns them.</summary>
    Private Shared Function PreparaLineas(bdp As parlamentoEntities, nc As NOMINATRABAJADORCABECERA) As List(Of NOMINATRABAJADORLINEA)
        bdp.DetectChanges()
        Return nc.NOMINATRABAJADORLINEA.ToList
    End Function

    ''' <summary>Takes out of a collection the objects of 'antes' that a helper detached from the
    ''' context, so they are neither saved nor totalled.</summary>
    Private Shared Sub QuitaDesligados(Of T)(bdp As parlamentoEntities, coleccion As ICollection(Of T), antes As List(Of T))
        Dim entrada As System.Data.Entity.Core.Objects.ObjectStateEntry = Nothing
        ' TryGetObjectStateEntry returns False for an object the context no longer tracks; only
        ' those still in the collection are removed.
        For Each o In antes
            If Not bdp.ObjectStateManager.TryGetObjectStateEntry(o, entrada) AndAlso coleccion.Contains(o) Then coleccion.Remove(o)
        Next
    End Sub

    ''' <summary>Extra-pay factor of a job post for the semester the payroll pays (1 December - 31 May
    ''' up to June, 1 June - 30 November after), by the share of the semester the person held the
    ''' post, then by CalculaFactorPagaExtra (reductions, unpaid leave, maternity, strikes).</summary>
    Private Shared Function FactorPagaExtraPuesto(bdp As parlamentoEntities, nc As NOMINATRABAJADORCABECERA, per As PERSONAS, nomina As bdParlamento.NOMINAS, puesto As PUESTOSTRABAJO,
                                                  GeneraObs As Boolean, PersonalEnBaja As Boolean) As Double
        ' The year comes from the payroll start, for example a June 2024 payroll covers 1 December
        ' 2023 to 31 May 2024, 183 days with a leap February.
        Dim anno As Integer = nomina.FECHAINICIO.Value.Year
        Dim inicio As Date = If(nomina.MES <= 6, New Date(anno - 1, 12, 1), New Date(anno, 6, 1))
        Dim fin As Date = If(nomina.MES <= 6, New Date(anno, 5, 31), New Date(anno, 11, 30))
        Dim diasSemestre As Double = (fin - inicio).TotalDays + 1
        Dim desde As Date = inicio
        Dim hasta As Date = fin
        ' The later of the post's start and the person's start date, and the earlier of the two
        ' ends, limit the span within the semester.
        If puesto.FECHAINICIO.HasValue AndAlso puesto.FECHAINICIO.Value > desde Then desde = puesto.FECHAINICIO.Value
        If per.FECHAALTA.HasValue AndAlso per.FECHAALTA.Value > desde Then desde = per.FECHAALTA.Value
        If puesto.FECHAFIN.HasValue AndAlso puesto.FECHAFIN.Value < hasta Then hasta = puesto.FECHAFIN.Value
        If per.FECHABAJA.HasValue AndAlso per.FECHABAJA.Value < hasta Then hasta = per.FECHABAJA.Value
        ' A post that does not overlap the semester gets factor 0, and CalculaFactorPagaExtra is
        ' not called.
        If hasta < desde Then Return 0
        ' For example, 1 March to 31 May 2024 gives 92 / 183, about 0.503.
        Dim factor As Double = ((hasta - desde).TotalDays + 1) / diasSemestre
        ' The result is taken as a Double array, and only its first element is returned.
        Dim info As Double() = CType(CalculaFactorPagaExtra(bdp, nc, per, nomina, factor, desde, hasta, 0, 0, GeneraObs, PersonalEnBaja, puesto), Double())
        Return info(0)
    End Function

    ''' <summary>ACTI periods (RJOR when the stretch has reduced hours) for the runs of days of a
    ''' stretch that no period of the payslip covers yet.</summary>
    Private Shared Sub CompletaPeriodosActividad(per As PERSONAS, nc As NOMINATRABAJADORCABECERA, nomina As bdParlamento.NOMINAS, tramo As PuestoDeTrabajo, basemes As Double,
                                                 Tmiss As Double, Tmxss As Double, bdp As parlamentoEntities, GrupoTarifa As String)
        ' Covered ranges are read once per call from periods that have both dates; periods without
        ' a date do not cover any day.
        Dim cubiertos = nc.PERIODOSSILTRA.Where(Function(x) x.FECHAINICIO.HasValue AndAlso x.FECHAFIN.HasValue).Select(Function(x) New With {.Ini = x.FECHAINICIO.Value.Date, .Fin = x.FECHAFIN.Value.Date}).ToList
        Dim dia As Date = tramo.FechaInicio.Date
        Dim inicioHueco As Date? = Nothing
        ' The loop goes one day past the stretch end, and that day is never free, so a gap
        ' reaching the end is still closed and added.
        While dia <= tramo.FechaFin.Date.AddDays(1)
            Dim libre As Boolean = dia <= tramo.FechaFin.Date AndAlso Not cubiertos.Any(Function(c) c.Ini <= dia AndAlso c.Fin >= dia)
            If libre AndAlso Not inicioHueco.HasValue Then inicioHueco = dia
            If Not libre AndAlso inicioHueco.HasValue Then
                Dim finHueco As Date = dia.AddDays(-1)
                Dim dias As Double = (finHueco - inicioHueco.Value).TotalDays + 1
                ' For example, a gap from the 20th to the 31st gives 12 - 1 = 11, and the 20th to
                ' 28 February gives 9 + 2 = 11.
                If finHueco = nomina.FECHAFIN.Value.Date Then dias += 30 - finHueco.Day
                dias = Math.Max(0, Math.Min(30, dias))
                ' PorRedJor is a fraction, for example 0.5 is passed as a 50% reduction on an RJOR
                ' period; a full-time stretch gets ACTI at 100.
                If tramo.PorRedJor < 1 Then
                    AñadePeriodoTramoSiltra(per, inicioHueco, finHueco, dias, "RJOR", basemes, 0, tramo.PorRedJor * 100, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, 0, bdp, nomina, GrupoTarifa)
                Else
                    AñadePeriodoTramoSiltra(per, inicioHueco, finHueco, dias, "ACTI", basemes, 0, 100, nomina.FECHAINICIO, nomina.FECHAFIN, nc, Tmiss, Tmxss, 0, 0, bdp, nomina, GrupoTarifa)
                End If
                inicioHueco = Nothing
            End If
            dia = dia.AddDays(1)
        End While
    End Sub

    ''' <summary>Bands 497, 498 and 499 (CaltramosComAdiSol) on the first activity period; returns the
    ''' worker's share.</summary>
    Private Shared Function AñadeTramosSolidaridad(bdp As parlamentoEntities, nc As NOMINATRABAJADORCABECERA, per As PERSONAS, basemes As Double, tope As Double, anno As Integer) As Double
        Dim bandas As TramConAdiSol = CaltramosComAdiSol(bdp, nc, per, basemes, tope, anno)
        ' With no bands, nothing is set on the header and the worker's share is 0.
        If bandas Is Nothing Then Return 0
        ' The earliest activity or reduced-hours period takes the bands; with none, the rates are
        ' still set and the share still returned, but no band is added.
        Dim periodo = nc.PERIODOSSILTRA.OrderBy(Function(x) x.FECHAINICIO).FirstOrDefault(Function(x) x.TIPOPERIODOSTRAMOS IsNot Nothing AndAlso (x.TIPOPERIODOSTRAMOS.CODIGO = "TIPPERTRAM.ACTI" OrElse x.TIPOPERIODOSTRAMOS.CODIGO = "TIPPERTRAM.RJOR"))
        Dim datos = {New With {.Codigo = "497", .Base = bandas.BasePritra, .PorEmp = bandas.PorEmpPritra, .PorTra = bandas.PorTraPritra, .ImpEmp = bandas.ImpEmpPritra, .ImpTra = bandas.ImpTraPritra},
                     New With {.Codigo = "498", .Base = bandas.BaseSegtra, .PorEmp = bandas.PorEmpSegtra, .PorTra = bandas.PorTraSegtra, .ImpEmp = bandas.ImpEmpSegtra, .ImpTra = bandas.ImpTraSegtra},
                     New With {.Codigo = "499", .Base = bandas.BaseTertra, .PorEmp = bandas.PorEmpTertra, .PorTra = bandas.PorTraTertra, .ImpEmp = bandas.ImpEmpTertra, .ImpTra = bandas.ImpTraTertra}}
        ' The rates are set even for bands whose base is 0.
        nc.CONCEPTO497PORCENTAJETRABAJADOR = bandas.PorTraPritra
        nc.CONCEPTO498PORCENTAJETRABAJADOR = bandas.PorTraSegtra
        nc.CONCEPTO499PORCENTAJETRABAJADOR = bandas.PorTraTertra
        Dim trabajador As Double = 0
        ' A band with no base is skipped entirely, so its worker amount is not added to the share
        ' either.
        For Each d In datos.Where(Function(x) x.Base > 0)
            trabajador += d.ImpTra
            Dim codigo As String = d.Codigo
            ' The code is copied to a local so the query captures a plain string instead of the
            ' loop variable.
            Dim tipo As TIPOSTRAMOS = bdp.TIPOSTRAMOS.FirstOrDefault(Function(x) x.CODIGO = codigo)
            If periodo Is Nothing OrElse tipo Is Nothing Then Continue For
            periodo.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.IDTIPOTRAMO = tipo.IDTIPOTRAMOS, .TIPOSTRAMOS = tipo, .IMPORTE = d.Base, .PORCENTAJEEMPRESA = d.PorEmp, .PORCENTAJETRABAJADOR = d.PorTra,
                                                                 .IMPORTEEMPRESA = d.ImpEmp, .IMPORTETRABAJADOR = d.ImpTra, .IMPORTEGLOBAL = d.ImpEmp + d.ImpTra})
        Next
        Return trabajador
    End Function

    ''' <summary>Worker's contribution line "COTIZACION SEGURIDAD SOCIAL" (concept CSS): IMPORTE the
    ''' base (the month's base within the minimum and maximum bases for the Dias of the month the
    ''' person is at work, as the SILTRA periods prorate them), CANTIDAD the contract's
    ''' common-contingencies worker rate; plus the solidarity share. Returns the total deducted.</summary>
    Private Shared Function AñadeLineaCotizacion(nc As NOMINATRABAJADORCABECERA, per As PERSONAS, grupo As String, conceptos As List(Of CONCEPTOSGENERALES), basemes As Double,
                                                 Tmiss As Double, Tmxss As Double, solidaria As Double, Dias As Double) As Double
        ' For example, a base of 5000 with a ceiling of 4720.50 gives 4720.50 over 30 days and
        ' 2360.25 over 15.
        Dim baseCot As Double = basemes
        If Tmxss > 0 Then baseCot = Math.Min(baseCot, Math.Round(Tmxss / 30 * Dias, 2, MidpointRounding.AwayFromZero))
        ' The floor applies only to a positive base, so a base of 0 stays 0 and no contribution
        ' line is added.
        If Tmiss > 0 AndAlso baseCot > 0 Then baseCot = Math.Max(baseCot, Math.Round(Tmiss / 30 * Dias, 2, MidpointRounding.AwayFromZero))
        ' The rate is a percentage and is 0 when the person has no contract.
        Dim porcentaje As Double = If(per.CONTRATOS Is Nothing, 0, CDbl(If(per.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJETRABAJADOR, 0)))
        ' For example, 2000 at 5% gives 100.
        Dim cuota As Double = Math.Round(baseCot * porcentaje / 100, 2, MidpointRounding.AwayFromZero)
        Dim cg = conceptos.FirstOrDefault(Function(x) x.NOMBRE = "CSS")
        ' No line is added for a contribution of 0; when no CSS concept is found, the line is
        ' added without a concept.
        If cuota > 0 Then AñadeLineaDeduccion(nc, grupo, cg, "COTIZACION SEGURIDAD SOCIAL", baseCot, porcentaje, cuota)
        ' The solidarity line has the share as IMPORTE and 1 as CANTIDAD.
        If solidaria > 0 Then AñadeLineaDeduccion(nc, grupo, cg, "COTIZACION ADICIONAL SOLIDARIDAD", solidaria, 1, Math.Round(solidaria, 2, MidpointRounding.AwayFromZero))
        Return Math.Round(cuota + solidaria, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>One IRPF line per withholding rate ("IRPF 15%", concept IRPF): IMPORTE the earnings
    ''' subject to IRPF at that rate, CANTIDAD the rate. Returns the total withheld.</summary>
    Private Shared Function AñadeLineasIRPF(nc As NOMINATRABAJADORCABECERA, grupo As String, conceptos As List(Of CONCEPTOSGENERALES)) As Double
        Dim cg = conceptos.FirstOrDefault(Function(x) x.NOMBRE = "IRPF")
        ' Lines without a concept, not subject to IRPF or with no rate are left out, and the rest
        ' are grouped by rate.
        Dim grupos = nc.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES IsNot Nothing AndAlso x.CONCEPTOSGENERALES.COTIZAIRPF AndAlso If(x.PORCENTAJEIRPF, 0) > 0) _
                                             .GroupBy(Function(x) CDbl(x.PORCENTAJEIRPF)).ToList
        Dim total As Double = 0
        For Each g In grupos.OrderBy(Function(x) x.Key)
            ' The base is earnings less deductions of that rate's lines, for example 2000 - 50 =
            ' 1950 at 15% gives 292.5.
            Dim base As Double = Math.Round(g.Sum(Function(x) CDbl(x.TOTALRETRIBUCIONES - x.TOTALDEDUCCIONES)), 2, MidpointRounding.AwayFromZero)
            If base <= 0 Then Continue For
            Dim cuota As Double = Math.Round(base * g.Key / 100, 2, MidpointRounding.AwayFromZero)
            ' The rate is shown with at most two decimals, such as "IRPF 12.5%"; the new line is
            ' added after the groups were built, so it does not join them.
            AñadeLineaDeduccion(nc, grupo, cg, "IRPF " & g.Key.ToString("0.##") & "%", base, g.Key, cuota).PORCENTAJEIRPF = g.Key
            total += cuota
        Next
        Return total
    End Function

    Private Shared Function AñadeLineaDeduccion(nc As NOMINATRABAJADORCABECERA, grupo As String, cg As CONCEPTOSGENERALES, descripcion As String, base As Double, porcentaje As Double, cuota As Double) As NOMINATRABAJADORLINEA
        ' Without a concept the line keeps order 999; the post id is 0 and the dates are the
        ' payroll's.
        Dim nl As New NOMINATRABAJADORLINEA With {.DESCRIPCIONCONCEPTO = descripcion, .IMPORTE = base, .CANTIDAD = porcentaje, .TOTALDEDUCCIONES = cuota, .TOTALRETRIBUCIONES = 0,
                                                  .IMPORTEMODIFICADO = base, .CANTIDADMODIFICADA = porcentaje, .TOTALDEDUCCIONESMODIFICADA = cuota, .TOTALRETRIBUCIONESMODIFICADA = 0,
                                                  .REDUCCIONJORNADA = 1, .TRABAJOATIEMPOPARCIAL = 1, .IDTIPOPERSONA = nc.IDTIPOPERSONA, .ORDEN = 999, .IDPUESTOTRABAJO = 0,
                                                  .FECHAINICIOCONCEPTO = nc.NOMINAS.FECHAINICIO, .FECHAFINCONCEPTO = nc.NOMINAS.FECHAFIN}
        If cg IsNot Nothing Then
            nl.CONCEPTOSGENERALES = cg
            nl.IDCONCEPTOGENERAL = cg.IDCONCEPTOSGENERALES
            nl.IDCONCEPTOSGENERALES = cg.IDCONCEPTOSGENERALES
            nl.ORDEN = cg.ORDEN
            ' The budget item follows the same person-type rules as the earnings lines.
            nl.APLICACIONPRESUPUESTARIA = AplicacionPresupuestaria(cg, nc.PERSONAS, grupo, Nothing, Nothing)
        End If
        nc.NOMINATRABAJADORLINEA.Add(nl)
        Return nl
    End Function

    ''' <summary>A leave stretch past the days the employer pays in full (it has 60% or 75% days).</summary>
    Private Shared Function SoloMayores(e As enfermedades) As Boolean
        Return e.Dias60 + e.Dias75 > 0
    End Function

    Private Shared Function EsEnfermedadComun(e As bdParlamento.ENFERMEDADES) As Boolean
        ' Without a common-illness type no leave matches; If(..., False) turns a null leave type
        ' into False.
        Return EstadoCalculoNominas.IdTipoEnfermedadComun <> 0 AndAlso If(e.TIPOENFERMEDADESID = EstadoCalculoNominas.IdTipoEnfermedadComun, False)
    End Function

#End Region

#Region "Funciones de generación de Periodos"

    ''' <summary>
    ''' Adds to nc one SILTRA period of the given type (enumeration TIPPERTRAM.&lt;type&gt;) with its
    ''' bands, as liquidaciones.AñadePeriodoTramoSiltra does (same band ids). Activity bases are
    ''' prorated to the days (month counted as at most 30) and kept within the minimum and maximum
    ''' bases; sick-leave periods carry the days without salary and their 60% amount for IRPF.
    ''' </summary>
    Private Shared Sub AñadePeriodoTramoSiltra(per As PERSONAS, FechaInicio As Date?, FechaFin As Date?, Dias As Double, TipoDePeriodoSiltra As String, Base As Double, BasePD As Double,
                                               ReduccionDeJornada As Double, FechaIniNom As Date?, FechaFinNom As Date?, nc As NOMINATRABAJADORCABECERA, Tmiss As Double, Tmxss As Double,
                                               DiasSinSalario As Double, Importe60 As Double, Bd As parlamentoEntities, nomina As bdParlamento.NOMINAS, GrupoTarifa As String)
        Try
            Dim p As New PERIODOSSILTRA
            ' The payroll's days, capped at 30, are the divisor of the proration; for example 1 to
            ' 31 March gives 30 and a 28-day February gives 28.
            Dim DiasMes As Double = Math.Min(30, (FechaFinNom.Value - FechaIniNom.Value).TotalDays + 1)
            ' When the type code is not an enumeration, the period is still added, with no type.
            Dim tipo As ENUMERACIONES = Bd.ENUMERACIONES.FirstOrDefault(Function(x) x.CODIGO = "TIPPERTRAM." & TipoDePeriodoSiltra)
            p.FECHAINICIO = FechaInicio
            p.FECHAFIN = FechaFin
            p.DIAS = Dias
            ' The economic activity code is fixed for every period.
            p.CNAE = "8411"
            p.IDCONTRATO = per.IDCONTRATO
            p.IDCUENTACOTIZACIONPATRONAL = per.IDCUENTACOTIZACIONPATRONAL
            Dim grupo As Integer
            ' An empty or non-numeric group fails TryParse and leaves the tariff group to the
            ' latest-starting post below.
            If Integer.TryParse(GrupoTarifa, grupo) Then p.GRUPOTARIFA = grupo
            ' The post with the latest start is taken whatever the payroll's month.
            Dim ultimoPuesto = per.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).LastOrDefault
            If ultimoPuesto IsNot Nothing Then
                p.OCUPACION = ultimoPuesto.EPIGRAFE
                If Not p.GRUPOTARIFA.HasValue Then p.GRUPOTARIFA = ultimoPuesto.GRUPOTARIFA
            End If
            Dim liquidacion = Bd.ENUMERACIONES.FirstOrDefault(Function(x) x.CODIGO = "TIPLIQ.L00")
            If liquidacion IsNot Nothing Then p.IDTIPOLIQUIDACION = liquidacion.IDENUMERACION
            p.REDUCCIONJORNADA = ReduccionDeJornada
            If tipo IsNot Nothing Then
                p.TIPOPERIODOSTRAMOS = tipo
                p.IDTIPOPERIODOTRAMO = tipo.IDENUMERACION
            End If
            ' For example, 9 days without salary at a 60% daily amount of 30 give 270; nothing is
            ' set unless both are positive.
            If DiasSinSalario > 0 AndAlso Importe60 > 0 Then
                p.NUMERODIASIRPF = CInt(DiasSinSalario)
                p.IMPORTEIRPF = Math.Round(DiasSinSalario * Importe60, 2, MidpointRounding.AwayFromZero)
            End If
            ' The period is attached to the header before its bands are added.
            nc.PERIODOSSILTRA.Add(p)

            ' For example, a base of 2000 over 30 days for 15 days gives 1000.
            Dim proporcional As Double = Math.Round(Base / DiasMes * Dias, 2, MidpointRounding.AwayFromZero)
            If ReduccionDeJornada <> 100 Then
                ' Only the base without the productivity proration and the pay in kind is reduced,
                ' for example a base of 2000 with neither, over 15 of 30 days at 50 gives 500.
                proporcional = Math.Round((Base - CDbl(nc.PRORRATAPRODUCTIVIDAD) - CDbl(nc.TOTALSEGURIDADSOCIALPAGOENESPECIE)) / DiasMes * Dias * ReduccionDeJornada / 100 +
                                          CDbl(nc.PRORRATAPRODUCTIVIDAD) / DiasMes * Dias + CDbl(nc.TOTALSEGURIDADSOCIALPAGOENESPECIE) / DiasMes * Dias, 2, MidpointRounding.AwayFromZero)
            End If
            Dim baseActividad As Double = proporcional
            ' The same floor and ceiling as the contribution line, prorated to the period's days.
            If Tmxss > 0 Then baseActividad = Math.Min(baseActividad, Math.Round(Tmxss / 30 * Dias, 2, MidpointRounding.AwayFromZero))
            If Tmiss > 0 AndAlso baseActividad > 0 Then baseActividad = Math.Max(baseActividad, Math.Round(Tmiss / 30 * Dias, 2, MidpointRounding.AwayFromZero))
            ' Seven hours a day at the reduction, for example 15 days at 50 gives 52.5, rounded to
            ' 53.
            Dim horas As Double = Math.Round(Math.Min(DiasMes, Dias) * 7 * (ReduccionDeJornada / 100), 0, MidpointRounding.AwayFromZero)

            ' A type not listed gets a period with no bands; only ACTI and RJOR use the base
            ' prorated and clamped above, and the others use the amounts as passed.
            Select Case TipoDePeriodoSiltra
                Case "ENF-PD"
                    AñadeTramo(Bd, p, 1, Base) : AñadeTramo(Bd, p, 11, Base) : AñadeTramo(Bd, p, 9, BasePD)
                Case "ENF", "PDI"
                    AñadeTramo(Bd, p, 1, Base) : AñadeTramo(Bd, p, 11, Base)
                Case "ACC"
                    AñadeTramo(Bd, p, 1, Base) : AñadeTramo(Bd, p, 11, Base) : AñadeTramo(Bd, p, 18, BasePD)
                Case "ACTI"
                    AñadeTramo(Bd, p, 1, baseActividad) : AñadeTramo(Bd, p, 10, baseActividad)
                    If ReduccionDeJornada <> 100 Then AñadeTramo(Bd, p, 33, horas)
                Case "RJOR"
                    AñadeTramo(Bd, p, 1, baseActividad) : AñadeTramo(Bd, p, 10, baseActividad) : AñadeTramo(Bd, p, 33, horas)
                Case "MAT"
                    AñadeTramo(Bd, p, 5, Base) : AñadeTramo(Bd, p, 11, Base)
                Case "RJOM"
                    AñadeTramo(Bd, p, 1, BasePD) : AñadeTramo(Bd, p, 10, BasePD) : AñadeTramo(Bd, p, 6, Base) : AñadeTramo(Bd, p, 15, Base) : AñadeTramo(Bd, p, 33, horas)
                Case "DPNR", "DHUE"
                    AñadeTramo(Bd, p, 5, Base)
                Case "HHUE"
                    AñadeTramo(Bd, p, 5, Base) : AñadeTramo(Bd, p, 33, horas)
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    Private Shared Sub AñadeTramo(Bd As parlamentoEntities, p As PERIODOSSILTRA, idTipoTramo As Integer, Importe As Double)
        ' The amount is rounded to cents; when the id has no band type, TIPOSTRAMOS stays Nothing
        ' and the period is not recalculated in GenerarNominas.
        Dim ts As New TRAMOSSILTRA With {.IDTIPOTRAMO = idTipoTramo, .IMPORTE = Math.Round(Importe, 2, MidpointRounding.AwayFromZero)}
        ts.TIPOSTRAMOS = Bd.TIPOSTRAMOS.FirstOrDefault(Function(x) x.IDTIPOTRAMOS = idTipoTramo)
        p.TRAMOSSILTRA.Add(ts)
    End Sub

#End Region

End Class

''' <summary>State of the running payroll calculation that the helpers of Nominas read.</summary>
Friend Class EstadoCalculoNominas
    ''' <summary>
    ''' Starts as an empty list until GenerarNominas replaces it.
    ''' </summary>
    Friend Shared IDsNoIt As New List(Of Integer?)
    ''' <summary>Enumeration id of the common-illness type (TIPENF.EC) of the current run.</summary>
    Friend Shared IdTipoEnfermedadComun As Integer
End Class
End Namespace
