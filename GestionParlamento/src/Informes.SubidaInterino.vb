' Builds a spreadsheet of pay differences for people of the TIPPER.INTERINO type, taken from every
' SITNOM.ACUMULADA payroll of type TIPONOM.N in one fixed year. It loads an Xls template from
' PLANTILLAS and resolves enumeration and general-concept ids by code or description. It then
' walks each person's payroll headers in month order and writes one row per month. For each
' retribution concept, that row holds the amount paid, a recomputed amount and their difference,
' and each difference is added to a per-person running total. After a person's months it writes a
' yellow total row, and at the end it saves the workbook to a fixed local file and confirms with a
' message box; any exception is shown in a message box instead.
Imports System.IO
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports norbeno.Extensiones

Partial Public Class Informes

    ''' <summary>
    ''' Takes no input and returns nothing: the saved workbook is the only result. Many lookups use
    ''' First, which throws when nothing matches. This covers the template code, each enumeration
    ''' code, each concept description, each group id and each job post. Any such exception ends the
    ''' run through the Catch block, so all of these rows must exist before calling.
    ''' </summary>
    Public Shared Sub SubidaInterino()
        Try
            ' Opens a data context on the first entry of Comun.dcn.BasesDatos with error-level
            ' logging. The Using keeps it open for the whole report, because lazy navigation
            ' properties such as NOMINAS, PERSONAS and NOMINATRABAJADORLINEA are read inside the
            ' loops. It closes after the save, or when an exception leaves the block.
            Using db = bdParlamento.Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), NivelLogs.Errores, "", "")
            Dim wb As Workbook = New Workbook()
            ' Template bytes come from the PLANTILLAS row with code ATRSUBFUN. Every value below
            ' goes into the first worksheet by fixed column letters from A to AQ, so the
            ' template's columns must keep that layout. The same legacy Xls format is used to load
            ' it here and to save it at the end.
            Dim bin() As Byte = (From x As PLANTILLAS In db.PLANTILLAS Where x.CODIGO = "ATRSUBFUN").First.FICHEROS.FICHERO
            wb.LoadDocument(bin, DocumentFormat.Xls)

            ' Last sheet row written so far. Starting at 1 leaves row 1 to the template, because
            ' the counter is raised before every write and the first data row lands in row 2. It
            ' is never reset, so all people share one continuous run of rows.
            Dim iFila = 1
            Dim idTipoPersonal = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION
            Dim idTipoFuncionario = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.CODIGO = "TIPPER.FUNCIONARIO").First.IDENUMERACION
            Dim idTipoEventual = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.CODIGO = "TIPPER.EVENTUAL").First.IDENUMERACION
            ' Only the interim type, the accumulated situation and the TIPONOM.N payroll type ids
            ' take part in the payroll filters below. A missing code makes First throw before any
            ' row is written.
            Dim idTipoInterino = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.CODIGO = "TIPPER.INTERINO").First.IDENUMERACION
            Dim idTipoLaboral = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.CODIGO = "TIPPER.LABORAL").First.IDENUMERACION
            Dim idTipoPolicia = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.CODIGO = "TIPPER.DIPASIG").First.IDENUMERACION
            Dim idSituacionAcumulada = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.CODIGO = "SITNOM.ACUMULADA").First.IDENUMERACION
            Dim idTipoNominaN = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.CODIGO = "TIPONOM.N").First.IDENUMERACION

            ' Every general concept is loaded into memory once, so the description lookups below
            ' run against the list rather than querying each time. Each resolved id later decides
            ' which branch of the per-line loop handles a payroll line. The exact-match lookups
            ' compare untrimmed descriptions, so trailing spaces in the table make them throw.
            Dim conceptosGenerales = db.CONCEPTOSGENERALES.ToList
            Dim idConceptoSueldo = conceptosGenerales.First(Function(x) x.DESCRIPCION = "SUELDO").IDCONCEPTOSGENERALES
            Dim idConceptoComplDestino = conceptosGenerales.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DESTINO").IDCONCEPTOSGENERALES
            Dim idConceptoComplEspecifico = conceptosGenerales.First(Function(x) x.DESCRIPCION = "COMPLEMENTO ESPECIFICO").IDCONCEPTOSGENERALES
            ' Unlike its neighbours, this lookup trims the description and takes the last match in
            ' list order. If several rows read the same once trimmed, the one loaded last decides
            ' which lines count as monthly administration triennia.
            Dim idConceptoTrieniosAdminsitracion = conceptosGenerales.Last(Function(x) x.DESCRIPCION.Trim = "TRIENIOS ADMINISTRACION").IDCONCEPTOSGENERALES
            Dim idConceptoTrieniosParlamento = conceptosGenerales.First(Function(x) x.DESCRIPCION = "TRIENIOS PARLAMENTO").IDCONCEPTOSGENERALES
            Dim idConceptoSueldoExtra = conceptosGenerales.First(Function(x) x.DESCRIPCION = "SUELDO EXTRA").IDCONCEPTOSGENERALES
            Dim idConceptoComplDestinoExtra = conceptosGenerales.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DESTINO EXTRA").IDCONCEPTOSGENERALES
            Dim idConceptoComplEspecificoExtra = conceptosGenerales.First(Function(x) x.DESCRIPCION = "COMPLEMENTO ESPECIFICO EXTRA").IDCONCEPTOSGENERALES
            Dim idConceptoComplAntig = conceptosGenerales.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD").IDCONCEPTOSGENERALES
            Dim idConceptoComplAntigExtra = conceptosGenerales.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD EXTRA").IDCONCEPTOSGENERALES
            Dim idConceptoTrieniosAdminsitracionExtra = conceptosGenerales.First(Function(x) x.DESCRIPCION = "TRIENIOS ADMINISTRACION EXTRA").IDCONCEPTOSGENERALES
            Dim idConceptoTrieniosParlamentoExtra = conceptosGenerales.First(Function(x) x.DESCRIPCION = "TRIENIOS PARLAMENTO EXTRA").IDCONCEPTOSGENERALES

            ' Selects every payroll header of an interim-type person on an accumulated TIPONOM.N
            ' payroll of the fixed year, then groups the headers by person id. Only each group's
            ' key is used below, and each person's headers are queried again with the same filter.
            Dim listaAgrupadoPersona = db.NOMINATRABAJADORCABECERA.
                                        Where(Function(x) x.PERSONAS.IDTIPO = idTipoInterino _
                                                          And x.NOMINAS.IDSITUACIONNOMINA = idSituacionAcumulada _
                                                          And x.NOMINAS.IDTIPO = idTipoNominaN _
                                                          And x.NOMINAS.AÑO = 2018).
                                        OrderBy(Function(x) x.PERSONAS.APELLIDOS).
                                        GroupBy(Function(x) x.IDPERSONA).ToList
            ' All enumerations are loaded into tiposPersonal once. Every later group lookup by
            ' IDENUMERACION searches this in-memory list instead of the database.
            Dim tiposPersonal = (From n In db.ENUMERACIONES Select n).ToList
            Dim PrecioPrimerTrienioA1 = (From n In tiposPersonal Where n.CODIGO = "NOM.TMXSS").First.VALORNUMERICO1
            Dim PrecioTrieniosAdmin = (From n In tiposPersonal Where n.CODIGO = "NOM.TMISS").First.VALORNUMERICO1
            Dim PrecioTrieniosParlamento = (From n In tiposPersonal Where n.CODIGO = "NOM.CSSU").First.VALORNUMERICO1
            Dim PrecioDiferenciaTrieniosAdmin = (From n In tiposPersonal Where n.CODIGO = "NOM.CDSU").First.VALORNUMERICO1
            Dim ImporteComplPuesto3Trienios = (From n In tiposPersonal Where n.CODIGO = "NOM.CFPR").First.VALORNUMERICO1
            Dim ImporteTrieniosParlamentos = (From n In tiposPersonal Where n.CODIGO = "NOM.PTRP").First.VALORNUMERICO1

            ' Per-triennium unit amounts, multiplied by counts of triennia. _0224, _2226, _2039,
            ' _2037 and _1224 serve the monthly administration triennia and TIPO A differences of
            ' the monthly seniority complement. _0228 to _2237 serve the monthly Parliament
            ' triennia and TIPO P differences. _1228 to _1224_1 serve the extra-pay administration
            ' triennia and extra TIPO A differences. _0238 to _2237_1 serve the extra-pay
            ' Parliament triennia and extra TIPO P differences.
            Dim _0224 As Double = 44.18
            Dim _2226 As Double = 36.02
            Dim _2039 As Double = 27.26
            Dim _2037 As Double = 18.55
            Dim _1224 As Double = 13.96
            Dim _0228 As Double = 80.38
            Dim _2228 As Double = 69.51
            Dim _2234 As Double = 52.19
            Dim _2339 As Double = 43.43
            Dim _2237 As Double = 39.75
            Dim _1228 As Double = 27.26
            Dim _1233 As Double = 26.26
            Dim _1239 As Double = 23.54
            Dim _1237 As Double = 18.37
            Dim _1224_1 As Double = 13.96
            Dim _0238 As Double = 49.6
            Dim _2238 As Double = 50.67
            Dim _2244 As Double = 45.07
            Dim _2343 As Double = 43.01
            Dim _2237_1 As Double = 39.16

            ' One pass per person. The twelve totals below collect, month after month, the
            ' difference between recomputed and paid amounts for each concept. They are written
            ' only on the person's total row.
            For Each grupoPersona In listaAgrupadoPersona.ToList
                Dim totalSueldo As Double = 0
                Dim totalComplDestino As Double = 0
                Dim totalComplEspecifico As Double = 0
                Dim totalSueldoExtra As Double = 0
                Dim totalComplDestinoExtra As Double = 0
                Dim totalComplEspecificoExtra As Double = 0
                Dim totalTrieniosAdmin As Double = 0
                Dim totalTrieniosAdminExtra As Double = 0
                Dim totalTrieniosParlamento As Double = 0
                Dim totalTrieniosParlamentoExtra As Double = 0
                Dim totalComplAntig As Double = 0
                Dim totalComplAntigExtra As Double = 0

                Dim idPersona = grupoPersona.Key
                ' Person loaded separately from the monthly headers. Its level, latest job post,
                ' Parliament triennium counts and identity fields are used as person-wide values.
                ' Most monthly figures come from each header's own PERSONAS instead.
                Dim persona = db.PERSONAS.First(Function(x) x.IDPERSONA = idPersona)
                Dim puestosTrabajo = persona.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last

                ' Same filter as the grouping query, narrowed to this person and ordered by month,
                ' so rows appear chronologically. The order also matters because factor16 carries
                ' from one month to the next.
                Dim oListaNominasPersona = db.NOMINATRABAJADORCABECERA.
                                              Where(Function(x) x.IDPERSONA = grupoPersona.Key _
                                                               And x.NOMINAS.IDTIPO = idTipoNominaN _
                                                               And x.NOMINAS.IDSITUACIONNOMINA = idSituacionAcumulada _
                                                               And x.NOMINAS.AÑO = 2018).OrderBy(Function(x) x.NOMINAS.MES).ToList
                ' Row counter for this person, written to column AQ. It restarts at 0 for each
                ' person and also counts the total row, so a person with twelve months ends with
                ' 13 on the total row.
                Dim difMes = 0
                ' factor16 is the ratio of the paid extra salary to the catalogue extra salary.
                ' The SUELDO EXTRA branch sets it, and every other extra-pay branch reuses it. It
                ' starts at 1 per person and is not reset per month. An extra concept handled
                ' before any SUELDO EXTRA line therefore uses 1, or an earlier month's ratio.
                Dim factor16 As Double = 1

                ' Each header is one month's payroll for this person. Everything below is
                ' recomputed per month except the running totals, difMes and factor16.
                For Each oNominaCabeceraMes In oListaNominasPersona
                    ' Inclusive length of the payroll period in days, and both period dates must
                    ' be set because .Value throws otherwise. For example, a period from the 1st
                    ' to the 30th gives 29 + 1 = 30. This count is the denominator for the
                    ' unpaid-leave factor, for pro-rating breakdown lines and for the Parliament
                    ' triennium fraction.
                    Dim dias As Double = oNominaCabeceraMes.NOMINAS.FECHAFIN.Value.Subtract(oNominaCabeceraMes.NOMINAS.FECHAINICIO.Value).TotalDays + 1
                    Dim factMayo18 As Double = 1
                    ' Only in month 3, and only when the person has a strike record starting on
                    ' one fixed date, is the month scaled. With HORAS 0 the fixed fraction on the
                    ' next line is kept. Otherwise the factor is 1 minus hours over 217, so 14
                    ' hours gives 1 - 14/217 ≈ 0.9355.
                    If oNominaCabeceraMes.NOMINAS.MES = 3 And oNominaCabeceraMes.PERSONAS.HUELGAS.Any(Function(x) x.FECHAINICIO = New Date(2018, 3, 8)) Then
                        Dim horasHuelga = oNominaCabeceraMes.PERSONAS.HUELGAS.First(Function(x) x.FECHAINICIO = New Date(2018, 3, 8)).HORAS
                        factMayo18 = 0.967741935483871
                        If horasHuelga <> 0 Then
                            factMayo18 = CDbl(1 - horasHuelga / 217)
                        End If
                    End If
                    ' Share of the period actually paid, times the strike factor. For example, 30
                    ' days with 3 unpaid leave days and no strike gives (30 - 3) / 30 × 1 = 0.9.
                    ' Most monthly recomputed amounts are multiplied by it, while the extra-pay
                    ' concepts use factor16 instead.
                    Dim fact As Double = (dias - oNominaCabeceraMes.DIASPERMISOSSINRETRIBUIR) / dias * factMayo18

                    ' Both counters advance before writing, so each month gets its own row just
                    ' below the previous one.
                    iFila += 1
                    difMes += 1
                    wb.Worksheets(0).Cells("AQ" & iFila.ToString.Trim).Value = difMes
                    ' Columns A to F identify the row: personnel type, payroll description, NIF,
                    ' full name, group description and level. The group comes from the header's
                    ' IDGRUPOFUNCIONARIO, so it can differ from month to month.
                    wb.Worksheets(0).Cells("A" & iFila.ToString.Trim).Value = oNominaCabeceraMes.PERSONAS.TIPOPERSONALDESCRIPCION
                    wb.Worksheets(0).Cells("B" & iFila.ToString.Trim).Value = oNominaCabeceraMes.NOMINAS.DESCRIPCION
                    wb.Worksheets(0).Cells("C" & iFila.ToString.Trim).Value = oNominaCabeceraMes.PERSONAS.NIF
                    wb.Worksheets(0).Cells("D" & iFila.ToString.Trim).Value = oNominaCabeceraMes.PERSONAS.APELLIDOSNOMBRE
                    wb.Worksheets(0).Cells("E" & iFila.ToString.Trim).Value = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.IDENUMERACION = oNominaCabeceraMes.IDGRUPOFUNCIONARIO).First.DESCRIPCION
                    wb.Worksheets(0).Cells("F" & iFila.ToString.Trim).Value = oNominaCabeceraMes.PERSONAS.NIVEL

                    ' Job post for this month. It is the first line naming a post, or else the
                    ' person's post with the latest start date. Through its type, tpt supplies the
                    ' catalogue amounts and the post-type level used by several concepts.
                    Dim idPuestoTrabajo As Integer
                    If oNominaCabeceraMes.NOMINATRABAJADORLINEA.Any(Function(x) x.IDPUESTOTRABAJO > 0) Then
                        idPuestoTrabajo = oNominaCabeceraMes.NOMINATRABAJADORLINEA.First(Function(x) x.IDPUESTOTRABAJO > 0).IDPUESTOTRABAJO
                    Else
                        idPuestoTrabajo = persona.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last.IDPUESTOSTRABAJO
                    End If

                    ' Throws when the post has no type or when the post or type row is missing.
                    Dim idTipoPuesto As Integer = db.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = idPuestoTrabajo).IDTIPOPUESTOTRABAJO.Value
                    Dim tpt = db.TIPOSPUESTOSTRABAJO.First(Function(x) x.IDTIPOPUESTO = idTipoPuesto)
                    ' Ratio for a salary paid on part of the period. When the SUELDO line's
                    ' CANTIDAD is neither the day count nor 1, CANTIDAD / dias scales most monthly
                    ' concepts. For example, 15 over 30 days gives 0.5, while 30 or 1 keeps the
                    ' ratio at 1.
                    Dim importeGrupoFunc As Double = 1
                    If oNominaCabeceraMes.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoSueldo) Then
                        Dim factDifIpSj As Decimal = oNominaCabeceraMes.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoSueldo).CANTIDAD
                        If factDifIpSj <> dias And factDifIpSj <> 1 Then importeGrupoFunc = factDifIpSj / dias
                    End If
                    ' The Parliament triennium branch sets pdesj00 and incribirAnio2018 for this
                    ' month, and the Parliament extra branch reads them. If that monthly line is
                    ' missing, or comes later in the line order, the extra branch sees both at 0.
                    Dim pdesj00 As Double = 0
                    Dim incribirAnio2018 As Integer = 0

                    ' Each line whose general concept is flagged RETRIBUCIONES is checked against
                    ' every concept id below. A matching branch writes paid, recomputed and
                    ' difference into its own three columns. If a concept has two lines in one
                    ' month, the second overwrites those cells, but both differences are added to
                    ' the total.
                    For Each cncPuestoGenerico In oNominaCabeceraMes.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.RETRIBUCIONES).ToList
                        Dim nivelGrupoFunc As String

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoSueldo Then
                            ' The group comes from the line's own post when it names one, else
                            ' from the header. The same rule is used for the other group-based
                            ' concepts below.
                            Dim grupoFuncionario As Integer? = oNominaCabeceraMes.IDGRUPOFUNCIONARIO
                            If cncPuestoGenerico.IDPUESTOTRABAJO <> 0 Then
                                grupoFuncionario = db.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = cncPuestoGenerico.IDPUESTOTRABAJO).IDGRUPOFUNCIONARIO
                            End If
                            nivelGrupoFunc = tiposPersonal.First(Function(n) n.IDENUMERACION = grupoFuncionario).DESCRIPCION.Trim
                            ' The default is the post type's catalogue salary, annualised, times
                            ' 1.015, brought back to a month and rounded. For example, 1000.00
                            ' gives 12000 × 1.015 / 12 = 1015.00. The Select then replaces it with
                            ' a fixed amount for each listed group, so the catalogue figure
                            ' survives only for unlisted group descriptions.
                            Dim elImporte As Double = Math.Round(CDbl(tpt.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOSGENERALES = idConceptoSueldo).IMPORTE * 12) * 1.015 / 12, 2, MidpointRounding.AwayFromZero)
                            Select Case nivelGrupoFunc.Trim
                                Case "A1"
                                    elImporte = 1148.34
                                Case "A2"
                                    elImporte = 992.94
                                Case "C1"
                                    elImporte = 745.53
                                Case "C2"
                                    elImporte = 620.48
                                Case "I"
                                    elImporte = 1148.34
                                Case "II"
                                    elImporte = 992.94
                                Case "III"
                                    elImporte = 745.53
                                Case "IV"
                                    elImporte = 620.48
                            End Select
                            ' With a breakdown, outside month 3, the amount is rebuilt from the
                            ' breakdown lines. Each line takes its own group's fixed amount,
                            ' divided by the period days, times its CANTIDAD, rounded line by
                            ' line. For example, 1148.34 / 30 × 10 = 382.78. A breakdown line
                            ' whose group is not listed adds 0.
                            If cncPuestoGenerico.TIENEDESGLOSE And oNominaCabeceraMes.NOMINAS.MES <> 3 Then
                                elImporte = 0
                                For Each cncPuestoGenericoDesglose In cncPuestoGenerico.NOMINATRABAJADORLINEADESGLOSE.ToList
                                    Dim elImporteDesglose As Double = 0
                                    grupoFuncionario = oNominaCabeceraMes.IDGRUPOFUNCIONARIO
                                    If cncPuestoGenericoDesglose.IDPUESTOTRABAJO <> 0 Then
                                        grupoFuncionario = db.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = cncPuestoGenericoDesglose.IDPUESTOTRABAJO).IDGRUPOFUNCIONARIO
                                    End If
                                    nivelGrupoFunc = tiposPersonal.First(Function(n) n.IDENUMERACION = grupoFuncionario).DESCRIPCION.Trim

                                    Select Case nivelGrupoFunc.Trim
                                        Case "A1"
                                            elImporteDesglose = 1148.34
                                        Case "A2"
                                            elImporteDesglose = 992.94
                                        Case "C1"
                                            elImporteDesglose = 745.53
                                        Case "C2"
                                            elImporteDesglose = 620.48
                                        Case "I"
                                            elImporteDesglose = 1148.34
                                        Case "II"
                                            elImporteDesglose = 992.94
                                        Case "III"
                                            elImporteDesglose = 745.53
                                        Case "IV"
                                            elImporteDesglose = 620.48
                                    End Select
                                    elImporte += Math.Round(elImporteDesglose / dias * cncPuestoGenericoDesglose.CANTIDAD, 2, MidpointRounding.AwayFromZero)
                                Next
                            End If
                            ' Scaled by the line's REDUCCIONJORNADA, the paid-days factor and the
                            ' partial-salary ratio, rounding halves away from zero. For example,
                            ' 1148.34 × 1 × 0.9 × 1 = 1033.506 becomes 1033.51.
                            elImporte = Math.Round(elImporte * cncPuestoGenerico.REDUCCIONJORNADA * fact * importeGrupoFunc, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("G" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("H" & iFila.ToString.Trim).Value = elImporte
                            wb.Worksheets(0).Cells("I" & iFila.ToString.Trim).Value = elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalSueldo = totalSueldo + elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoComplDestino Then
                            Dim grupoFuncionarioDestino As Integer? = oNominaCabeceraMes.IDGRUPOFUNCIONARIO
                            ' The destination level is the highest of three: the person's level,
                            ' the post type's level and, when the line names a post, that post's
                            ' level. It selects a fixed amount below.
                            Dim nivelDestino As String = oNominaCabeceraMes.PERSONAS.NIVEL
                            If tpt.NIVEL > persona.NIVEL Then nivelDestino = tpt.NIVEL
                            If cncPuestoGenerico.IDPUESTOTRABAJO <> 0 Then
                                Dim ptt = db.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = cncPuestoGenerico.IDPUESTOTRABAJO)
                                grupoFuncionarioDestino = ptt.IDGRUPOFUNCIONARIO
                                If ptt.NIVEL > nivelDestino Then nivelDestino = ptt.NIVEL
                            End If
                            Dim grupoDestino = tiposPersonal.First(Function(n) n.IDENUMERACION = grupoFuncionarioDestino).DESCRIPCION.Trim
                            ' The default is the annualised catalogue amount times 1.015, as for
                            ' salary. Each listed level replaces it with a fixed figure rounded to
                            ' two places, so level 18 gives 408.77095, which becomes 408.77. An
                            ' unlisted level keeps the catalogue value.
                            Dim elImporte As Double = Math.Round(CDbl(tpt.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOSGENERALES = idConceptoComplDestino).IMPORTE * 12) * 1.015 / 12, 2, MidpointRounding.AwayFromZero)
                            Select Case nivelDestino
                                Case "14"
                                    elImporte = Math.Round(315.82739999999995, 2, MidpointRounding.AwayFromZero)
                                Case "15"
                                    elImporte = Math.Round(339.0404499999999, 2, MidpointRounding.AwayFromZero)
                                Case "16"
                                    elImporte = Math.Round(362.32455, 2, MidpointRounding.AwayFromZero)
                                Case "18"
                                    elImporte = Math.Round(408.77095, 2, MidpointRounding.AwayFromZero)
                                Case "20"
                                    elImporte = Math.Round(455.27825, 2, MidpointRounding.AwayFromZero)
                                Case "22"
                                    elImporte = Math.Round(527.89135, 2, MidpointRounding.AwayFromZero)
                                Case "24"
                                    elImporte = Math.Round(603.5595999999999, 2, MidpointRounding.AwayFromZero)
                                Case "26"
                                    elImporte = Math.Round(722.93375, 2, MidpointRounding.AwayFromZero)
                                Case "27"
                                    elImporte = Math.Round(824.0277500000001, 2, MidpointRounding.AwayFromZero)
                                Case "28"
                                    elImporte = Math.Round(861.8771, 2, MidpointRounding.AwayFromZero)
                                Case "29"
                                    elImporte = Math.Round(899.6959999999999, 2, MidpointRounding.AwayFromZero)
                                Case "30"
                                    elImporte = Math.Round(1003.0534499999999, 2, MidpointRounding.AwayFromZero)
                            End Select
                            ' Scaled like salary. With a breakdown, outside month 3, that result
                            ' is discarded, and the paid total times 1.015 is used, so 400.00
                            ' becomes 406.00. Most of the branches below apply the same rule; the
                            ' specific complement and the Parliament extra do not.
                            elImporte = Math.Round(elImporte * cncPuestoGenerico.REDUCCIONJORNADA * fact * importeGrupoFunc, 2, MidpointRounding.AwayFromZero)
                            If cncPuestoGenerico.TIENEDESGLOSE And oNominaCabeceraMes.NOMINAS.MES <> 3 Then elImporte = Math.Round(cncPuestoGenerico.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("J" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("K" & iFila.ToString.Trim).Value = elImporte
                            wb.Worksheets(0).Cells("L" & iFila.ToString.Trim).Value = elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalComplDestino = totalComplDestino + elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoComplEspecifico Then
                            ' Recomputed straight from what was paid, times 1.015, with no
                            ' reduction, day or breakdown handling. For example, 600.00 paid gives
                            ' 609.00 and a difference of 9.00.
                            Dim elImporte As Double = Math.Round(cncPuestoGenerico.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            Dim importeBruto As Double = CDbl(cncPuestoGenerico.TOTALRETRIBUCIONES)
                            elImporte = Math.Round(importeBruto * 1.015, 2, MidpointRounding.AwayFromZero)

                            wb.Worksheets(0).Cells("M" & iFila.ToString.Trim).Value = importeBruto
                            wb.Worksheets(0).Cells("N" & iFila.ToString.Trim).Value = elImporte
                            wb.Worksheets(0).Cells("O" & iFila.ToString.Trim).Value = elImporte - importeBruto
                            totalComplEspecifico = totalComplEspecifico + elImporte - importeBruto
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoTrieniosAdminsitracion Then
                            Dim elImporte As Double = 0
                            ' Sum over groups of stored count × unit amount, before scaling like
                            ' salary. For example, 2 A1 triennia and 1 C1 give 2 × 44.18 + 27.26 =
                            ' 115.62.
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONA1 <> 0 Then elImporte = oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONA1 * _0224
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONA2 <> 0 Then elImporte += oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONA2 * _2226
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONC1 <> 0 Then elImporte += oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONC1 * _2039
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONC2 <> 0 Then elImporte += oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONC2 * _2037
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONE <> 0 Then elImporte += oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONE * _1224
                            elImporte = Math.Round(elImporte * cncPuestoGenerico.REDUCCIONJORNADA * fact * importeGrupoFunc, 2, MidpointRounding.AwayFromZero)
                            If cncPuestoGenerico.TIENEDESGLOSE And oNominaCabeceraMes.NOMINAS.MES <> 3 Then elImporte = Math.Round(cncPuestoGenerico.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("P" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("Q" & iFila.ToString.Trim).Value = elImporte
                            wb.Worksheets(0).Cells("R" & iFila.ToString.Trim).Value = elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalTrieniosAdmin = totalTrieniosAdmin + elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoTrieniosParlamento Then
                            ' Starts from the person's stored Parliament counts for each group.
                            ' The count of the line's group may then gain a fraction of a
                            ' triennium for the month in which one is completed.
                            Dim a1Uso As Double = persona.TRIENIOSPARLAMENTOA1
                            Dim a2Uso As Double = persona.TRIENIOSPARLAMENTOA2
                            Dim c1Uso As Double = persona.TRIENIOSPARLAMENTOC1
                            Dim c2Uso As Double = persona.TRIENIOSPARLAMENTOC2
                            Dim eUso As Double = persona.TRIENIOSPARLAMENTOE
                            Dim elImporteRedondeo As Double = 0
                            Dim dias4 As Integer = 0
                            Dim factParlamento As Double = 0
                            Dim fechaDia = oNominaCabeceraMes.PERSONAS.FECHACUMPLIMIENTOTRIENIO
                            ' No completion date leaves the fraction and the flag at 0. A date
                            ' inside a fixed window is moved back three years, and
                            ' incribirAnio2018 becomes 1, which takes one whole triennium off the
                            ' group's count below.
                            If fechaDia IsNot Nothing Then
                                If fechaDia.Value <= "20210630".FechaStringADate(True) And fechaDia.Value >= "20210101".FechaStringADate(True) Then
                                    fechaDia = fechaDia.Value.AddYears(-3)
                                    incribirAnio2018 = 1
                                Else
                                    incribirAnio2018 = 0
                                End If
                                ' If the completion date lies inside the period, the fraction is
                                ' the days from it to the period end over the period length. For
                                ' example, completing on day 21 of a 30-day period gives 10/30 ≈
                                ' 0.333. If it lies before the start and in the fixed year, the
                                ' whole period counts and the fraction is 1.
                                If fechaDia >= oNominaCabeceraMes.NOMINAS.FECHAINICIO And fechaDia <= oNominaCabeceraMes.NOMINAS.FECHAFIN Then
                                    dias4 = CInt(Math.Max(0, oNominaCabeceraMes.NOMINAS.FECHAFIN.Value.Subtract(fechaDia.Value).TotalDays + 1))
                                    If dias4 = 0 Then dias4 = CInt(oNominaCabeceraMes.NOMINAS.FECHAFIN.Value.Subtract(oNominaCabeceraMes.NOMINAS.FECHAINICIO.Value).TotalDays + 1)
                                    factParlamento = dias4 / dias
                                ElseIf fechaDia <= oNominaCabeceraMes.NOMINAS.FECHAINICIO And fechaDia.Value.Year = 2018 Then
                                    dias4 = CInt(oNominaCabeceraMes.NOMINAS.FECHAFIN.Value.Subtract(oNominaCabeceraMes.NOMINAS.FECHAINICIO.Value).TotalDays + 1)
                                    factParlamento = dias4 / dias
                                End If
                            End If
                            ' pdesj00 is 1 only when the whole period counts. The Parliament extra
                            ' branch then adds one triennium to each group the person holds.
                            If factParlamento = 1 Then
                                pdesj00 = 1
                            Else
                                pdesj00 = 0
                            End If
                            Dim grupoFuncionarioParlamento As Integer? = oNominaCabeceraMes.IDGRUPOFUNCIONARIO
                            If cncPuestoGenerico.IDPUESTOTRABAJO <> 0 Then
                                grupoFuncionarioParlamento = db.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = cncPuestoGenerico.IDPUESTOTRABAJO).IDGRUPOFUNCIONARIO
                            End If
                            Dim nivelGrupoParlamento = tiposPersonal.First(Function(n) n.IDENUMERACION = grupoFuncionarioParlamento).DESCRIPCION.Trim
                            ' Only the line's group count changes: it loses the window flag and
                            ' gains the fraction. For example, 3 A1 triennia with flag 0 and
                            ' fraction 0.5 give 3.5 × 80.38 = 281.33 before scaling. All five
                            ' groups are then summed, so counts in other groups still contribute,
                            ' unadjusted.
                            Select Case Trim(nivelGrupoParlamento)
                                Case "A1"
                                    a1Uso = a1Uso - incribirAnio2018 + factParlamento
                                Case "A2"
                                    a2Uso = a2Uso - incribirAnio2018 + factParlamento
                                Case "C1"
                                    c1Uso = c1Uso - incribirAnio2018 + factParlamento
                                Case "C2"
                                    c2Uso = c2Uso - incribirAnio2018 + factParlamento
                                Case "E"
                                    eUso = eUso - incribirAnio2018 + factParlamento
                            End Select
                            elImporteRedondeo = a1Uso * _0228 + a2Uso * _2228 + c1Uso * _2234 + c2Uso * _2339 + eUso * _2237
                            ' No breakdown override here, unlike the administration triennia. The
                            ' amount always comes from counts scaled by reduction, paid days and
                            ' the partial-salary ratio.
                            elImporteRedondeo = Math.Round(elImporteRedondeo * cncPuestoGenerico.REDUCCIONJORNADA * fact * importeGrupoFunc, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("S" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("T" & iFila.ToString.Trim).Value = elImporteRedondeo
                            wb.Worksheets(0).Cells("U" & iFila.ToString.Trim).Value = elImporteRedondeo - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalTrieniosParlamento = totalTrieniosParlamento + elImporteRedondeo - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoSueldoExtra Then
                            Dim grupoFuncionarioExtra As Integer? = oNominaCabeceraMes.IDGRUPOFUNCIONARIO
                            If cncPuestoGenerico.IDPUESTOTRABAJO <> 0 Then
                                grupoFuncionarioExtra = db.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = cncPuestoGenerico.IDPUESTOTRABAJO).IDGRUPOFUNCIONARIO
                            End If
                            Dim nivelGrupoExtra = tiposPersonal.First(Function(n) n.IDENUMERACION = grupoFuncionarioExtra).DESCRIPCION.Trim
                            ' factor16 is the paid extra divided by the rounded catalogue extra
                            ' for the post type. For example, 354.31 paid against 708.61 gives
                            ' about 0.5. The fixed group amount then replaces the catalogue
                            ' figure. It is scaled only by REDUCCIONJORNADA and factor16, not by
                            ' the paid-days or partial-salary factors.
                            Dim elImporte As Double = CDbl(Math.Round(tpt.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOSGENERALES = idConceptoSueldoExtra).IMPORTE.GetValueOrDefault, 2, MidpointRounding.AwayFromZero))
                            factor16 = cncPuestoGenerico.TOTALRETRIBUCIONES / elImporte
                            Select Case nivelGrupoExtra.Trim
                                Case "A1"
                                    elImporte = 708.61
                                Case "A2"
                                    elImporte = 724.16
                                Case "C1"
                                    elImporte = 644.35
                                Case "C2"
                                    elImporte = 614.82
                                Case "I"
                                    elImporte = 708.61
                                Case "II"
                                    elImporte = 724.16
                                Case "III"
                                    elImporte = 644.35
                                Case "IV"
                                    elImporte = 614.82
                            End Select
                            elImporte = Math.Round(elImporte * cncPuestoGenerico.REDUCCIONJORNADA * factor16, 2, MidpointRounding.AwayFromZero)
                            If cncPuestoGenerico.TIENEDESGLOSE And oNominaCabeceraMes.NOMINAS.MES <> 3 Then elImporte = Math.Round(cncPuestoGenerico.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("V" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("W" & iFila.ToString.Trim).Value = elImporte
                            wb.Worksheets(0).Cells("X" & iFila.ToString.Trim).Value = elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalSueldoExtra = totalSueldoExtra + elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoComplDestinoExtra Then
                            ' The level is the higher of the person's and the line post's levels;
                            ' the post type's level is not considered here. It reuses the monthly
                            ' destination table and is scaled by REDUCCIONJORNADA and factor16.
                            Dim nivelGrupoFuncDest As String = oNominaCabeceraMes.PERSONAS.NIVEL
                            If cncPuestoGenerico.IDPUESTOTRABAJO <> 0 Then
                                Dim ptt = db.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = cncPuestoGenerico.IDPUESTOTRABAJO)
                                If ptt.NIVEL > nivelGrupoFuncDest Then nivelGrupoFuncDest = ptt.NIVEL
                            End If
                            Dim elImporteDest As Double = CDbl(Math.Round(tpt.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOSGENERALES = idConceptoComplDestinoExtra).IMPORTE.GetValueOrDefault, 2, MidpointRounding.AwayFromZero))
                            Select Case nivelGrupoFuncDest
                                Case "14"
                                    elImporteDest = Math.Round(315.82739999999995, 2, MidpointRounding.AwayFromZero)
                                Case "15"
                                    elImporteDest = Math.Round(339.0404499999999, 2, MidpointRounding.AwayFromZero)
                                Case "16"
                                    elImporteDest = Math.Round(362.32455, 2, MidpointRounding.AwayFromZero)
                                Case "18"
                                    elImporteDest = Math.Round(408.77095, 2, MidpointRounding.AwayFromZero)
                                Case "20"
                                    elImporteDest = Math.Round(455.27825, 2, MidpointRounding.AwayFromZero)
                                Case "22"
                                    elImporteDest = Math.Round(527.89135, 2, MidpointRounding.AwayFromZero)
                                Case "24"
                                    elImporteDest = Math.Round(603.5595999999999, 2, MidpointRounding.AwayFromZero)
                                Case "26"
                                    elImporteDest = Math.Round(722.93375, 2, MidpointRounding.AwayFromZero)
                                Case "27"
                                    elImporteDest = Math.Round(824.0277500000001, 2, MidpointRounding.AwayFromZero)
                                Case "28"
                                    elImporteDest = Math.Round(861.8771, 2, MidpointRounding.AwayFromZero)
                                Case "29"
                                    elImporteDest = Math.Round(899.6959999999999, 2, MidpointRounding.AwayFromZero)
                                Case "30"
                                    elImporteDest = Math.Round(1003.0534499999999, 2, MidpointRounding.AwayFromZero)
                            End Select
                            elImporteDest = Math.Round(elImporteDest * cncPuestoGenerico.REDUCCIONJORNADA * factor16, 2, MidpointRounding.AwayFromZero)
                            If cncPuestoGenerico.TIENEDESGLOSE And oNominaCabeceraMes.NOMINAS.MES <> 3 Then elImporteDest = Math.Round(cncPuestoGenerico.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("Y" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("Z" & iFila.ToString.Trim).Value = elImporteDest
                            wb.Worksheets(0).Cells("AA" & iFila.ToString.Trim).Value = elImporteDest - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalComplDestinoExtra = totalComplDestinoExtra + elImporteDest - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoComplEspecificoExtra Then
                            ' Catalogue extra specific amount for the post type, times 1.015, then
                            ' scaled by REDUCCIONJORNADA and factor16. With a breakdown outside
                            ' month 3, the paid total times 1.015 replaces it.
                            Dim elImporte As Double = Math.Round(CDbl(tpt.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOSGENERALES = idConceptoComplEspecificoExtra).IMPORTE) * 1.015, 2, MidpointRounding.AwayFromZero)
                            elImporte = Math.Round(elImporte * cncPuestoGenerico.REDUCCIONJORNADA * factor16, 2, MidpointRounding.AwayFromZero)
                            If cncPuestoGenerico.TIENEDESGLOSE And oNominaCabeceraMes.NOMINAS.MES <> 3 Then elImporte = Math.Round(cncPuestoGenerico.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            Dim importePuestosTbj As Double = CDbl(cncPuestoGenerico.TOTALRETRIBUCIONES)
                            wb.Worksheets(0).Cells("AB" & iFila.ToString.Trim).Value = importePuestosTbj
                            wb.Worksheets(0).Cells("AC" & iFila.ToString.Trim).Value = elImporte
                            wb.Worksheets(0).Cells("AD" & iFila.ToString.Trim).Value = elImporte - importePuestosTbj
                            totalComplEspecificoExtra = totalComplEspecificoExtra + elImporte - importePuestosTbj
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoTrieniosAdminsitracionExtra Then
                            Dim elImporteRedondeo As Double = 0
                            ' With no stored extra-pay amount, the value is built from counts ×
                            ' extra unit amounts. For example, 2 A1 triennia give 2 × 27.26 =
                            ' 54.52. Otherwise the stored amount, read through its string form, is
                            ' multiplied by 1.015.
                            If oNominaCabeceraMes.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA = 0 Then
                                If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONA1 <> 0 Then elImporteRedondeo += oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONA1 * _1228
                                If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONA2 <> 0 Then elImporteRedondeo += oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONA2 * _1233
                                If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONC1 <> 0 Then elImporteRedondeo += oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONC1 * _1239
                                If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONC2 <> 0 Then elImporteRedondeo += oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONC2 * _1237
                                If oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONE <> 0 Then elImporteRedondeo += oNominaCabeceraMes.PERSONAS.TRIENIOSADMINISTRACIONE * _1224_1
                            Else
                                elImporteRedondeo = Math.Round(Double.Parse(CStr(oNominaCabeceraMes.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA)) * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If
                            elImporteRedondeo = Math.Round(elImporteRedondeo * cncPuestoGenerico.REDUCCIONJORNADA * factor16, 2, MidpointRounding.AwayFromZero)
                            If cncPuestoGenerico.TIENEDESGLOSE And oNominaCabeceraMes.NOMINAS.MES <> 3 Then elImporteRedondeo = Math.Round(cncPuestoGenerico.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("AE" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("AF" & iFila.ToString.Trim).Value = elImporteRedondeo
                            wb.Worksheets(0).Cells("AG" & iFila.ToString.Trim).Value = elImporteRedondeo - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalTrieniosAdminExtra = totalTrieniosAdminExtra + elImporteRedondeo - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoTrieniosParlamentoExtra Then
                            Dim elImporteRedondeo As Double = 0
                            ' Each group with a non-zero count gets pdesj00 added and the window
                            ' flag subtracted. For example, 2 A1 triennia with pdesj00 1 and flag
                            ' 0 give 3 × 49.6 = 148.8 before scaling by REDUCCIONJORNADA and
                            ' factor16. This branch has no breakdown override.
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOA1 <> 0 Then elImporteRedondeo += (oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOA1 + pdesj00 - incribirAnio2018) * _0238
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOA2 <> 0 Then elImporteRedondeo += (oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOA2 + pdesj00 - incribirAnio2018) * _2238
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOC1 <> 0 Then elImporteRedondeo += (oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOC1 + pdesj00 - incribirAnio2018) * _2244
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOC2 <> 0 Then elImporteRedondeo += (oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOC2 + pdesj00 - incribirAnio2018) * _2343
                            If oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOE <> 0 Then elImporteRedondeo += (oNominaCabeceraMes.PERSONAS.TRIENIOSPARLAMENTOE + pdesj00 - incribirAnio2018) * _2237_1
                            elImporteRedondeo = Math.Round(elImporteRedondeo * cncPuestoGenerico.REDUCCIONJORNADA * factor16, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("AH" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("AI" & iFila.ToString.Trim).Value = elImporteRedondeo
                            wb.Worksheets(0).Cells("AJ" & iFila.ToString.Trim).Value = elImporteRedondeo - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalTrieniosParlamentoExtra = totalTrieniosParlamentoExtra + elImporteRedondeo - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoComplAntig Then
                            Dim elImporte1068 As Double = 0
                            Dim importeTrieniosAdmin1068Red As Double = 0
                            Dim elImporte As Double = 0
                            ' Only difference rows tied to this header's payroll count. With none,
                            ' the recomputed amount is 0 and the difference equals minus what was
                            ' paid.
                            Dim listaDiferencias = oNominaCabeceraMes.PERSONAS.DIFERENCIATRIENIOS.Where(Function(x) x.IDNOMINA = oNominaCabeceraMes.IDNOMINA).ToList
                            For Each dif In listaDiferencias
                                ' The first two characters and the two starting at position 3 of
                                ' DESCRIPCION each pick a unit amount, from the A or P table
                                ' according to TIPO. For example, TIPO A with "A1 C1" and 2
                                ' triennia gives (44.18 - 27.26) × 2 = 33.84. DESCRIPCION needs at
                                ' least five characters and NUMEROTRIENIOS a value, or the call
                                ' throws.
                                If dif.TIPO = "A" Then
                                    Select Case dif.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            elImporte1068 = _0224
                                        Case "A2"
                                            elImporte1068 = _2226
                                        Case "C1"
                                            elImporte1068 = _2039
                                        Case "C2"
                                            elImporte1068 = _2037
                                        Case "E"
                                            elImporte1068 = _1224
                                    End Select

                                    Select Case dif.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            importeTrieniosAdmin1068Red = _0224
                                        Case "A2"
                                            importeTrieniosAdmin1068Red = _2226
                                        Case "C1"
                                            importeTrieniosAdmin1068Red = _2039
                                        Case "C2"
                                            importeTrieniosAdmin1068Red = _2037
                                        Case "E"
                                            importeTrieniosAdmin1068Red = _1224
                                    End Select
                                End If

                                If dif.TIPO = "P" Then
                                    Select Case dif.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            elImporte1068 = _0228
                                        Case "A2"
                                            elImporte1068 = _2228
                                        Case "C1"
                                            elImporte1068 = _2234
                                        Case "C2"
                                            elImporte1068 = _2339
                                        Case "E"
                                            elImporte1068 = _2237
                                    End Select

                                    Select Case dif.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            importeTrieniosAdmin1068Red = _0228
                                        Case "A2"
                                            importeTrieniosAdmin1068Red = _2228
                                        Case "C1"
                                            importeTrieniosAdmin1068Red = _2234
                                        Case "C2"
                                            importeTrieniosAdmin1068Red = _2339
                                        Case "E"
                                            importeTrieniosAdmin1068Red = _2237
                                    End Select
                                End If
                                ' Both unit amounts carry over from the previous row when a code
                                ' or TIPO is not listed. This rounding uses the default to-even
                                ' midpoint rule, so 0.125 gives 0.12, where the away-from-zero
                                ' rule used elsewhere would give 0.13.
                                elImporte += Math.Round((elImporte1068 - importeTrieniosAdmin1068Red) * dif.NUMEROTRIENIOS.Value, 2)
                            Next
                            ' Scaled by REDUCCIONJORNADA and the paid-days factor, without the
                            ' partial-salary ratio, then subject to the breakdown override.
                            elImporte = Math.Round(elImporte * cncPuestoGenerico.REDUCCIONJORNADA * fact, 2, MidpointRounding.AwayFromZero)
                            If cncPuestoGenerico.TIENEDESGLOSE And oNominaCabeceraMes.NOMINAS.MES <> 3 Then elImporte = Math.Round(cncPuestoGenerico.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("AK" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("AL" & iFila.ToString.Trim).Value = elImporte
                            wb.Worksheets(0).Cells("AM" & iFila.ToString.Trim).Value = elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalComplAntig = totalComplAntig + elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If

                        If cncPuestoGenerico.IDCONCEPTOGENERAL = idConceptoComplAntigExtra Then
                            ' Same construction as the monthly seniority complement, using the
                            ' extra-pay unit amounts. The sum is scaled by REDUCCIONJORNADA and
                            ' factor16 instead of the paid-days factor.
                            Dim elImporte1068 As Double = 0
                            Dim importeTrieniosAdmin1068Red As Double = 0
                            Dim elImporte As Double = 0
                            Dim listaDiferencias = oNominaCabeceraMes.PERSONAS.DIFERENCIATRIENIOS.Where(Function(x) x.IDNOMINA = oNominaCabeceraMes.IDNOMINA).ToList
                            For Each dif In listaDiferencias
                                If dif.TIPO = "A" Then
                                    Select Case dif.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            elImporte1068 = _1228
                                        Case "A2"
                                            elImporte1068 = _1233
                                        Case "C1"
                                            elImporte1068 = _1239
                                        Case "C2"
                                            elImporte1068 = _1237
                                        Case "E"
                                            elImporte1068 = _1224_1
                                    End Select
                                    Select Case dif.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            importeTrieniosAdmin1068Red = _1228
                                        Case "A2"
                                            importeTrieniosAdmin1068Red = _1233
                                        Case "C1"
                                            importeTrieniosAdmin1068Red = _1239
                                        Case "C2"
                                            importeTrieniosAdmin1068Red = _1237
                                        Case "E"
                                            importeTrieniosAdmin1068Red = _1224_1
                                    End Select
                                End If
                                If dif.TIPO = "P" Then
                                    Select Case dif.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            elImporte1068 = _0238
                                        Case "A2"
                                            elImporte1068 = _2238
                                        Case "C1"
                                            elImporte1068 = _2244
                                        Case "C2"
                                            elImporte1068 = _2343
                                        Case "E"
                                            elImporte1068 = _2237_1
                                    End Select

                                    Select Case dif.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            importeTrieniosAdmin1068Red = _0238
                                        Case "A2"
                                            importeTrieniosAdmin1068Red = _2238
                                        Case "C1"
                                            importeTrieniosAdmin1068Red = _2244
                                        Case "C2"
                                            importeTrieniosAdmin1068Red = _2343
                                        Case "E"
                                            importeTrieniosAdmin1068Red = _2237_1
                                    End Select
                                End If
                                elImporte += Math.Round((elImporte1068 - importeTrieniosAdmin1068Red) * dif.NUMEROTRIENIOS.Value, 2)
                            Next
                            elImporte = Math.Round(elImporte * cncPuestoGenerico.REDUCCIONJORNADA * factor16, 2, MidpointRounding.AwayFromZero)
                            If cncPuestoGenerico.TIENEDESGLOSE And oNominaCabeceraMes.NOMINAS.MES <> 3 Then elImporte = Math.Round(cncPuestoGenerico.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wb.Worksheets(0).Cells("AN" & iFila.ToString.Trim).Value = cncPuestoGenerico.TOTALRETRIBUCIONES
                            wb.Worksheets(0).Cells("AO" & iFila.ToString.Trim).Value = elImporte
                            wb.Worksheets(0).Cells("AP" & iFila.ToString.Trim).Value = elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                            totalComplAntigExtra = totalComplAntigExtra + elImporte - cncPuestoGenerico.TOTALRETRIBUCIONES
                        End If
                    Next

                Next
                ' After the last month comes the total row. Its identity columns come from the
                ' person rather than a header. Paid and recomputed columns are blanked with empty
                ' strings, and each difference column holds that concept's running total.
                iFila += 1
                difMes += 1
                wb.Worksheets(0).Cells("AQ" & iFila.ToString.Trim).Value = difMes
                wb.Worksheets(0).Cells("A" & iFila.ToString.Trim).Value = persona.TIPOPERSONALDESCRIPCION
                wb.Worksheets(0).Cells("B" & iFila.ToString.Trim).Value = "TOTAL"
                wb.Worksheets(0).Cells("C" & iFila.ToString.Trim).Value = persona.NIF
                wb.Worksheets(0).Cells("D" & iFila.ToString.Trim).Value = persona.APELLIDOSNOMBRE
                wb.Worksheets(0).Cells("E" & iFila.ToString.Trim).Value = (From x As ENUMERACIONES In db.ENUMERACIONES Where x.IDENUMERACION = persona.IDGRUPOFUNCIONARIO).First.DESCRIPCION
                ' Unlike the monthly rows, the level is written as a number. The person's NIVEL
                ' must be numeric text, or Integer.Parse throws and ends the whole run.
                wb.Worksheets(0).Cells("F" & iFila.ToString.Trim).Value = Integer.Parse(persona.NIVEL)
                wb.Worksheets(0).Cells("G" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("H" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("I" & iFila.ToString.Trim).Value = totalSueldo
                wb.Worksheets(0).Cells("J" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("K" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("L" & iFila.ToString.Trim).Value = totalComplDestino
                wb.Worksheets(0).Cells("M" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("N" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("O" & iFila.ToString.Trim).Value = totalComplEspecifico
                wb.Worksheets(0).Cells("P" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("Q" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("R" & iFila.ToString.Trim).Value = totalTrieniosAdmin
                wb.Worksheets(0).Cells("S" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("T" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("U" & iFila.ToString.Trim).Value = totalTrieniosParlamento
                wb.Worksheets(0).Cells("V" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("W" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("X" & iFila.ToString.Trim).Value = totalSueldoExtra
                wb.Worksheets(0).Cells("Y" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("Z" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AA" & iFila.ToString.Trim).Value = totalComplDestinoExtra
                wb.Worksheets(0).Cells("AB" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AC" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AD" & iFila.ToString.Trim).Value = totalComplEspecificoExtra
                wb.Worksheets(0).Cells("AE" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AF" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AG" & iFila.ToString.Trim).Value = totalTrieniosAdminExtra
                wb.Worksheets(0).Cells("AH" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AI" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AJ" & iFila.ToString.Trim).Value = totalTrieniosParlamentoExtra
                wb.Worksheets(0).Cells("AK" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AL" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AM" & iFila.ToString.Trim).Value = totalComplAntig
                wb.Worksheets(0).Cells("AN" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AO" & iFila.ToString.Trim).Value = ""
                wb.Worksheets(0).Cells("AP" & iFila.ToString.Trim).Value = totalComplAntigExtra
                Dim Amarillo2 As System.Drawing.Color
                ' Opaque yellow across columns A to AQ marks each person's total row apart from
                ' the monthly rows.
                Amarillo2 = System.Drawing.Color.FromArgb(255, 255, 255, 0)

                wb.Worksheets(0).Range("A" & iFila.ToString.Trim & ":AQ" & iFila.ToString.Trim).Fill.BackgroundColor = Amarillo2
            Next

            ' The workbook is saved once, after all people, as Xls to a fixed local path. The
            ' folder must already exist, or WriteAllBytes throws, no file is written and the Catch
            ' reports it.
            File.WriteAllBytes("c:\tmp\ATRASOSINTERINOS2018.xls", wb.SaveDocument(DocumentFormat.Xls))
            System.Windows.Forms.MessageBox.Show("Documento generado  'c:\tmp\ATRASOSINTERINOS2018.xls'")
            End Using
        Catch ex As Exception
            ' Shows any exception's message and stack trace; one raised before the save leaves no
            ' file. By the time this runs, the Using has already closed the data context.
            System.Windows.MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

End Class
