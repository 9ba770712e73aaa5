' Writes the CRA fixed-width text file for a list of payslips, and for each payslip records in RES
' the tramos it reported and a check of its contribution base. Two header lines come first. Then,
' for each payslip, an arrears sum, the base BASECC and the IT base BASEIT are derived from
' payslip lines, incidences and SILTRA periods, and an ordinary payslip writes a TRB line followed
' by CRE lines, each also stored as a DatosFicherosCra. Antiguo selects older rules for several
' amounts, and complementary payrolls take a separate branch that sends only arrears-type lines.
' Finally, the summed tramos are compared with the base and with the year's maximum base to set a
' message.
Imports GestionParlamento.Calculos
Imports System.Data.Objects
Imports System.Text
Imports System.IO
Imports DevExpress.XtraReports.UI
Imports bdParlamento

''' <summary>
''' The logic of ucGenerarFicheroSILTRA.GenerarFicheroCRA, moved here unchanged so that it runs without WPF:
''' the CRA file (pay concepts paid) of the payslips lis into Fichero, and one NominaPersonaTramosCra per payslip in RES.
''' </summary>
Public Module FicheroCRA

    ''' <summary>
    ''' imk supplies the payroll year and month used throughout, and cc supplies the account code.
    ''' Modi is the modifier letter written on most CRE lines, and it can be reassigned during the
    ''' loop.
    ''' </summary>
    Public Sub EscribeFicheroCRA(bd As bdParlamento.parlamentoEntities, lis As List(Of bdParlamento.NOMINATRABAJADORCABECERA), imk As bdParlamento.NOMINATRABAJADORCABECERA,
                                 cc As bdParlamento.CUENTASCOTIZACIONPATRONAL, CodigoEmpresa As String, nomina As String, Modi As String, Antiguo As Boolean,
                                 Fichero As String, RES As List(Of GestionParlamento.Calculos.NominaPersonaTramosCra))
        Dim ficheroCRA As StreamWriter
        ' The file at Fichero is overwritten, not appended. ISO-8859-1 stores each accented
        ' character as one byte.
        ficheroCRA = New StreamWriter(Fichero, False, Encoding.GetEncoding("iso-8859-1"), 70)
        Dim linea As String
        ' Header line: a fixed prefix, the current date and time as yyyyMMddHHmm, CodigoEmpresa,
        ' four characters of nomina starting at index 2 (so nomina needs at least six), then fixed
        ' trailer fields.
        linea = "ETICRA12WS3620007355814R99999" & System.DateTime.Now.Year.ToString & System.DateTime.Now.Month.ToString.PadLeft(2, "0") & System.DateTime.Now.Day.ToString.PadLeft(2, "0") & System.DateTime.Now.Hour.ToString.PadLeft(2, "0") & System.DateTime.Now.Minute.ToString.PadLeft(2, "0") & CodigoEmpresa & nomina.Substring(2, 4) & "01CRAN " & "0".PadLeft(14, "0") & "  "
        ficheroCRA.WriteLine(linea)
        ' Account line: DDE0111, the account code, the payroll year and two-digit month, then
        ' fillers of zeros and blanks.
        linea = "DDE0111" & cc.CODIGO & imk.AÑONOMINA.ToString & imk.MESNOMINA.ToString.PadLeft(2, "0") & "000000000000000" & " ".PadLeft(31, " ")
        ficheroCRA.WriteLine(linea)
        Dim TOPEBASEMAXIMA As Decimal = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.PDI").IDENUMERACION
        Dim BASEMINIMA As Decimal = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPERTRAM.ACTI").IDENUMERACION
        ' The maximum base for the payroll year must exist as enumeration BASMAXSEGSOC. followed
        ' by the year, or First throws. It drives the topped-base check at the end.
        Dim MAXIMASS As Decimal? = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "BASMAXSEGSOC." & CType(imk.AÑONOMINA, String)).VALORNUMERICO1
        For Each inf As NOMINATRABAJADORCABECERA In lis
            ' SumaOtrasAtrasos collects arrears, which are sent on their own line under 0011 and
            ' subtracted from BASECC.
            Dim SumaOtrasAtrasos As Double = 0
            Dim SumaIxHyDHyFyHM As Boolean = False
            If Antiguo Then
                ' Old rules: count lines and breakdown rows whose description contains ATRASO in
                ' any letter case, under a concept that contributes. The Any checks only guard the
                ' sums, which would be zero anyway.
                If inf.NOMINATRABAJADORLINEA.SelectMany(Function(x) x.NOMINATRABAJADORLINEADESGLOSE).Any(Function(y) y.DESCRIPCIONCONCEPTO.ToUpper.Contains("ATRASO") And y.NOMINATRABAJADORLINEA.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL) Then
                    SumaOtrasAtrasos += inf.NOMINATRABAJADORLINEA.SelectMany(Function(x) x.NOMINATRABAJADORLINEADESGLOSE).Where(Function(y) y.DESCRIPCIONCONCEPTO.ToUpper.Contains("ATRASO") And y.NOMINATRABAJADORLINEA.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL).Sum(Function(x) x.TOTALRETRIBUCIONES)
                End If
                If inf.NOMINATRABAJADORLINEA.Any(Function(y) y.DESCRIPCIONCONCEPTO.ToUpper.Contains("ATRASO") And y.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL) Then
                    SumaOtrasAtrasos += inf.NOMINATRABAJADORLINEA.Where(Function(y) y.DESCRIPCIONCONCEPTO.ToUpper.Contains("ATRASO") And y.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL).Sum(Function(x) x.TOTALRETRIBUCIONES)
                End If
            Else
                ' And binds tighter than Or. An incidence counts either when it is a nonzero,
                ' non-contributing retribution of a contributing concept, or when it belongs to a
                ' PRESTACIONES concept; in both cases its text must not be the previous-month IT
                ' regularisation.
                If inf.INCIDENCIAS.Any(Function(x) (x.IMPORTE <> 0 AndAlso
                                            x.COTIZASEGURIDADSOCIAL = False AndAlso
                                            x.CONCEPTOSGENERALES.RETRIBUCIONES = True AndAlso
                                            x.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL = True) _
                    And x.TEXTO <> "REGULARIZACION IT MES ANTERIOR" Or
                                            (x.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRESTACIONES") _
                    And x.TEXTO <> "REGULARIZACION IT MES ANTERIOR")) Then
                    Dim INCIDENCIPERSONA As IEnumerable(Of INCIDENCIAS) =
                        inf.INCIDENCIAS.Where(Function(x) (x.IMPORTE <> 0 AndAlso
                                            x.COTIZASEGURIDADSOCIAL = False AndAlso
                                            x.CONCEPTOSGENERALES.RETRIBUCIONES = True AndAlso
                                            x.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL = True) _
                    And x.TEXTO <> "REGULARIZACION IT MES ANTERIOR" Or
                                            (x.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRESTACIONES") _
                    And x.TEXTO <> "REGULARIZACION IT MES ANTERIOR"))
                    ' Each incidence adds CANTIDAD times IMPORTE, rounded half away from zero to
                    ' cents: 1.5 times 10.005 is 15.0075, which gives 15.01.
                    SumaOtrasAtrasos += INCIDENCIPERSONA.Sum(Function(x) (Math.Round(CDec(x.CANTIDAD * x.IMPORTE), 2, MidpointRounding.AwayFromZero)))
                End If
            End If


            ' RESPERNOMINA collects this payslip's DatosFicherosCra in the order the lines are
            ' written. It is stored in TramosCra at the end.
            Dim RESPERNOMINA As New List(Of DatosFicherosCra)
            Dim NOMINAPERSONACRA As New NominaPersonaTramosCra
            NOMINAPERSONACRA.NombreCompleto = inf.PERSONAS.APELLIDOSNOMBRE
            NOMINAPERSONACRA.NumeroAfiliacion = inf.PERSONAS.NUMEROAFILIACIONMUTUA
            If inf.NOMINATRABAJADORLINEA.Any(Function(x) x.DESCRIPCIONCONCEPTO.Contains("COTIZACION SEGURIDAD SOCIAL")) Then
                ' BaseCot is the IMPORTE of the first line mentioning COTIZACION SEGURIDAD SOCIAL.
                ' If there is no such line, it keeps its default.
                NOMINAPERSONACRA.BaseCot = inf.NOMINATRABAJADORLINEA.First(Function(x) x.DESCRIPCIONCONCEPTO.Contains("COTIZACION SEGURIDAD SOCIAL")).IMPORTE
            End If
            ' With multiple employment the base is scaled to a full 100%: BaseCot 1500 with
            ' PLURIEMPLEO 60 becomes 2500.00.
            If inf.PLURIEMPLEO <> 0 Then NOMINAPERSONACRA.BaseCot = Math.Round(Double.Parse((NOMINAPERSONACRA.BaseCot / inf.PLURIEMPLEO) * 100), 2, MidpointRounding.AwayFromZero)
            Dim BASECC As Double = 0
            Dim BASETC As Double = 0
            If Antiguo Then
                ' Old rules: BASETC is the sum of retributions of contributing concepts.
                BASETC = inf.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL).Sum(Function(x) x.TOTALRETRIBUCIONES)

            Else
                ' New rules also include PRESTACIONES concepts and previous-month IT
                ' regularisation lines.
                BASETC = inf.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL Or
                                                         x.CONCEPTOSGENERALES.DESCRIPCION.Contains("PRESTACIONES") Or
                                                         x.DESCRIPCIONCONCEPTO.Contains("REGULARIZACION IT MES ANTERIOR")) _
                                              .Sum(Function(x) x.TOTALRETRIBUCIONES)
                ' For one fixed payroll year and month, the narrower old-rules sum is used
                ' instead.
                If imk.AÑONOMINA = 2025 AndAlso imk.MESNOMINA = 6 Then
                    BASETC = inf.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.COTIZASEGURIDADSOCIAL).Sum(Function(x) x.TOTALRETRIBUCIONES)
                End If
            End If
            ' Accident, effective, sick, maternity and unpaid-permission days together decide
            ' whether the full base applies.
            Dim TotalDiasRegularizar As Integer = inf.DIASACCIDENTES + inf.DIASEFECTIVOS + inf.DIASENFERMOS + inf.DIASMATERNIDAD + inf.DIASPERMISOSSINRETRIBUIR
            ' And binds before Or. BASECC becomes BASETC if there are such days, or if there are
            ' none but there is accrued pay and the person has a leave date, or if the payroll
            ' description says COMPLEMENTARIA. Otherwise BASECC stays 0.
            If TotalDiasRegularizar > 0 Or (TotalDiasRegularizar = 0 And inf.TOTALDEVENGADO > 0 And inf.PERSONAS.FECHABAJA.HasValue Or inf.NOMINAS.DESCRIPCION.Contains("COMPLEMENTARIA")) Then BASECC = BASETC
            Dim BASEIT As Double = 0
            ' Any period excluded from the employer's contribution makes the whole accrued pay an
            ' IT base at this point.
            If inf.PERIODOSSILTRA.Any(Function(x) x.EXCLUIDOTCPATRONAL = True) Then BASEIT = inf.TOTALDEVENGADO
            ' Inclusive count of payroll days: the 1st to the 30th gives 30.
            Dim TotalDias As Integer = inf.NOMINAS.FECHAFIN.Value.Subtract(inf.NOMINAS.FECHAINICIO.Value).Days + 1
            Dim DiasDeHuelga As Boolean = inf.PERIODOSSILTRA.Any(Function(x) x.IDTIPOPERIODOTRAMO IsNot Nothing AndAlso x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Días de Huelga")
            Dim CREDiasDeHuelga As Integer = 0
            ' Strike days come from the DIAS of strike periods. Together with unpaid-permission
            ' days, they reduce the prorated in-kind and prorata amounts further down.
            If DiasDeHuelga Then CREDiasDeHuelga = inf.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO IsNot Nothing AndAlso x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Días de Huelga").Sum(Function(x) x.DIAS)
            ' Ordinary sick leave counts only when imk has a positive BASEENFERMEDADAL60.
            ' Direct-payment sick leave has no such condition.
            Dim DiasDeEnfermo As Boolean = inf.PERIODOSSILTRA.Any(Function(x) x.IDTIPOPERIODOTRAMO IsNot Nothing AndAlso x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Enfermedad") _
                AndAlso imk.BASEENFERMEDADAL60 > 0
            If imk.AÑONOMINA = 2025 AndAlso imk.MESNOMINA = 6 Then
                DiasDeEnfermo = inf.PERIODOSSILTRA.Any(Function(x) x.IDTIPOPERIODOTRAMO IsNot Nothing AndAlso x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Enfermedad") _
               AndAlso imk.BASEENFERMEDADAL60 > 0
            End If
            Dim DiasDeEnfermoPagoDirecto As Boolean = inf.PERIODOSSILTRA.Any(Function(x) x.IDTIPOPERIODOTRAMO IsNot Nothing AndAlso x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Enfermedad Pago Directo")
            If DiasDeEnfermo Or DiasDeEnfermoPagoDirecto Then

                ' Takes the first sick period of either kind with non-negative DIAS. Its code-500
                ' tramo gives the maximum per day.
                Dim BajaIt As PERIODOSSILTRA = inf.PERIODOSSILTRA.Where(Function(x) (x.DIAS >= 0) And x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Enfermedad" OrElse
                                                                                    (x.DIAS >= 0) And x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Enfermedad Pago Directo").First
                Dim baseCotMinima As Integer = 0
                Dim MaxPorDia As Double = 0
                ' MaxPorDia is the code-500 amount per leave day, so 3000 over 30 days gives 100.
                ' Math.Max(1, ...) stops a zero-day period from dividing by zero. Without a
                ' code-500 tramo, MaxPorDia stays 0.
                If BajaIt.TRAMOSSILTRA.Any(Function(x) x.TIPOSTRAMOS.CODIGO = "500") Then
                    Dim TramoBaseMaxima As TRAMOSSILTRA = BajaIt.TRAMOSSILTRA.Where(Function(x) x.TIPOSTRAMOS.CODIGO = "500").First
                    baseCotMinima = Math.Max(1, Integer.Parse(BajaIt.DIAS.Value))
                    MaxPorDia = Double.Parse(TramoBaseMaxima.IMPORTE / baseCotMinima)
                End If
                ' BaseCotPorDia spreads BASETC evenly over all payroll days.
                Dim BaseCotPorDia As Double = BASETC / TotalDias
                Dim DiasPagaEnfermeadPrimerosTres As Integer = 0
                Dim DiasPagaEnfermeadDesdeCuarto As Integer = 0
                If DiasDeEnfermo Then
                    Dim AñoAnterior As Integer
                    Dim MesAnterior As Integer
                    ' The month before January is December of the previous year.
                    If inf.NOMINAS.MES = 1 Then
                        AñoAnterior = inf.NOMINAS.AÑO - 1
                        MesAnterior = 12
                    Else
                        AñoAnterior = inf.NOMINAS.AÑO
                        MesAnterior = inf.NOMINAS.MES - 1
                    End If
                    ' For the waiting-day count, the period is chosen again, this time among
                    ' ordinary sickness periods only.
                    BajaIt = inf.PERIODOSSILTRA.Where(Function(x) x.IDTIPOPERIODOTRAMO IsNot Nothing AndAlso x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Enfermedad").First
                    Dim DiasBaja As Integer = BajaIt.FECHAFIN.Value.Subtract(BajaIt.FECHAINICIO.Value).Days + 1
                    Dim IdPersona As Integer = inf.PERSONAS.IDPERSONA
                    ' Looks in the database for previous-month periods of the same person and the
                    ' same period type, across all payslips of that month.
                    Dim HayBajaMesAnterior As Boolean = bd.PERIODOSSILTRA.Any(Function(x) x.NOMINATRABAJADORCABECERA.PERSONAS.IDPERSONA = IdPersona And
                                                                                         x.NOMINATRABAJADORCABECERA.NOMINAS.AÑO = AñoAnterior And
                                                                                         x.NOMINATRABAJADORCABECERA.NOMINAS.MES = MesAnterior And
                                                                                         x.IDTIPOPERIODOTRAMO = BajaIt.IDTIPOPERIODOTRAMO)
                    Dim DiasBajaMesAnterior As Integer = 0
                    If HayBajaMesAnterior Then
                        ' ToList loads the rows into memory before the date arithmetic adds up
                        ' each inclusive span.
                        DiasBajaMesAnterior = bd.PERIODOSSILTRA.Where(Function(x) x.NOMINATRABAJADORCABECERA.PERSONAS.IDPERSONA = IdPersona And
                                                                                  x.NOMINATRABAJADORCABECERA.NOMINAS.AÑO = AñoAnterior And
                                                                                  x.NOMINATRABAJADORCABECERA.NOMINAS.MES = MesAnterior And
                                                                                  x.IDTIPOPERIODOTRAMO = BajaIt.IDTIPOPERIODOTRAMO) _
                                                               .ToList.Sum(Function(x) x.FECHAFIN.Value.Subtract(x.FECHAINICIO.Value).Days + 1)
                    End If
                    ' Up to three waiting days may already have been used in the previous month.
                    ' One day last month leaves 2 of the first three days for this month, and five
                    ' days leave 0. The remaining leave days of this period count from the fourth
                    ' day on.
                    Dim DiasCarenciaMesAnterior As Integer = Math.Max(Math.Min(3, DiasBajaMesAnterior), 0)
                    DiasPagaEnfermeadPrimerosTres = Math.Max(3 - DiasCarenciaMesAnterior, 0)
                    DiasPagaEnfermeadDesdeCuarto = Math.Max(0, DiasBaja - DiasPagaEnfermeadPrimerosTres)
                End If
                ' Example: BASETC 3000 over 30 days gives 100 a day. With MaxPorDia 80, 2 first
                ' days, 8 later days and no 60 or 75 percent days, the result is 200 + (100 - 48)
                ' * 8 = 616. When only direct-payment leave applies, both day counts above stay 0,
                ' so only the payslip's 60 and 75 percent days contribute.
                Dim BaseCotDesdeCuarto As Double = Math.Round(CDbl(BaseCotPorDia * DiasPagaEnfermeadPrimerosTres), 2, MidpointRounding.AwayFromZero) + Math.Round(CDbl((BaseCotPorDia - MaxPorDia * 0.6) * (DiasPagaEnfermeadDesdeCuarto + inf.DIASENFERMEDADAL60)), 2, MidpointRounding.AwayFromZero) + Math.Round(CDbl((BaseCotPorDia - MaxPorDia * 0.75) * inf.DIASENFERMEDADAL75), 2, MidpointRounding.AwayFromZero)
                BaseIt += BaseCotDesdeCuarto
                ' BASECC keeps only the days not covered by leave: 100 * (30 - 8 - 2) = 2000 in
                ' the example above.
                BASECC = Math.Round(CDbl(BaseCotPorDia * (TotalDias - DiasPagaEnfermeadDesdeCuarto - DiasPagaEnfermeadPrimerosTres - inf.DIASENFERMEDADAL60 - inf.DIASENFERMEDADAL75)), 2, MidpointRounding.AwayFromZero)
            End If

            ' Accident leave uses the first accident period with positive DIAS. Its code-500 tramo
            ' must exist, because First throws otherwise.
            If inf.PERIODOSSILTRA.Any(Function(x) (x.DIAS > 0 And
                                           (x.IDTIPOPERIODOTRAMO IsNot Nothing AndAlso
                                           x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Accidente"))) Then

                Dim BajaIt As PERIODOSSILTRA = inf.PERIODOSSILTRA.Where(Function(x) (x.DIAS > 0 And
                                                                                     (x.IDTIPOPERIODOTRAMO IsNot Nothing AndAlso
                                                                                     x.TIPOPERIODOSTRAMOS.DESCRIPCION.Trim = "Accidente"))).First

                Dim baseCotMaxima As Decimal = BajaIt.TRAMOSSILTRA.Where(Function(x) x.TIPOSTRAMOS.CODIGO = "500").First.IMPORTE
                Dim MaxPorDia As Double = Double.Parse((baseCotMaxima / BajaIt.DIAS).Value)

                Dim BaseCotPorDia As Double = BASETC / TotalDias
                ' Accident days are valued at the daily base minus 75% of the maximum per day, so
                ' (100 - 60) * 5 = 200. BASECC then covers the other regularisable days, and it is
                ' only rounded later, just before writing.
                Dim BaseCotAccidente As Double = Math.Round(CDbl((BaseCotPorDia - MaxPorDia * 0.75) * inf.DIASACCIDENTES), 2, MidpointRounding.AwayFromZero)
                BaseIt += BaseCotAccidente
                BASECC = BaseCotPorDia * (TotalDiasRegularizar - inf.DIASACCIDENTES)
            End If
            If inf.PERSONAS.TIPOPERSONALDESCRIPCION = "DIPUTADOS" Then 'Es necesario 2 Sumaconceptos para exceptuar a un Diputado
                ' For deputies, the base leaves out the company amounts of concepts 563 and 663
                ' that ConstruyeBases stores on the payslip, and no IT base is sent.
                BASECC = BASETC - (inf.SUMACONCEPTO563IMPORTE + inf.SUMACONCEPTO663IMPORTE)
                BaseIt = 0
            End If

            ' Both branches set BASEIT outright, so from here on its value comes only from the
            ' benefit lines; the sickness and accident steps above reach the file through BASECC.
            ' The benefit path applies only when not every SILTRA period is excluded from the
            ' employer's contribution.
            If inf.NOMINATRABAJADORLINEA.Any(Function(x) x.DESCRIPCIONCONCEPTO.Contains("PRESTACIONES POR DIFERENCIAS RETRIBUTIVAS EN IT") _
                                             AndAlso x.DESCRIPCIONCONCEPTO <> "PRESTACIONES POR DIFERENCIAS RETRIBUTIVAS EN IT REGULARIZACION IT MES ANTERIOR") _
                                                        AndAlso inf.PERIODOSSILTRA.Count <> inf.PERIODOSSILTRA.Where(Function(x) x.EXCLUIDOTCPATRONAL = True).Count Then

                ' The IT benefit is that line's total minus any breakdown rows that are
                ' previous-month regularisations.
                Dim PrestacionesEnfermedad As NOMINATRABAJADORLINEA = inf.NOMINATRABAJADORLINEA.First(Function(x) x.DESCRIPCIONCONCEPTO.Contains("PRESTACIONES POR DIFERENCIAS RETRIBUTIVAS EN IT"))
                BaseIt = PrestacionesEnfermedad.TOTALRETRIBUCIONES
                If PrestacionesEnfermedad.TIENEDESGLOSE Then 'Si en tiene desglose le quitamos la LINEA de REGULARIZACION IT MES ANTERIOR
                    Dim DesgloseRegularizacion As IEnumerable(Of NOMINATRABAJADORLINEADESGLOSE) = PrestacionesEnfermedad.NOMINATRABAJADORLINEADESGLOSE.Where(Function(x) x.DESCRIPCIONCONCEPTO = "PRESTACIONES POR DIFERENCIAS RETRIBUTIVAS EN IT REGULARIZACION IT MES ANTERIOR")
                    Dim Sumadesglose As Decimal = DesgloseRegularizacion.Sum(Function(x) x.TOTALRETRIBUCIONES)
                    BaseIt = BaseIt - Sumadesglose
                End If
                ' Clamped at zero, so a regularisation larger than the line cannot send a negative
                ' amount.
                If BaseIt < 0 Then BaseIt = 0

                Dim BaseItComp As Double = 0
                ' The compensable IT benefit is computed the same way, but it is only used in the
                ' whole-pay test below.
                If inf.NOMINATRABAJADORLINEA.Any(Function(x) x.DESCRIPCIONCONCEPTO.Contains("PRESTACIONES ECONÓMICAS POR IT A COMPENSAR") _
                                                 AndAlso x.DESCRIPCIONCONCEPTO <> "PRESTACIONES ECONÓMICAS POR IT A COMPENSAR REGULARIZACION IT MES ANTERIOR") Then
                    Dim PrestacionesCompensar As NOMINATRABAJADORLINEA =
                        inf.NOMINATRABAJADORLINEA.First(Function(x) x.DESCRIPCIONCONCEPTO.Contains("PRESTACIONES ECONÓMICAS POR IT A COMPENSAR") _
                                                        AndAlso x.DESCRIPCIONCONCEPTO <> "PRESTACIONES ECONÓMICAS POR IT A COMPENSAR REGULARIZACION IT MES ANTERIOR")
                    BaseItComp = PrestacionesCompensar.TOTALRETRIBUCIONES
                    If PrestacionesCompensar.TIENEDESGLOSE Then 'Si en tiene desglose le quitamos la LINEA de REGULARIZACION IT MES ANTERIOR
                        Dim DesgloseRegularizacion As IEnumerable(Of NOMINATRABAJADORLINEADESGLOSE) =
                            PrestacionesCompensar.NOMINATRABAJADORLINEADESGLOSE.Where(Function(x) x.DESCRIPCIONCONCEPTO = "PRESTACIONES ECONÓMICAS POR IT A COMPENSAR REGULARIZACION IT MES ANTERIOR")
                        Dim Sumadesglose As Decimal = DesgloseRegularizacion.Sum(Function(x) x.TOTALRETRIBUCIONES)
                        BaseItComp = PrestacionesCompensar.TOTALRETRIBUCIONES - Sumadesglose
                    End If
                End If
                ' When the IT benefit and the compensable benefit together make up the whole
                ' accrued pay, no ordinary base is sent.
                If BaseIt + BaseItComp = inf.TOTALDEVENGADO Then BASECC = 0
            Else
                BaseIt = 0
            End If
            ' Arrears go out on their own 0011 line, so they are taken out of the base. This can
            ' make BASECC zero or negative, and then no 0001 line is written.
            BASECC = BASECC - SumaOtrasAtrasos

            If inf.NOMINAS.TIPONOMINA.DESCRIPCION.Contains("COMPLEMENTARIA") = False Then
                'La linea de Trabajador
                linea = "TRB" & inf.PERSONAS.NUMEROAFILIACIONMUTUA & " ".PadLeft(55, " ")
                ficheroCRA.WriteLine(linea)

                'Las de Regulaziones de Cotización
                linea = "" 'Si hay diferencia en la BASE
                ' Rounding to cents first keeps the cents figure whole, so 1234.56 is written as
                ' 000123456. SumTraInc only adds up the tramos that are compared with BaseCot at
                ' the end.
                If BASECC > 0 And Not inf.PERIODOSSILTRA.Any(Function(x) x.EXCLUIDOTCPATRONAL = True) Then
                    BASECC = Math.Round(BASECC, 2, MidpointRounding.AwayFromZero)
                    linea = "CRE0001I" & (BASECC * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                    ficheroCRA.WriteLine(linea)
                    Dim DatosFichero As New DatosFicherosCra
                    DatosFichero.TipoTramoCra = "0001"
                    DatosFichero.DescripcionTramoCra = "RETRIBUCIONES NO INCLUIDAS EN OTROS APARTADOS"
                    DatosFichero.ExentoSioNo = "NO " & Modi
                    DatosFichero.ImporteTramoCra = BASECC
                    RESPERNOMINA.Add(DatosFichero)
                    NOMINAPERSONACRA.SumTraInc += DatosFichero.ImporteTramoCra
                End If

                '0011
                'Para los Atrasos
                If SumaOtrasAtrasos > 0 And Modi = "M" And Not inf.PERIODOSSILTRA.Any(Function(x) x.EXCLUIDOTCPATRONAL = True) Then
                    ' Arrears are sent under 0011 only when Modi is M, always with modifier B, and
                    ' they are not added to SumTraInc.
                    SumaOtrasAtrasos = Math.Round(SumaOtrasAtrasos, 2, MidpointRounding.AwayFromZero)
                    linea = "CRE0011I" & (SumaOtrasAtrasos * 100).ToString.PadLeft(9, "0") & "B" & "".PadLeft(52, " ")
                    ficheroCRA.WriteLine(linea)
                    Dim DatosFichero As New DatosFicherosCra
                    DatosFichero.TipoTramoCra = "0011"
                    DatosFichero.DescripcionTramoCra = "RETRIBUCIÓN POR ATRASOS.NORMATIVA"
                    DatosFichero.ExentoSioNo = "NO B"
                    DatosFichero.ImporteTramoCra = SumaOtrasAtrasos
                    RESPERNOMINA.Add(DatosFichero)
                End If

                'Las de Regularizaciones de Prestaciones
                'Si hay diferencia en la BaseIT
                If Baseit > 0 Then
                    ' The IT improvement line is exempt and stays out of SumTraInc. RES keeps the
                    ' unrounded BASEIT, while the file gets it rounded to cents.
                    linea = "CRE0055E" & (Math.Round(Baseit, 2, MidpointRounding.AwayFromZero) * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                    ficheroCRA.WriteLine(linea)
                    Dim DatosFichero As New DatosFicherosCra
                    DatosFichero.TipoTramoCra = "0055"
                    DatosFichero.DescripcionTramoCra = "MEJORAS PRESTACIONES SS INCAPACIDAD TEMPORAL"
                    DatosFichero.ExentoSioNo = "SI " & Modi
                    DatosFichero.ImporteTramoCra = Baseit
                    RESPERNOMINA.Add(DatosFichero)
                End If


                ' Loans in kind: the old rules send the full amount. The new rules prorate it by
                ' the payroll days left after unpaid permissions and strike days, so 60 / 30 * (30
                ' - 3 - 0) = 54.00.
                Dim HayIDR As Integer = inf.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION = "PRESTAMO").Count
                If HayIDR > 0 Then
                    Dim DatosFichero As New DatosFicherosCra
                    DatosFichero.TipoTramoCra = "0021"
                    DatosFichero.DescripcionTramoCra = "R.ESPECIES PRESTAMO TIPO INTERES LEGAL"
                    DatosFichero.ExentoSioNo = "NO " & Modi
                    If Antiguo Then
                        DatosFichero.ImporteTramoCra = CType(inf.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION = "PRESTAMO").Sum(Function(x) x.IMPORTE), Double)
                    Else
                        DatosFichero.ImporteTramoCra = Math.Round(CDbl(inf.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION = "PRESTAMO").Sum(Function(x) x.IMPORTE) / TotalDias * (TotalDias - inf.DIASPERMISOSSINRETRIBUIR - CREDiasDeHuelga)), 2, MidpointRounding.AwayFromZero)
                        ' For one fixed NIF and payroll month, a fixed amount replaces the
                        ' computed one. The same pattern recurs for the other in-kind and prorata
                        ' amounts below.
                        If inf.PERSONAS.NIF = "00000001R" And inf.NOMINAS.AÑO = 2020 And inf.NOMINAS.MES = 12 Then
                            DatosFichero.ImporteTramoCra = 2.06
                        End If
                    End If
                    RESPERNOMINA.Add(DatosFichero)
                    linea = "CRE0021I" & (DatosFichero.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                    ficheroCRA.WriteLine(linea)
                    NOMINAPERSONACRA.SumTraInc += DatosFichero.ImporteTramoCra
                End If

                ' 0013 covers in-kind payments other than loans. It is prorated the same way as
                ' loans under the new rules.
                Dim HayRE As Integer = inf.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION <> "PRESTAMO").Count
                Dim HayDietas As Boolean = False
                ' Meals recorded in OTRASRETRIBUCIONES for the same person, year and month are
                ' enough on their own to produce a 0013 line.
                HayDietas = bd.OTRASRETRIBUCIONES.Any(Function(x) x.IDPERSONA = inf.IDPERSONA AndAlso x.AÑO = inf.AÑONOMINA AndAlso x.MES = inf.MESNOMINA AndAlso x.DESCRIPCION = "COMIDAS")
                If HayRE > 0 Or HayDietas Then
                    Dim DatosFichero As New DatosFicherosCra
                    DatosFichero.TipoTramoCra = "0013"
                    DatosFichero.DescripcionTramoCra = "R.ESPECIES NO INCLUIDAS EN OTRO APARTADO"
                    DatosFichero.ExentoSioNo = "NO " & Modi
                    If Antiguo Then
                        DatosFichero.ImporteTramoCra = CType(inf.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION <> "PRESTAMO").Sum(Function(x) x.IMPORTE), Double)
                    Else
                        DatosFichero.ImporteTramoCra = Math.Round(CDbl(inf.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION <> "PRESTAMO").Sum(Function(x) x.IMPORTE) / TotalDias * (TotalDias - inf.DIASPERMISOSSINRETRIBUIR - CREDiasDeHuelga)), 2, MidpointRounding.AwayFromZero)
                        If inf.PERSONAS.NIF = "00000001R" And inf.NOMINAS.AÑO = 2020 And inf.NOMINAS.MES = 12 Then
                            DatosFichero.ImporteTramoCra = 29.14
                        End If
                        ' For another fixed NIF and month, the payslip's own in-kind contribution
                        ' total is used.
                        If inf.MESNOMINA = 8 And inf.AÑONOMINA = 2020 And inf.PERSONAS.NIF = "00000002W" Then
                            DatosFichero.ImporteTramoCra = inf.TOTALSEGURIDADSOCIALPAGOENESPECIE
                        End If
                    End If
                    ' The meal amount is added after any proration or override, so it is always
                    ' sent in full.
                    If HayDietas Then
                        DatosFichero.ImporteTramoCra += (CType(bd.OTRASRETRIBUCIONES.Where(Function(x) x.IDPERSONA = inf.IDPERSONA AndAlso x.AÑO = inf.AÑONOMINA AndAlso x.MES = inf.MESNOMINA AndAlso x.DESCRIPCION = "COMIDAS").Sum(Function(x) x.IMPORTE), Double))
                    End If
                    RESPERNOMINA.Add(DatosFichero)
                    linea = "CRE0013I" & (DatosFichero.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                    ficheroCRA.WriteLine(linea)
                    NOMINAPERSONACRA.SumTraInc += DatosFichero.ImporteTramoCra
                End If

                Dim HayDietasMensuales As Boolean = False 'Es necesario saber si tiene dietas mensuales para no validar NO COTIZA al pago extra
                ' Monthly allowances are sent under 0042 in full, and they are not added to
                ' SumTraInc.
                HayDietasMensuales = bd.OTRASRETRIBUCIONES.Any(Function(x) x.IDPERSONA = inf.IDPERSONA AndAlso x.AÑO = inf.AÑONOMINA AndAlso x.MES = inf.MESNOMINA AndAlso x.DESCRIPCION.Trim() = "DIETAS MENSUALES")
                If HayDietasMensuales Then
                    Dim DatosFichero As New DatosFicherosCra
                    DatosFichero.TipoTramoCra = "0042"
                    DatosFichero.DescripcionTramoCra = "GASTOS DIETAS"
                    DatosFichero.ExentoSioNo = "NO " & Modi
                    DatosFichero.ImporteTramoCra = CType(bd.OTRASRETRIBUCIONES.Where(Function(x) x.IDPERSONA = inf.IDPERSONA AndAlso x.AÑO = inf.AÑONOMINA AndAlso x.MES = inf.MESNOMINA AndAlso x.DESCRIPCION.Trim() = "DIETAS MENSUALES").Sum(Function(x) x.IMPORTE), Double)
                    RESPERNOMINA.Add(DatosFichero)
                    linea = "CRE0042I" & (DatosFichero.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                    ficheroCRA.WriteLine(linea)
                End If

                'Las de Regularizaciones de Retribuciones
                'Si tiene prorrateo de extraordinarias
                If inf.PRORRATAPAGAEXTRA > 0 And Not inf.PERIODOSSILTRA.Any(Function(x) x.EXCLUIDOTCPATRONAL = True) Then
                    ' Prorated extra pay under 0004, and productivity under 0005 below, follow the
                    ' loan rule: the full amount under Antiguo, otherwise prorated by the days not
                    ' lost to unpaid permissions or strikes. Neither is sent when any period is
                    ' excluded from the employer's contribution.
                    Dim DatosFichero As New DatosFicherosCra
                    DatosFichero.TipoTramoCra = "0004"
                    DatosFichero.DescripcionTramoCra = "PAGAS EXTRAORDINARIOS PRORRATEO"
                    DatosFichero.ExentoSioNo = "NO " & Modi
                    If Antiguo Then
                        DatosFichero.ImporteTramoCra = inf.PRORRATAPAGAEXTRA
                    Else
                        DatosFichero.ImporteTramoCra = Math.Round(CDbl(inf.PRORRATAPAGAEXTRA / TotalDias * (TotalDias - inf.DIASPERMISOSSINRETRIBUIR - CREDiasDeHuelga)), 2, MidpointRounding.AwayFromZero)
                        If inf.PERSONAS.NIF = "00000001R" And inf.NOMINAS.AÑO = 2020 And inf.NOMINAS.MES = 12 Then
                            DatosFichero.ImporteTramoCra = 390.02
                        End If
                    End If

                    RESPERNOMINA.Add(DatosFichero)
                    linea = "CRE0004I" & (DatosFichero.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                    ficheroCRA.WriteLine(linea)
                    NOMINAPERSONACRA.SumTraInc += DatosFichero.ImporteTramoCra
                End If

                'Si tiene prorrateo de PaseEspecial
                If inf.PRORRATAPRODUCTIVIDAD > 0 And Not inf.PERIODOSSILTRA.Any(Function(x) x.EXCLUIDOTCPATRONAL = True) Then
                    Dim DatosFichero As New DatosFicherosCra
                    DatosFichero.TipoTramoCra = "0005"
                    DatosFichero.DescripcionTramoCra = "RET,DIST PAGA EXTRAORDINARIA SUP.MES.PRORRATEO"
                    DatosFichero.ExentoSioNo = "NO " & Modi
                    If Antiguo Then
                        DatosFichero.ImporteTramoCra = inf.PRORRATAPRODUCTIVIDAD
                    Else
                        DatosFichero.ImporteTramoCra = Math.Round(CDbl(inf.PRORRATAPRODUCTIVIDAD / TotalDias * (TotalDias - inf.DIASPERMISOSSINRETRIBUIR - CREDiasDeHuelga)), 2, MidpointRounding.AwayFromZero)
                        If inf.PERSONAS.NIF = "00000001R" And inf.NOMINAS.AÑO = 2020 And inf.NOMINAS.MES = 12 Then
                            DatosFichero.ImporteTramoCra = 134.07
                        End If
                    End If
                    RESPERNOMINA.Add(DatosFichero)
                    linea = "CRE0005I" & (DatosFichero.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                    ficheroCRA.WriteLine(linea)
                    NOMINAPERSONACRA.SumTraInc += DatosFichero.ImporteTramoCra
                End If

                ' If the same person has a deputy settlement payslip for the same year and month,
                ' its in-kind, mileage and stay amounts are added here without proration.
                If bd.NOMINATRABAJADORCABECERA.Any(Function(x) x.IDPERSONA = inf.PERSONAS.IDPERSONA _
                                                   And x.AÑONOMINA = inf.AÑONOMINA _
                                                   And x.MESNOMINA = inf.MESNOMINA _
                                                   And x.ESLIQUIDACIONDIPUTADO) Then
                    Dim linea2 As NOMINATRABAJADORCABECERA = bd.NOMINATRABAJADORCABECERA.First(Function(x) x.IDPERSONA = inf.PERSONAS.IDPERSONA _
                                                                               And x.AÑONOMINA = inf.AÑONOMINA _
                                                                               And x.MESNOMINA = inf.MESNOMINA _
                                                                               And x.ESLIQUIDACIONDIPUTADO)
                    Dim HayIDRFebrero As Integer = linea2.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION = "PRESTAMO").Count
                    If HayIDRFebrero > 0 Then
                        Dim DatosFichero As New DatosFicherosCra
                        DatosFichero.TipoTramoCra = "0021"
                        DatosFichero.DescripcionTramoCra = "R.ESPECIES PRESTAMO TIPO INTERES LEGAL"
                        DatosFichero.ExentoSioNo = "NO " & Modi
                        DatosFichero.ImporteTramoCra = CType(linea2.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION = "PRESTAMO").Sum(Function(x) x.IMPORTE), Double)
                        RESPERNOMINA.Add(DatosFichero)
                        linea = "CRE0021I" & (DatosFichero.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                        ficheroCRA.WriteLine(linea)
                        NOMINAPERSONACRA.SumTraInc += DatosFichero.ImporteTramoCra
                    End If
                    Dim HayRENomina2 As Integer = linea2.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION <> "PRESTAMO").Count
                    If HayRENomina2 > 0 Then
                        Dim DatosFichero2 As New DatosFicherosCra
                        DatosFichero2.TipoTramoCra = "0013"
                        DatosFichero2.DescripcionTramoCra = "R.ESPECIES NO INCLUIDAS EN OTRO APARTADO"
                        DatosFichero2.ExentoSioNo = "NO " & Modi
                        DatosFichero2.ImporteTramoCra = CType(linea2.NOMINATRABAJADORPAGOESPECIE.Where(Function(x) x.DESCRIPCION <> "PRESTAMO").Sum(Function(x) x.IMPORTE), Double)
                        ' In-kind amounts from the settlement payslip are only sent when they are
                        ' positive.
                        If DatosFichero2.ImporteTramoCra > 0 Then
                            RESPERNOMINA.Add(DatosFichero2)
                            linea = "CRE0013I" & (DatosFichero2.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                            ficheroCRA.WriteLine(linea)
                            NOMINAPERSONACRA.SumTraInc += DatosFichero2.ImporteTramoCra
                        End If
                    End If
                    ' The KILOMETROS and ESTANCIA Y MANUTENCION concepts must exist by name, or
                    ' First throws. Their totals go out as exempt lines and are not added to
                    ' SumTraInc.
                    Dim KilometrosNomina As Integer = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "KILOMETROS").IDCONCEPTOSGENERALES
                    Dim HayKilometros As Boolean = linea2.NOMINATRABAJADORLINEA.Any(Function(x) x.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = KilometrosNomina)
                    If HayKilometros Then
                        Dim DatosFichero2 As New DatosFicherosCra
                        DatosFichero2.TipoTramoCra = "0050"
                        DatosFichero2.DescripcionTramoCra = "GASTOS DE LOCOMOCIÓN SIN JUSTIFICAR"
                        DatosFichero2.ExentoSioNo = "SI " & Modi
                        DatosFichero2.ImporteTramoCra = CType(linea2.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = KilometrosNomina).Sum(Function(x) x.TOTALRETRIBUCIONES), Double)
                        RESPERNOMINA.Add(DatosFichero2)
                        linea = "CRE0050E" & (DatosFichero2.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                        ficheroCRA.WriteLine(linea)
                    End If
                    Dim EstanciaNomina As Integer = bd.CONCEPTOSGENERALES.First(Function(x) x.NOMBRE.Trim = "ESTANCIA Y MANUTENCION").IDCONCEPTOSGENERALES
                    Dim HayEstancia As Boolean = linea2.NOMINATRABAJADORLINEA.Any(Function(x) x.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = EstanciaNomina)
                    If HayEstancia Then
                        Dim DatosFichero2 As New DatosFicherosCra
                        DatosFichero2.TipoTramoCra = "0042"
                        DatosFichero2.DescripcionTramoCra = "GASTOS DE ESTANCIA"
                        DatosFichero2.ExentoSioNo = "SI " & Modi
                        DatosFichero2.ImporteTramoCra =
                            CType(linea2.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = EstanciaNomina).Sum(Function(x) x.TOTALRETRIBUCIONES), Double)
                        RESPERNOMINA.Add(DatosFichero2)
                        linea = "CRE0042E" & (DatosFichero2.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                        ficheroCRA.WriteLine(linea)
                    End If
                End If
            Else
                ' In a complementary payroll, a worker appears only if a COTIZACION SEGURIDAD
                ' SOCIAL line has nonzero deductions. Lines are written only when the first such
                ' line's deductions are positive.
                If inf.NOMINATRABAJADORLINEA.Any(Function(y) y.DESCRIPCIONCONCEPTO.Contains("COTIZACION SEGURIDAD SOCIAL") And y.TOTALDEDUCCIONES <> 0) Then
                    If inf.NOMINATRABAJADORLINEA.First(Function(y) y.DESCRIPCIONCONCEPTO.Contains("COTIZACION SEGURIDAD SOCIAL")).TOTALDEDUCCIONES > 0 Then
                        Dim modidatostrabajador As String = "M"
                        ' The modifier becomes C when any payslip of the person matches inf.ING.
                        ' Two named complementary payrolls always keep M.
                        If inf.PERSONAS.NOMINATRABAJADORCABECERA.Any(AddressOf inf.ING) Then modidatostrabajador = "C"
                        If inf.NOMINAS.DESCRIPCION = "ENERO 2024 COMPLEMENTARIA 3" OrElse inf.NOMINAS.DESCRIPCION = "ENERO 2025 COMPLEMENTARIA" Then
                            modidatostrabajador = "M"
                        End If
                        'La linea de Trabajador
                        linea = "TRB" & inf.PERSONAS.NUMEROAFILIACIONMUTUA & " ".PadLeft(55, " ")
                        ficheroCRA.WriteLine(linea)

                        'Las de Regulaziones de Cotización
                        linea = "" 'Si hay diferencia en la BASE de Cotizar
                        ' The whole complementary base, which is the line's IMPORTE, goes out as
                        ' arrears under 0011 and replaces SumaOtrasAtrasos.
                        SumaOtrasAtrasos = inf.NOMINATRABAJADORLINEA.First(Function(y) y.DESCRIPCIONCONCEPTO.Contains("COTIZACION SEGURIDAD SOCIAL")).IMPORTE
                        SumaOtrasAtrasos = Math.Round(SumaOtrasAtrasos, 2, MidpointRounding.AwayFromZero)
                        linea = "CRE0011I" & (SumaOtrasAtrasos * 100).ToString.PadLeft(9, "0") & modidatostrabajador & "".PadLeft(52, " ")
                        ficheroCRA.WriteLine(linea)

                        Dim DatosFichero As New DatosFicherosCra
                        DatosFichero.TipoTramoCra = "0011"
                        DatosFichero.DescripcionTramoCra = "RETRIBUCIÓN POR ATRASOS.NORMATIVA"
                        DatosFichero.ExentoSioNo = "NO " & modidatostrabajador
                        DatosFichero.ImporteTramoCra = SumaOtrasAtrasos
                        RESPERNOMINA.Add(DatosFichero)
                    End If

                    '3 Enero 2024 con Salario Mes Anterior
                    If inf.NOMINAS.DESCRIPCION = "ENERO 2024 COMPLEMENTARIA 3" OrElse inf.NOMINAS.DESCRIPCION = "ENERO 2025 COMPLEMENTARIA" Then
                        ' For those two named payrolls, the prorated extra pay is sent in full,
                        ' without proration by days, and it is not added to SumTraInc.
                        If inf.PRORRATAPAGAEXTRA > 0 Then
                            Dim DatosFichero As New DatosFicherosCra
                            ' Modi is the parameter itself, so from here on every later payslip in
                            ' lis also writes B as its modifier.
                            Modi = "B"
                            DatosFichero.TipoTramoCra = "0004"
                            DatosFichero.DescripcionTramoCra = "PAGAS EXTRAORDINARIOS PRORRATEO"
                            DatosFichero.ExentoSioNo = "NO " & Modi
                            DatosFichero.ImporteTramoCra = inf.PRORRATAPAGAEXTRA
                            RESPERNOMINA.Add(DatosFichero)
                            linea = "CRE0004I" & (DatosFichero.ImporteTramoCra * 100).ToString.PadLeft(9, "0") & Modi & "".PadLeft(52, " ")
                            ficheroCRA.WriteLine(linea)
                        End If
                    End If
                Else
                    ' Otherwise, only a positive additional solidarity contribution puts the
                    ' worker in the file.
                    If inf.NOMINATRABAJADORLINEA.Any(Function(y) y.DESCRIPCIONCONCEPTO.Contains("COTIZACION ADICIONAL SOLIDARIDAD") And y.TOTALDEDUCCIONES <> 0) Then
                        If inf.NOMINATRABAJADORLINEA.First(Function(y) y.DESCRIPCIONCONCEPTO.Contains("COTIZACION ADICIONAL SOLIDARIDAD")).TOTALDEDUCCIONES > 0 Then
                            Dim modidatostrabajador As String = "M"
                            ' Here the modifier becomes C when any payslip of the person matches
                            ' inf.inh.
                            If inf.PERSONAS.NOMINATRABAJADORCABECERA.Any(AddressOf inf.inh) Then modidatostrabajador = "C"

                            'La linea de Trabajador
                            linea = "TRB" & inf.PERSONAS.NUMEROAFILIACIONMUTUA & " ".PadLeft(55, " ")
                            ficheroCRA.WriteLine(linea)

                            'Las de Regulaziones de Cotización
                            linea = "" 'Si hay diferencia en la BASE de Cotizar
                            If inf.NOMINATRABAJADORLINEA.Any(Function(y) y.DESCRIPCIONCONCEPTO.Contains("COTIZACION ADICIONAL SOLIDARIDAD")) Then
                                ' The 0011 amount is the sum of tramo codes 497 to 499 in the
                                ' earliest SILTRA period, if that sum is positive. Otherwise the
                                ' arrears computed at the start are sent. At least one period must
                                ' exist.
                                Dim BajaIt As PERIODOSSILTRA = inf.PERIODOSSILTRA.OrderBy(Function(x) x.FECHAINICIO).First
                                Dim Solidaridad As Decimal = BajaIt.TRAMOSSILTRA.Where(Function(x) x.TIPOSTRAMOS.CODIGO = "497" OrElse
                                                                                        x.TIPOSTRAMOS.CODIGO = "498" OrElse
                                                                                        x.TIPOSTRAMOS.CODIGO = "499").Sum(Function(x) x.IMPORTE)
                                If Solidaridad > 0 Then SumaOtrasAtrasos = Solidaridad
                            End If
                            SumaOtrasAtrasos = Math.Round(SumaOtrasAtrasos, 2, MidpointRounding.AwayFromZero)
                            linea = "CRE0011I" & (SumaOtrasAtrasos * 100).ToString.PadLeft(9, "0") & modidatostrabajador & "".PadLeft(52, " ")
                            ficheroCRA.WriteLine(linea)

                            Dim DatosFichero As New DatosFicherosCra
                            DatosFichero.TipoTramoCra = "0011"
                            DatosFichero.DescripcionTramoCra = "RETRIBUCIÓN POR ATRASOS.NORMATIVA"
                            DatosFichero.ExentoSioNo = "NO " & modidatostrabajador
                            DatosFichero.ImporteTramoCra = SumaOtrasAtrasos
                            RESPERNOMINA.Add(DatosFichero)
                        End If
                    End If
                End If

            End If
            Dim DiasFinMesSilKM As Integer = 0
            ' A payroll that ends on day 28 counts one day less in the topped-base check below.
            If inf.NOMINAS.FECHAFIN.Value.Day = 28 Then
                DiasFinMesSilKM = -1
            End If

            NOMINAPERSONACRA.NumeroAfiliacion = inf.NOMINAS.DESCRIPCION
            NOMINAPERSONACRA.TramosCra = RESPERNOMINA
            ' Diferencia compares the reported base with the tramos added to SumTraInc. A negative
            ' value means those tramos exceed the base.
            NOMINAPERSONACRA.Diferencia = Math.Round(NOMINAPERSONACRA.BaseCot - NOMINAPERSONACRA.SumTraInc, 2, MidpointRounding.AwayFromZero)
            ' ImporteADescontar is the maximum base for the counted days, capped at 30 days: a
            ' maximum of 4500 with 20 days gives 150 * 20 = 3000.
            Dim ImporteADescontar As Decimal = (MAXIMASS / 30) * Math.Min(30, CInt(inf.DIASEFECTIVOS + inf.DIASENFERMOS + DiasFinMesSilKM))
            Dim BaseTopeSilTra As Boolean = NOMINAPERSONACRA.BaseCot = Math.Round(Double.Parse(ImporteADescontar), 2, MidpointRounding.AwayFromZero)


            ' The base counts as topped if it equals that prorated maximum, or if it equals the
            ' yearly maximum minus one cent.
            If BaseTopeSilTra Or NOMINAPERSONACRA.BaseCot = Math.Round(Double.Parse(CType(MAXIMASS, Double) - 0.01), 2, MidpointRounding.AwayFromZero) Then
                NOMINAPERSONACRA.Mensaje = "BASE TOPADA"
            Else
                'Tiene diferencia la banse
                If NOMINAPERSONACRA.Diferencia < 0 And SumaIxHyDHyFyHM = True Then
                    NOMINAPERSONACRA.DiferenciaAlTope = Math.Round(Math.Min(Double.Parse(MAXIMASS.Value), Double.Parse(NOMINAPERSONACRA.BaseCot + (NOMINAPERSONACRA.Diferencia * -1))) - Double.Parse(NOMINAPERSONACRA.BaseCot), 2, MidpointRounding.AwayFromZero)
                    If NOMINAPERSONACRA.DiferenciaAlTope > 0 Then
                        NOMINAPERSONACRA.DiferenciaAlTope = Math.Min(Math.Abs(NOMINAPERSONACRA.Diferencia), Math.Abs(NOMINAPERSONACRA.DiferenciaAlTope))
                        NOMINAPERSONACRA.Mensaje = "Hay Dietas CRA que se incoorporaron despues de mandar las Bases (Diferencia a Regularizar:" & NOMINAPERSONACRA.DiferenciaAlTope.ToString & ")"
                    Else
                        NOMINAPERSONACRA.Mensaje = "BASE TOPADA"
                        NOMINAPERSONACRA.DiferenciaAlTope = 0
                    End If
                End If
                ' A negative difference on a base that is not topped is checked as follows. The
                ' base is scaled to 30 days, the excess is added, and the result is capped at the
                ' maximum. The gain over BaseCot, limited to the difference, is reported only when
                ' there are arrears; otherwise the base is treated as topped.
                If NOMINAPERSONACRA.Diferencia < 0 And SumaIxHyDHyFyHM = False Then
                    NOMINAPERSONACRA.DiferenciaAlTope = Math.Round(Math.Min(Double.Parse(MAXIMASS.Value), Double.Parse(((NOMINAPERSONACRA.BaseCot / (inf.DIASEFECTIVOS + inf.DIASENFERMOS + DiasFinMesSilKM)) * 30) + (NOMINAPERSONACRA.Diferencia * -1))) - Double.Parse(NOMINAPERSONACRA.BaseCot), 2, MidpointRounding.AwayFromZero)
                    If NOMINAPERSONACRA.DiferenciaAlTope > 0 And Not SumaOtrasAtrasos = 0 Then
                        NOMINAPERSONACRA.DiferenciaAlTope = Math.Min(Math.Abs(NOMINAPERSONACRA.Diferencia), Math.Abs(NOMINAPERSONACRA.DiferenciaAlTope))
                        NOMINAPERSONACRA.Mensaje = "Hay Atrasos mal informados en los ficheros CRA, mandar de nuevo CRA modificado (Diferencia a Regularizar:" & NOMINAPERSONACRA.DiferenciaAlTope.ToString & ")"
                    Else
                        NOMINAPERSONACRA.Mensaje = "BASE TOPADA"
                        NOMINAPERSONACRA.DiferenciaAlTope = 0
                    End If
                End If
            End If

            ' Every payslip in lis adds exactly one entry to RES, whether or not it wrote any
            ' lines.
            RES.Add(NOMINAPERSONACRA)
            ' Runs for every payslip, including topped ones and those with a non-negative
            ' difference, so DiferenciaAlTope never exceeds the absolute difference.
            NOMINAPERSONACRA.DiferenciaAlTope = Math.Min(Math.Abs(NOMINAPERSONACRA.Diferencia), Math.Abs(NOMINAPERSONACRA.DiferenciaAlTope))
        Next
        ' Close flushes the buffered lines to Fichero, once every payslip has been written.
        ficheroCRA.Close()
    End Sub

End Module
