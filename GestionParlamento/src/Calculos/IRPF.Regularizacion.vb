Imports System.ComponentModel
Imports System.Xml.Linq
Imports bdParlamento
Imports norbeno
Imports zendaVex

Namespace Calculos
    Partial Public Class IRPF

        ''' <summary>
        ''' Only stores the inputs; nothing is calculated until Iniciar opens the progress window,
        ''' which receives this object as its IVentana.
        ''' </summary>
        Public Sub New(ListaPersonas As List(Of Integer), bd As Datos.BBDD, FicheroXML As String)
            Me.ListaPersonas = ListaPersonas
            bdp = bd
            Me.FicheroXML = FicheroXML
        End Sub

        ''' <summary>Shows the progress window while the rates are worked out; False when cancelled
        ''' or failed.</summary>
        Public Function Iniciar() As Boolean Implements IVentanaProgreso.Iniciar
            VentanaProgreso = New VentanaProgreso
            VentanaProgreso.IVentana = Me
            VentanaProgreso.Title = "Regularizando IRPF."
            ' ShowDialog blocks until the window closes, so the error message, the cancel flag and
            ' ex are read only after the work has ended.
            VentanaProgreso.ShowDialog()
            If VentanaProgreso.MensajeError <> "" Then
                DevExpress.Xpf.Core.DXMessageBox.Show(VentanaProgreso.MensajeError, "Atención")
            End If
            ' ex is set by IniciarTareas for any failure other than cancellation, so the result is
            ' True only when the run was neither cancelled nor failed.
            Return Not VentanaProgreso.Cancelar AndAlso ex Is Nothing
        End Function

        Public Function Cancelar() As Boolean Implements IVentanaProgreso.Cancelar
            Return DevExpress.Xpf.Core.DXMessageBox.Show("¿Está seguro de querer cancelar la regularización del IRPF?", "Atención", Windows.MessageBoxButton.YesNo) = Windows.MessageBoxResult.Yes
        End Function

        Public Sub IniciarTareas(Worker As BackgroundWorker) Implements IVentanaProgreso.IniciarTareas
            Try
                IRPFSGenerados = GenerarIRPFs(Worker, ListaPersonas, bdp, FicheroXML)
            Catch ex As Exception
                ' Cancellation arrives as an exception with the message "PROCESO_CANCELADO" thrown
                ' by GenerarIRPFs; it is not kept as an error, so Iniciar learns of it only
                ' through VentanaProgreso.Cancelar.
                If ex.Message <> "PROCESO_CANCELADO" Then Me.ex = ex
            End Try
        End Sub

        ''' <summary>
        ''' For each person: a new HISTORICOIRPF of the current year (family data of the last one, or
        ''' the person's HIJOS when there is none) with the withholding rate worked out on the
        ''' year's foreseeable earnings; the rate goes to SITUACIONACTUALIRPF. Everything is saved
        ''' once at the end and the regularisation XML is written to FicheroXML (when given).
        ''' </summary>
        Public Shared Function GenerarIRPFs(Worker As BackgroundWorker, ListaPersonas As List(Of Integer), bd As Datos.BBDD, FicheroXML As String) As List(Of HISTORICOIRPF)
            Dim generados As New List(Of HISTORICOIRPF)
            ' A context of its own: every new record and rate change goes through it and is
            ' written by the single SaveChanges at the end.
            Dim bdc As parlamentoEntities = bdParlamento.Utilidades.NuevaConexion(bd, NivelLogs.NINGUNO, "", "")
            ' Concepts and enumerations are loaded once, so the lookups made for each person run
            ' in memory.
            Dim conceptos = bdc.CONCEPTOSGENERALES.ToList
            Dim enumeraciones = bdc.ENUMERACIONES.ToList
            ' The year comes from today's date, so a run just before or just after New Year works
            ' on different years.
            Dim anno As Integer = Date.Today.Year
            Dim contador As Integer = 0
            For Each idPersona In ListaPersonas
                ' Checked before each person; because saving happens only after the loop,
                ' cancelling part-way saves no one.
                If Worker IsNot Nothing AndAlso Worker.CancellationPending Then Throw New Exception("PROCESO_CANCELADO")
                contador += 1
                ' First throws when an id is not in PERSONAS; the whole run then stops with
                ' nothing saved and the error is stored in IniciarTareas.
                Dim per As PERSONAS = bdc.PERSONAS.First(Function(x) x.IDPERSONA = idPersona)
                ' Percentage of people done: with four people, the first reports 25 and the last
                ' 100.
                If Worker IsNot Nothing Then Worker.ReportProgress(CInt(contador * 100 / ListaPersonas.Count), New TareaProgreso With {.id = contador, .Progreso = 100, .Tipo = TiposTareaProgresoEnum.Proceso, .Descripcion = "Regularizando IRPF de " & per.APELLIDOSNOMBRE, .FechaInicio = Now})
                Dim h As HISTORICOIRPF = NuevoHistorico(per, anno)

                ' Earnings and withholdings of the year so far, and what the current job post will
                ' pay in the rest of the year (monthly concepts for the months left, extra-pay
                ' concepts for the June and December pays still to come).
                Dim cabeceras = per.NOMINATRABAJADORCABECERA.Where(Function(x) If(x.AÑONOMINA = anno, False) AndAlso Not x.ESLIQUIDACIONDIPUTADO).ToList
                Dim pagado As Double = cabeceras.Sum(Function(x) CDbl(If(x.TOTALHABERES, 0)))
                Dim retenido As Double = cabeceras.Sum(Function(x) CDbl(x.TOTALIRPF))
                Dim cotizado As Double = cabeceras.Sum(Function(x) CDbl(x.TOTALSEGURIDADSOCIAL))
                ' The highest payroll month found, not the number of payrolls: payrolls up to
                ' April give 4, and no payrolls give 0.
                Dim meses As Integer = If(cabeceras.Count = 0, 0, cabeceras.Max(Function(x) CInt(If(x.MESNOMINA, 0))))
                Dim mensual As Double = 0, extra As Double = 0
                ' Posts still open or ending today or later; when there are several, the one that
                ' started last is used.
                Dim puesto = per.PUESTOSTRABAJO.Where(Function(x) Not x.FECHAFIN.HasValue OrElse x.FECHAFIN.Value >= Date.Today).OrderBy(Function(x) x.FECHAINICIO).LastOrDefault
                If puesto IsNot Nothing Then
                    For Each c In puesto.CONCEPTOSPUESTOSDETRABAJO
                        Dim cg = conceptos.FirstOrDefault(Function(x) If(x.IDCONCEPTOSGENERALES = c.IDCONCEPTOGENERAL, False))
                        ' A concept counts only when it is known, carries IRPF and is a
                        ' retribution.
                        If cg Is Nothing OrElse Not cg.COTIZAIRPF OrElse Not cg.RETRIBUCIONES Then Continue For
                        If c.EXTRA Then extra += CDbl(If(c.IMPORTE, 0)) Else mensual += CDbl(If(c.IMPORTE, 0))
                    Next
                End If
                ' A June extra pay is still due while meses is below 6 and a December one while it
                ' is below 12: 4 gives 2 pays, 8 gives 1, 12 gives 0.
                Dim pagasExtra As Integer = If(meses < 6, 1, 0) + If(meses < 12, 1, 0)
                ' With 2,000 monthly, 1,500 per extra pay and meses 4: 2,000 × 8 + 1,500 × 2 =
                ' 19,000.
                Dim pendiente As Double = mensual * (12 - meses) + extra * pagasExtra
                ' The worker's common-contingency percentage; without a contract it is 0, so the
                ' pending pay adds no contributions.
                Dim porcentajeSS As Double = If(per.CONTRATOS Is Nothing, 0, CDbl(If(per.CONTRATOS.CONTINGENCIASCOMUNESPORCENTAJETRABAJADOR, 0)))
                Dim retribuciones As Double = pagado + pendiente
                ' Pending 19,000 at 4.7% adds 893 to what has already been contributed.
                Dim cotizaciones As Double = cotizado + Math.Round(pendiente * porcentajeSS / 100, 2, MidpointRounding.AwayFromZero)

                Dim situacion = enumeraciones.FirstOrDefault(Function(x) If(x.IDENUMERACION = h.IDSITUACIONFAMILIAR, False))
                ' Defaults to 3. A code "SITFAM.2" gives 2; if the text after the prefix is not a
                ' number, TryParse writes 0, which CuotaRetencion handles like 3 through its Case
                ' Else.
                Dim numSituacion As Integer = 3
                If situacion IsNot Nothing AndAlso situacion.CODIGO IsNot Nothing AndAlso situacion.CODIGO.StartsWith("SITFAM.") Then Integer.TryParse(situacion.CODIGO.Substring(7), numSituacion)
                ' Year difference only, i.e. the age reached during the year; with no birth date
                ' it is 0 and no age amount is added.
                Dim edad As Integer = If(per.FECHANACIMIENTO.HasValue, anno - per.FECHANACIMIENTO.Value.Year, 0)

                Dim cuota As Double = CuotaRetencion(retribuciones, cotizaciones, edad, numSituacion, h.HIJOSHISTORICOIRPF.ToList, h.ASCENDIENTESHISTORICOIRPF.ToList,
                                                     CDbl(If(h.PORCENTAJEDEDISCAPACIDAD, 0)), h.NECEAYUDATERCPERSOMOVILRED, CDbl(If(h.PENSIONCOMPENSATORIAAFAVORDELCONYUGE, 0)),
                                                     CDbl(If(h.ANUALPORALIFAVORHIJOS, 0)), anno)
                ' With house-purchase payments and earnings below 33,007.2, 2% of earnings comes
                ' off the quota, never below 0: 30,000 of earnings takes off 600.
                If If(h.PAGOSADQUISICIONVIVIENDAHABITUAL, 0) > 0 AndAlso retribuciones < 33007.2 Then cuota = Math.Max(0, cuota - retribuciones * 0.02)
                Dim tipo As Double = TipoRetencion(cuota, retribuciones, retenido, pagado)

                ' The calculated rate and the rate to apply are set to the same value, both on the
                ' new record and on the person's current situation.
                h.TIPODERETENCIONCALCULADO = tipo
                h.TIPODERETENCIONAAPLICAR = tipo
                ' A missing current situation is created from the new record's family situation
                ' and spouse NIF.
                If per.SITUACIONACTUALIRPF Is Nothing Then per.SITUACIONACTUALIRPF = New SITUACIONACTUALIRPF With {.IDSITUACIONFAMILIAR = h.IDSITUACIONFAMILIAR, .NIFCONYUGE = h.NIFCONYUGE}
                per.SITUACIONACTUALIRPF.TIPODERETENCIONCALCULADO = tipo
                per.SITUACIONACTUALIRPF.TIPODERETENCIONAAPLICAR = tipo
                generados.Add(h)
            Next
            ' One save for all people: a failure here leaves no record of the run saved.
            bdc.SaveChanges()
            ' The file is written only after the save has succeeded, and only when a path was
            ' given.
            If Not String.IsNullOrEmpty(FicheroXML) Then EscribeXML(generados, FicheroXML)
            Return generados
        End Function

        ''' <summary>New record of the year: family data copied from the newest record, else from
        ''' SITUACIONACTUALIRPF and the person's HIJOS (each counted by halves).</summary>
        Private Shared Function NuevoHistorico(per As PERSONAS, anno As Integer) As HISTORICOIRPF
            ' The newest record by calculation date; ties go to the highest id.
            Dim anterior = per.HISTORICOIRPF.OrderByDescending(Function(x) x.FECHACALCULO).ThenByDescending(Function(x) x.IDHISTORICOIRPF).FirstOrDefault
            Dim h As New HISTORICOIRPF With {.ANNO = anno, .FECHACALCULO = Now, .IDPERSONA = per.IDPERSONA}
            If anterior IsNot Nothing Then
                h.IDSITUACIONFAMILIAR = anterior.IDSITUACIONFAMILIAR
                h.NIFCONYUGE = anterior.NIFCONYUGE
                h.PORCENTAJEDEDISCAPACIDAD = anterior.PORCENTAJEDEDISCAPACIDAD
                h.NECEAYUDATERCPERSOMOVILRED = anterior.NECEAYUDATERCPERSOMOVILRED
                h.PENSIONCOMPENSATORIAAFAVORDELCONYUGE = anterior.PENSIONCOMPENSATORIAAFAVORDELCONYUGE
                h.ANUALPORALIFAVORHIJOS = anterior.ANUALPORALIFAVORHIJOS
                h.PAGOSADQUISICIONVIVIENDAHABITUAL = anterior.PAGOSADQUISICIONVIVIENDAHABITUAL
                ' Children and ascendants are copied as new rows, so the new record owns its own
                ' lists and leaves the old ones unchanged.
                For Each hijo In anterior.HIJOSHISTORICOIRPF
                    h.HIJOSHISTORICOIRPF.Add(New HIJOSHISTORICOIRPF With {.FECHANACIMIENTO = hijo.FECHANACIMIENTO, .FECHAADOPCION = hijo.FECHAADOPCION, .ENTEROIRPF = hijo.ENTEROIRPF,
                                                                           .IDDISCAPACIDAD = hijo.IDDISCAPACIDAD, .DICAPACIDAD = hijo.DICAPACIDAD, .MOVILIDADREDUCIDA = hijo.MOVILIDADREDUCIDA})
                Next
                For Each ascendiente In anterior.ASCENDIENTESHISTORICOIRPF
                    h.ASCENDIENTESHISTORICOIRPF.Add(New ASCENDIENTESHISTORICOIRPF With {.FECHANACIMIENTO = ascendiente.FECHANACIMIENTO, .CONVIVENCIA = ascendiente.CONVIVENCIA,
                                                                                         .IDDISCAPACIDAD = ascendiente.IDDISCAPACIDAD, .MOVILIDADREDUCIDA = ascendiente.MOVILIDADREDUCIDA})
                Next
            Else
                If per.SITUACIONACTUALIRPF IsNot Nothing Then
                    h.IDSITUACIONFAMILIAR = per.SITUACIONACTUALIRPF.IDSITUACIONFAMILIAR
                    h.NIFCONYUGE = per.SITUACIONACTUALIRPF.NIFCONYUGE
                End If
                ' Only the birth date is taken; ENTEROIRPF False makes each child count half in
                ' CuotaRetencion, with no disability or adoption date.
                For Each hijo In per.HIJOS
                    h.HIJOSHISTORICOIRPF.Add(New HIJOSHISTORICOIRPF With {.FECHANACIMIENTO = hijo.FECHANACIMIENTO, .ENTEROIRPF = False})
                Next
            End If
            ' Linked both ways to the person, so the record is saved by the context that tracks
            ' the person.
            per.HISTORICOIRPF.Add(h)
            h.PERSONAS = per
            Return h
        End Function

        ''' <summary>
        ''' Yearly withholding quota (RIRPF arts. 80-85): earnings less contributions, the work-income
        ''' reduction (art. 20 LIRPF) and 2,000 of other expenses (more for a disabled worker) and the
        ''' compensatory pension give the base; the combined scale applied to the base less the scale
        ''' applied to the personal and family minimum gives the quota (maintenance annuities to
        ''' children taxed apart); no quota up to the exempt limit of the family situation (1 single
        ''' parent, 2 spouse without income, 3 others) and never more than 43% of what exceeds it.
        ''' </summary>
        Public Shared Function CuotaRetencion(Retribuciones As Double, Cotizaciones As Double, Edad As Integer, Situacion As Integer, Hijos As List(Of HIJOSHISTORICOIRPF),
                                              Ascendientes As List(Of ASCENDIENTESHISTORICOIRPF), Discapacidad As Double, AyudaTerceros As Boolean, Pension As Double,
                                              Anualidades As Double, Anno As Integer) As Double
            ' Zero or negative earnings give no quota.
            If Retribuciones <= 0 Then Return 0
            Dim finAnno As New Date(Anno, 12, 31)
            ' A child counts while under 25 at year end or with at least 33% disability; a child
            ' with no birth date is left out. Oldest first, so the lowest amount by order goes to
            ' the eldest.
            Dim descendientes = Hijos.Where(Function(x) x.FECHANACIMIENTO.HasValue AndAlso (Edad_(x.FECHANACIMIENTO.Value, finAnno) < 25 OrElse PorcentajeDiscapacidad(x) >= 33)) _
                                     .OrderBy(Function(x) x.FECHANACIMIENTO).ToList
            Dim limite As Double
            Select Case Situacion
                Case 1 : limite = If(descendientes.Count >= 2, 18694, 17644)
                Case 2 : limite = If(descendientes.Count >= 2, 19262, If(descendientes.Count = 1, 18130, 17197))
                Case Else : limite = If(descendientes.Count >= 2, 16867, If(descendientes.Count = 1, 16342, 15876))
            End Select
            ' A single parent with no qualifying children falls back to the general limit 15,876
            ' instead of 17,644.
            If Situacion = 1 AndAlso descendientes.Count = 0 Then limite = 15876
            ' Situation 3 with one child has a limit of 16,342, so earnings of 16,000 give no
            ' quota.
            If Retribuciones <= limite Then Return 0

            ' Base.
            Dim neto As Double = Retribuciones - Cotizaciones
            Dim reduccion As Double = 0
            ' The reduction falls linearly through both bands and reaches 0 at 19,747.5: net
            ' 16,000 gives 7,302 − 1.75 × 1,148 = 5,293. Above 19,747.5 it stays 0.
            If neto <= 14852 Then
                reduccion = 7302
            ElseIf neto <= 17673.52 Then
                reduccion = 7302 - 1.75 * (neto - 14852)
            ElseIf neto <= 19747.5 Then
                reduccion = 2364.34 - 1.14 * (neto - 17673.52)
            End If
            Dim otrosGastos As Double = 2000
            If Discapacidad >= 65 OrElse (Discapacidad >= 33 AndAlso AyudaTerceros) Then
                otrosGastos += 7750
            ElseIf Discapacidad >= 33 Then
                otrosGastos += 3500
            End If
            ' Floored at 0 however large the deductions are.
            Dim baseRetencion As Double = Math.Max(0, neto - Math.Max(0, reduccion) - otrosGastos - Pension)

            ' Personal and family minimum.
            Dim minimo As Double = 5550
            ' Above 65 adds 1,150 and above 75 adds a further 1,400, so 2,550 in all.
            If Edad > 65 Then minimo += 1150
            If Edad > 75 Then minimo += 1400
            If Discapacidad >= 65 Then
                minimo += 9000
            ElseIf Discapacidad >= 33 Then
                minimo += 3000
            End If
            If Discapacidad >= 33 AndAlso AyudaTerceros Then minimo += 3000
            ' By order among qualifying children: 2,400, 2,700, 4,000, then 4,500 for the fourth
            ' and each one after (Math.Min caps the index at 3).
            Dim porOrden As Double() = {2400, 2700, 4000, 4500}
            For i = 0 To descendientes.Count - 1
                Dim hijo = descendientes(i)
                Dim importe As Double = porOrden(Math.Min(i, 3))
                ' The under-3 amount runs from the adoption date when there is one, else from
                ' birth.
                Dim desde As Date = If(hijo.FECHAADOPCION, hijo.FECHANACIMIENTO.Value)
                If Edad_(desde, finAnno) < 3 Then importe += 2800
                Dim discapacidadHijo As Double = PorcentajeDiscapacidad(hijo)
                If discapacidadHijo >= 65 Then
                    importe += 9000
                ElseIf discapacidadHijo >= 33 Then
                    importe += 3000
                End If
                If discapacidadHijo >= 33 AndAlso hijo.MOVILIDADREDUCIDA Then importe += 3000
                ' A child not held in full counts half: a first child gives 1,200 instead of
                ' 2,400.
                minimo += If(hijo.ENTEROIRPF, importe, importe / 2)
            Next
            For Each ascendiente In Ascendientes.Where(Function(x) x.FECHANACIMIENTO.HasValue AndAlso Edad_(x.FECHANACIMIENTO.Value, finAnno) > 65)
                Dim importe As Double = 1150
                If Edad_(ascendiente.FECHANACIMIENTO.Value, finAnno) > 75 Then importe += 1400
                Dim otros As Integer = 0
                ' CONVIVENCIA is read as the number of other people sharing the ascendant; blank
                ' or non-numeric text makes TryParse write 0. A 70-year-old shared with one other
                ' person adds 1,150 / 2 = 575.
                Integer.TryParse(If(ascendiente.CONVIVENCIA, ""), otros)
                minimo += importe / (Math.Max(0, otros) + 1)
            Next

            ' Quota.
            Dim cuota As Double
            ' Annuities are taxed apart only when positive and below the base; the minimum then
            ' carries an extra 1,980.
            If Anualidades > 0 AndAlso Anualidades < baseRetencion Then
                cuota = Escala(baseRetencion - Anualidades) + Escala(Anualidades) - Escala(minimo + 1980)
            Else
                ' Base 20,000 and minimum 5,550: 4,177.5 − 1,054.5 = 3,123.
                cuota = Escala(baseRetencion) - Escala(minimo)
            End If
            cuota = Math.Max(0, cuota)
            ' Earnings of 16,500 over a limit of 15,876 cap the quota at 0.43 × 624 = 268.32.
            Return Math.Min(cuota, 0.43 * (Retribuciones - limite))
        End Function

        ''' <summary>Rate in % with two decimals: quota over earnings; when part of the year is paid,
        ''' what is left to withhold over what is left to pay (RIRPF art. 87.5); never below 0.</summary>
        Public Shared Function TipoRetencion(Cuota As Double, Retribuciones As Double, Retenido As Double, Pagado As Double) As Double
            If Retribuciones <= 0 Then Return 0
            ' A quota of 3,000 on 30,000 gives 10%.
            Dim tipo As Double = Cuota / Retribuciones * 100
            ' With 10,000 paid and 1,500 withheld: (3,000 − 1,500) / 20,000 = 7.5%. When
            ' everything has been paid, the plain rate of line above stays.
            If Pagado > 0 AndAlso Retribuciones > Pagado Then tipo = (Cuota - Retenido) / (Retribuciones - Pagado) * 100
            ' Withholding already above the quota gives a negative rate, returned as 0.
            Return Math.Max(0, Math.Round(tipo, 2, MidpointRounding.AwayFromZero))
        End Function

        ''' <summary>Withholding scale (state and regional together): 19% up to 12,450; 24% to 20,200;
        ''' 30% to 35,200; 37% to 60,000; 45% to 300,000; 47% above.</summary>
        Private Shared Function Escala(Base As Double) As Double
            Dim tramos As Double(,) = {{12450, 19}, {20200, 24}, {35200, 30}, {60000, 37}, {300000, 45}, {Double.MaxValue, 47}}
            Dim cuota As Double = 0, desde As Double = 0
            For i = 0 To tramos.GetLength(0) - 1
                ' Stops once the base is covered, so a base of 0 or less gives 0. For 15,000:
                ' 12,450 × 19% + 2,550 × 24% = 2,977.5.
                If Base <= desde Then Exit For
                cuota += (Math.Min(Base, tramos(i, 0)) - desde) * tramos(i, 1) / 100
                desde = tramos(i, 0)
            Next
            Return cuota
        End Function

        Private Shared Function Edad_(Nacimiento As Date, Fecha As Date) As Integer
            Dim e As Integer = Fecha.Year - Nacimiento.Year
            ' One year less when the birthday falls after Fecha in that year; the callers always
            ' pass 31 December, so the result equals the year difference.
            If Nacimiento.Date > Fecha.AddYears(-e) Then e -= 1
            Return e
        End Function

        ''' <summary>A child's disability: the percentage held in VALORNUMERICO1 of its enumeration.</summary>
        Private Shared Function PorcentajeDiscapacidad(hijo As HIJOSHISTORICOIRPF) As Double
            ' No disability enumeration counts as 0%.
            If hijo.DICAPACIDAD Is Nothing Then Return 0
            Return CDbl(If(hijo.DICAPACIDAD.VALORNUMERICO1, 0))
        End Function

        ''' <summary>The regularisation file: one Regularizacion element per person with the year and the
        ''' rates.</summary>
        Private Shared Sub EscribeXML(generados As List(Of HISTORICOIRPF), FicheroXML As String)
            Dim doc As New XDocument(New XElement("Regularizaciones",
                                     From h In generados Select New XElement("Regularizacion",
                                         New XElement("NIF", h.PERSONAS.NIF),
                                         New XElement("ApellidosNombre", h.PERSONAS.APELLIDOSNOMBRE),
                                         New XElement("Anno", h.ANNO),
                                         New XElement("FechaCalculo", h.FECHACALCULO.Value.ToString("yyyy-MM-dd")),
                                         New XElement("TipoRetencionCalculado", CDbl(h.TIPODERETENCIONCALCULADO).ToString("0.00", Globalization.CultureInfo.InvariantCulture)),
                                         New XElement("TipoRetencionAAplicar", CDbl(h.TIPODERETENCIONAAPLICAR).ToString("0.00", Globalization.CultureInfo.InvariantCulture)))))
            ' Save replaces any existing file at that path.
            doc.Save(FicheroXML)
        End Sub

    End Class
End Namespace
