' Builds a spreadsheet that compares the amounts paid with recalculated amounts for one personnel
' type in the accumulated ordinary payrolls of 2018, and saves it as an xls file. The method opens
' an entities context and loads a template workbook from PLANTILLAS. It then resolves enumeration
' and concept IDs by code or description and groups the matching payroll headers by person. For
' each person, it writes one row per payroll header, ordered by month, with paid, recalculated and
' difference columns for each concept, and closes the person with a yellow TOTAL row of summed
' differences. The row counter is shared across all persons, so rows append one after another.
' Option Strict Off lets numeric fields act as If conditions and lets Decimal and nullable values
' be assigned to Double and Integer implicitly.
Option Strict Off
Imports System.Data.Objects
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports System.Drawing
Imports norbeno
Imports norbeno.Extensiones
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.XtraPrinting
Imports DevExpress.Export
Imports DevExpress.Data
Imports DevExpress.Mvvm.Native
Imports GestionParlamento.Informes
Imports System.Xml.XPath
Imports bdParlamento
Partial Public Class Informes

    ''' <summary>
    ''' Takes no arguments and returns nothing; the result is the saved file and a message box.
    ''' Every First or Last lookup below throws when nothing matches. That exception jumps to the
    ''' Catch, so no file is written.
    ''' </summary>
    Public Shared Sub SubidaDiputados()
        Try
            ' The Using block sits inside the Try, so the context is disposed before the Catch
            ' runs, on success or failure. The connection comes from the first entry of
            ' Comun.dcn.BasesDatos.
            Using entidad As bdParlamento.parlamentoEntities = bdParlamento.Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), bdParlamento.NivelLogs.SOLO_ERRORES, "", "")
            Dim vdWorkBook As New Workbook
            ' First throws if no template has this code. The bytes are loaded as Xls, so the
            ' stored template must be in that format.
            Dim fichero() As Byte = (From x In entidad.PLANTILLAS Where x.CODIGO = "ATRSUBFUN" Select fic = x.FICHEROS.FICHERO).First
            vdWorkBook.LoadDocument(fichero, DocumentFormat.Xls)
            ' fila is incremented before every write. The first data row is therefore 2, which
            ' leaves row 1 of the template untouched. fila is never reset between persons.
            Dim fila As Integer = 1
            ' Of the personnel-type IDs resolved here, only the one for code TIPPER.ALTOCARGO
            ' takes part in the payroll filter below.
            Dim idEnumeracionFuncionario As Integer = (From x In entidad.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO" Select x.IDENUMERACION).First
            Dim idEnumeracionFuncionario2 As Integer = (From x In entidad.ENUMERACIONES Where x.CODIGO = "TIPPER.FUNCIONARIO" Select x.IDENUMERACION).First
            Dim idEnumeracionFuncionariocom As Integer = (From x In entidad.ENUMERACIONES Where x.CODIGO = "TIPPER.EVENTUAL" Select x.IDENUMERACION).First
            Dim idEnumeracionFuncionariocomeli As Integer = (From x In entidad.ENUMERACIONES Where x.CODIGO = "TIPPER.INTERINO" Select x.IDENUMERACION).First
            Dim idEnumeracionFuncionariolab As Integer = (From x In entidad.ENUMERACIONES Where x.CODIGO = "TIPPER.LABORAL" Select x.IDENUMERACION).First
            Dim idEnumeracionFuncionariodipa As Integer = (From x In entidad.ENUMERACIONES Where x.CODIGO = "TIPPER.DIPASIG" Select x.IDENUMERACION).First
            ' These two IDs restrict the headers to payrolls in the accumulated situation and of
            ' ordinary type, both in the grouping query and in the per-person query.
            Dim idEnumeracionAcumula As Integer = (From x In entidad.ENUMERACIONES Where x.CODIGO = "SITNOM.ACUMULADA" Select x.IDENUMERACION).First
            Dim idEnumeracionNomina As Integer = (From x In entidad.ENUMERACIONES Where x.CODIGO = "TIPONOM.N" Select x.IDENUMERACION).First
            ' Concepts are loaded into memory once, so the lookups below run as LINQ to Objects
            ' with exact, case-sensitive string equality. The administration trienios lookup alone
            ' trims the description and takes the last match, so among duplicate descriptions the
            ' one that comes last in list order wins.
            Dim CG As List(Of CONCEPTOSGENERALES) = entidad.CONCEPTOSGENERALES.ToList
            Dim idConceptoGeneralSueldo As Integer = (From x In CG Where x.DESCRIPCION = "SUELDO" Select x.IDCONCEPTOSGENERALES).First
            Dim idConceptoGeneralComplementoDestino As Integer = (From x In CG Where x.DESCRIPCION = "COMPLEMENTO DESTINO" Select x.IDCONCEPTOSGENERALES).First
            Dim idConceptoGeneralComplementoEspecifico As Integer = (From x In CG Where x.DESCRIPCION = "COMPLEMENTO ESPECIFICO" Select x.IDCONCEPTOSGENERALES).First
            Dim idConceptoGeneralTrieniosAdministracion As Integer = (From x In CG Where x.DESCRIPCION.Trim = "TRIENIOS ADMINISTRACION").Last.IDCONCEPTOSGENERALES
            Dim idConceptoGeneralTrieniosParla As Integer = (From x In CG Where x.DESCRIPCION = "TRIENIOS PARLAMENTO").First.IDCONCEPTOSGENERALES
            Dim idConceptoGeneralSueldoExtra As Integer = (From x In CG Where x.DESCRIPCION = "SUELDO EXTRA").First.IDCONCEPTOSGENERALES
            Dim idConceptoGeneralComplementoDestinoExtra As Integer = (From x In CG Where x.DESCRIPCION = "COMPLEMENTO DESTINO EXTRA").First.IDCONCEPTOSGENERALES
            Dim idConceptoGeneralComplementoEspecificoExtra As Integer = (From x In CG Where x.DESCRIPCION = "COMPLEMENTO ESPECIFICO EXTRA").First.IDCONCEPTOSGENERALES
            Dim idConceptoGeneralComplementoAntigue As Integer = (From x In CG Where x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD").First.IDCONCEPTOSGENERALES
            Dim idConceptoGeneralComplementoAntigueExtra As Integer = (From x In CG Where x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD EXTRA").First.IDCONCEPTOSGENERALES
            Dim idConceptoGeneralTrieniosAdministracionExtra As Integer = (From x In CG Where x.DESCRIPCION = "TRIENIOS ADMINISTRACION EXTRA").First.IDCONCEPTOSGENERALES
            Dim idConceptoGeneralTrieniosParlaExtra As Integer = (From x In CG Where x.DESCRIPCION = "TRIENIOS PARLAMENTO EXTRA").First.IDCONCEPTOSGENERALES
            Dim idConceptoOtrosComplementos As Integer = (From x In CG Where x.DESCRIPCION = "OTROS COMPLEMENTOS").First.IDCONCEPTOSGENERALES
            Dim idConceptoOtrosComplementosExtra As Integer = (From x In CG Where x.DESCRIPCION = "OTROS COMPLEMENTOS EXTRA").First.IDCONCEPTOSGENERALES
            ' Groups the qualifying headers by IDPERSONA, so each person is processed once no
            ' matter how many payrolls they have. Only the group keys are used below, because each
            ' person's headers are queried again. The year 2018 is fixed here and in that second
            ' query.
            Dim nominas = entidad.NOMINATRABAJADORCABECERA.Where(Function(x) x.PERSONAS.IDTIPO = idEnumeracionFuncionario And x.NOMINAS.IDSITUACIONNOMINA = idEnumeracionAcumula And x.NOMINAS.IDTIPO = idEnumeracionNomina And x.NOMINAS.AÑO = 2018).OrderBy(Function(x) x.PERSONAS.APELLIDOS).GroupBy(Of Integer)(Function(x) x.IDPERSONA).ToList
            ' All enumerations are held in memory. They are used later to turn a group ID into its
            ' description, which decides which parliament trienio count gets the partial-period
            ' adjustment.
            Dim enumeraciones As List(Of ENUMERACIONES) = (From n In entidad.ENUMERACIONES Select n).ToList
            Dim CSSU As Decimal? = enumeraciones.Where(Function(n) n.CODIGO = "NOM.TMXSS").First.VALORNUMERICO1
            Dim CMISS As Decimal? = enumeraciones.Where(Function(n) n.CODIGO = "NOM.TMISS").First.VALORNUMERICO1
            Dim TSSU As Decimal? = enumeraciones.Where(Function(n) n.CODIGO = "NOM.CSSU").First.VALORNUMERICO1
            Dim TMSS As Decimal? = enumeraciones.Where(Function(n) n.CODIGO = "NOM.CDSU").First.VALORNUMERICO1
            Dim CFPR As Decimal? = enumeraciones.Where(Function(n) n.CODIGO = "NOM.CFPR").First.VALORNUMERICO1
            Dim PTRP As Decimal? = enumeraciones.Where(Function(n) n.CODIGO = "NOM.PTRP").First.VALORNUMERICO1

            ' Per-trienio rates used for administration trienios in ordinary payrolls and in the
            ' antigüedad complement. The counts are paired as A1 with tri1e, A2 with tri1c1, C1
            ' with tri1c2, C2 with tri1a1 and E with tri1a2.
            Dim tri1e As Double = 44.18
            Dim tri1c1 As Double = 36.02
            Dim tri1c2 As Double = 27.26
            Dim tri1a1 As Double = 18.55
            Dim tri1a2 As Double = 13.96

            ' Parliament trienio rates for ordinary payrolls, paired as A1 with tripade, A2 with
            ' tripac1, C1 with tripac2, C2 with tripaa1 and E with tripaa2.
            Dim tripade As Double = 80.38
            Dim tripac1 As Double = 69.51
            Dim tripac2 As Double = 52.19
            Dim tripaa1 As Double = 43.43
            Dim tripaa2 As Double = 39.75

            ' Administration trienio rates for extra-pay concepts, paired with groups A1 to E in
            ' declaration order, the same way as the ordinary set.
            Dim tri2e As Double = 27.26
            Dim tri2c1 As Double = 26.26
            Dim tri2c2 As Double = 23.54
            Dim tri2a1 As Double = 18.37
            Dim tri2a2 As Double = 13.96

            ' Parliament trienio rates for extra pay. They are applied as A1 with tripade2, A2
            ' with tripac12, C1 with tripaa12, C2 with tripac22 and E with tripa2, which is not
            ' the order in which they are declared.
            Dim tripade2 As Double = 49.6
            Dim tripac12 As Double = 50.67
            Dim tripaa12 As Double = 45.07
            Dim tripac22 As Double = 43.01
            Dim tripa2 As Double = 39.16

            ' Each group is one person. Everything declared inside this loop starts fresh for
            ' every person.
            For Each nom In nominas.ToList
                ' Per-person accumulators of recalculated minus paid, written to the TOTAL row:
                ' totac1 to I, totc1 to L, totAdmin to O, totade to R, totpa2 to U, totc1i to X,
                ' t_boe to AA, tota to AD, totade_boe to AG, totp2e to AJ, totpade_boe to AM and
                ' cd21 to AP.
                Dim totac1 As Double = 0
                Dim totc1 As Double = 0
                Dim totAdmin As Double = 0
                Dim totc1i As Double = 0
                Dim t_boe As Double = 0
                Dim tota As Double = 0
                Dim totade As Double = 0
                Dim totade_boe As Double = 0
                Dim totpa2 As Double = 0
                Dim totp2e As Double = 0
                Dim totpade_boe As Double = 0
                Dim cd21 As Double = 0

                Dim idPersona As Integer = nom.Key
                ' The person is fetched again by key. Its trienio counts and group feed the
                ' parliament trienios branch and the TOTAL row.
                Dim persona As PERSONAS = (From x In entidad.PERSONAS Where x.IDPERSONA = idPersona).First
                ' Ordering by FECHAINICIO and taking Last selects the post with the latest start.
                ' Last throws if the person has no posts at all.
                Dim ultimoPuesto As PUESTOSTRABAJO = persona.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last
                ' Same filters as the grouping query, plus ESLIQUIDACIONDIPUTADO = False, ordered
                ' by month. Settlement headers are skipped here. A person whose only headers are
                ' settlements still gets a TOTAL row, with every sum at zero.
                Dim cabeceras As List(Of NOMINATRABAJADORCABECERA) = (From x In entidad.NOMINATRABAJADORCABECERA Where x.IDPERSONA = nom.Key And x.NOMINAS.IDTIPO = idEnumeracionNomina And x.NOMINAS.IDSITUACIONNOMINA = idEnumeracionAcumula And x.NOMINAS.AÑO = 2018 And x.ESLIQUIDACIONDIPUTADO = False Order By x.NOMINAS.MES).ToList
                ' totp numbers this person's rows in column AQ, starting from 1, and also counts
                ' the TOTAL row.
                Dim totp As Integer = 0
                ' Overwritten on every header before it is read, so an extra-pay concept always
                ' uses the factor of its own header and never carries one over from an earlier
                ' month.
                Dim coef_jornada_nom_ex As Double = 1

                For Each n In cabeceras
                    ' Calendar days of the payroll period, both ends included. For example, 1
                    ' March to 31 March gives 30 + 1 = 31. Value throws if either date is null.
                    Dim ca As Double = n.NOMINAS.FECHAFIN.Value.Subtract(n.NOMINAS.FECHAINICIO.Value).TotalDays + 1
                    ' inc1 stays 1 unless this is the March payroll and the person has a strike
                    ' starting 8 March 2018.
                    Dim inc1 As Double = 1

                    If n.NOMINAS.MES = 3 And n.PERSONAS.HUELGAS.Any(Function(x) x.FECHAINICIO = New Date(2018, 3, 8)) Then
                        ' The strike's HORAS decide the March factor. When HORAS is zero or null,
                        ' the comparison below is False or Nothing, so the constant default is
                        ' kept. Otherwise the factor is 1 − hours/217. For example, 3.5 hours
                        ' gives 1 − 0.016129 ≈ 0.983871.
                        Dim hor As Decimal? = n.PERSONAS.HUELGAS.First(Function(x) x.FECHAINICIO = New Date(2018, 3, 8)).HORAS
                        inc1 = 0.967741935483871
                        If hor <> 0 Then
                            hor /= 217
                            hor = 1 - hor
                            inc1 = hor
                        End If
                    End If
                    Dim ca_pornomina As Double = 1
                    ' Same strike test for the June payroll, which feeds the extra-pay scaling
                    ' instead of cj.
                    If n.NOMINAS.MES = 6 And n.PERSONAS.HUELGAS.Any(Function(x) x.FECHAINICIO = New Date(2018, 3, 8)) Then
                        ' As in March: zero or null HORAS keep the constant default. Otherwise the
                        ' factor is 1 − hours/1274. For example, 14 hours gives 1 − 0.010989 ≈
                        ' 0.989011.
                        Dim hor As Decimal? = n.PERSONAS.HUELGAS.First(Function(x) x.FECHAINICIO = New Date(2018, 3, 8)).HORAS
                        ca_pornomina = 0.9945054945054945
                        If hor <> 0 Then
                            hor /= 1274
                            hor = 1 - hor
                            ca_pornomina = hor
                        End If
                    End If
                    ' The working-day coefficient computed next is (period days − unpaid leave
                    ' days) / period days × inc1. For example, a 31-day month with 2 unpaid days
                    ' and no strike gives 29/31 ≈ 0.9355.
                    coef_jornada_nom_ex = ca_pornomina
                    'coeficiente jornada
                    Dim cj As Double = (ca - n.DIASPERMISOSSINRETRIBUIR) / ca * inc1
                    ' One spreadsheet row per payroll header. fila moves before the writes, so
                    ' every cell of this header lands on the new row.
                    fila += 1
                    totp += 1
                    vdWorkBook.Worksheets(0).Cells("AQ" & fila.ToString.Trim).Value = totp

                    ' Columns A to F identify the row: personnel type, payroll description, NIF,
                    ' name, group and level.
                    vdWorkBook.Worksheets(0).Cells("A" & fila.ToString.Trim).Value = n.PERSONAS.TIPOPERSONALDESCRIPCION
                    vdWorkBook.Worksheets(0).Cells("B" & fila.ToString.Trim).Value = n.NOMINAS.DESCRIPCION
                    vdWorkBook.Worksheets(0).Cells("C" & fila.ToString.Trim).Value = n.PERSONAS.NIF
                    vdWorkBook.Worksheets(0).Cells("D" & fila.ToString.Trim).Value = n.PERSONAS.APELLIDOSNOMBRE
                    ' Group description taken from the header's own group ID. First throws if the
                    ' enumeration is missing.
                    vdWorkBook.Worksheets(0).Cells("E" & fila.ToString.Trim).Value = (From x In entidad.ENUMERACIONES Where x.IDENUMERACION = n.IDGRUPOFUNCIONARIO Select x.DESCRIPCION).First
                    vdWorkBook.Worksheets(0).Cells("F" & fila.ToString.Trim).Value = n.PERSONAS.NIVEL
                    Dim idPuestoTrabajo As Integer
                    Dim rt As NOMINATRABAJADORLINEA
                    ' The post comes from the first payroll line that carries a positive post ID.
                    ' When no line has one, the person's latest-started post is used.
                    If n.NOMINATRABAJADORLINEA.Any(Function(x) x.IDPUESTOTRABAJO > 0) Then
                        rt = n.NOMINATRABAJADORLINEA.First(Function(x) x.IDPUESTOTRABAJO > 0)
                        idPuestoTrabajo = rt.IDPUESTOTRABAJO
                    Else
                        idPuestoTrabajo = persona.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last.IDPUESTOSTRABAJO
                    End If

                    ' Value throws if the chosen post has no post type. The post type supplies the
                    ' reference amounts for the salary and other-complement concepts.
                    Dim idTipoPuesto As Integer = (From x In entidad.PUESTOSTRABAJO Where x.IDPUESTOSTRABAJO = idPuestoTrabajo).First.IDTIPOPUESTOTRABAJO.Value
                    Dim tp As TIPOSPUESTOSTRABAJO = (From x In entidad.TIPOSPUESTOSTRABAJO Where x.IDTIPOPUESTO = idTipoPuesto).First
                    ' total is the fraction of the period actually paid, taken from the CANTIDAD
                    ' of the salary line. It stays 1 when there is no salary line, or when
                    ' CANTIDAD equals the period days or equals 1. For example, 15 in a 30-day
                    ' month gives 0.5.
                    Dim total As Double = 1
                    If n.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idConceptoGeneralSueldo) Then
                        Dim cant As Decimal = n.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idConceptoGeneralSueldo).CANTIDAD
                        If Not Convert.ToDouble(cant) = ca And cant <> 1 Then
                            total = Convert.ToDouble(cant) / ca
                        End If
                    End If
                    ' nom_ef and seme are set only in the parliament trienios branch and read in
                    ' the parliament extra-pay branch of the same header. If the extra line is
                    ' enumerated first, it sees both as 0.
                    Dim nom_ef As Double = 0
                    Dim seme As Integer = 0
                    ' Only lines whose concept has RETRIBUCIONES set are recalculated. Other lines
                    ' leave their columns blank on this row.
                    Dim ca_nomina = (From x In n.NOMINATRABAJADORLINEA Where x.CONCEPTOSGENERALES.RETRIBUCIONES).ToList
                    ' Each line is tested against every concept ID with separate Ifs. A line that
                    ' matches none writes nothing, and every matching branch writes its own three
                    ' columns.
                    For Each p As NOMINATRABAJADORLINEA In (ca_nomina)

                        Dim cant As Double
                        If p.IDCONCEPTOGENERAL = idConceptoGeneralSueldo Then

                            Dim importe As Double = (From x In tp.CONCEPTOSTIPOSPUESTOSTRABAJO Where x.IDCONCEPTOSGENERALES = idConceptoGeneralSueldo Select imp = x.IMPORTE).First
                            cant = 3127.22
                            vdWorkBook.Worksheets(0).Cells("G" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("H" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("I" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            totac1 = totac1 + cant - p.TOTALRETRIBUCIONES
                        End If
                        ' Other complements: the post-type amount, or 0 when the post type lacks
                        ' it, scaled by REDUCCIONJORNADA, cj, total and 1.015, then rounded to
                        ' cents away from zero. For example, 1000 with every factor at 1 gives
                        ' 1015.00.
                        If p.IDCONCEPTOGENERAL = idConceptoOtrosComplementos Then
                            cant = 0
                            If tp.CONCEPTOSTIPOSPUESTOSTRABAJO.Any(Function(x) x.IDCONCEPTOSGENERALES = idConceptoOtrosComplementos) Then
                                cant = (From x In tp.CONCEPTOSTIPOSPUESTOSTRABAJO Where x.IDCONCEPTOSGENERALES = idConceptoOtrosComplementos Select x.IMPORTE).First
                            End If
                            cant = Math.Round(cant * Convert.ToDouble(p.REDUCCIONJORNADA) * cj * total * 1.015, 2, MidpointRounding.AwayFromZero)
                            vdWorkBook.Worksheets(0).Cells("J" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("K" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("L" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            totc1 = totc1 + cant - p.TOTALRETRIBUCIONES
                        End If

                        ' Administration trienios: each nonzero count is multiplied by its rate
                        ' and the results are summed. For example, 2 A1 trienios give 2 × 44.18 =
                        ' 88.36 before the reduction, cj and total scaling.
                        If p.IDCONCEPTOGENERAL = idConceptoGeneralTrieniosAdministracion Then
                            cant = 0

                            If n.PERSONAS.TRIENIOSADMINISTRACIONA1 Then
                                cant += n.PERSONAS.TRIENIOSADMINISTRACIONA1 * tri1e
                            End If

                            If n.PERSONAS.TRIENIOSADMINISTRACIONA2 Then
                                cant += n.PERSONAS.TRIENIOSADMINISTRACIONA2 * tri1c1
                            End If

                            If n.PERSONAS.TRIENIOSADMINISTRACIONC1 Then
                                cant += n.PERSONAS.TRIENIOSADMINISTRACIONC1 * tri1c2
                            End If

                            If n.PERSONAS.TRIENIOSADMINISTRACIONC2 Then
                                cant += n.PERSONAS.TRIENIOSADMINISTRACIONC2 * tri1a1
                            End If

                            If n.PERSONAS.TRIENIOSADMINISTRACIONE Then
                                cant += n.PERSONAS.TRIENIOSADMINISTRACIONE * tri1a2
                            End If
                            cant = Math.Round(cant * Convert.ToDouble(p.REDUCCIONJORNADA) * cj * total, 2, MidpointRounding.AwayFromZero)
                            ' When the line has a breakdown and the payroll is not March's, the
                            ' computed figure is discarded and replaced by the amount paid ×
                            ' 1.015. March keeps the recalculation so that the strike factor
                            ' applies.
                            If p.TIENEDESGLOSE And (Not n.NOMINAS.MES = 3) Then
                                cant = Math.Round(p.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            ' Columns P, Q and R hold paid, recalculated and difference. No
                            ' per-header write fills M, N or O.
                            vdWorkBook.Worksheets(0).Cells("P" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("Q" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("R" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            totade = totade + cant - p.TOTALRETRIBUCIONES
                        End If
                        ' Parliament trienios start from the person's stored counts. Only the
                        ' count of the line's group is then adjusted, by subtracting seme and
                        ' adding prop, before each count is weighted by its rate.
                        If p.IDCONCEPTOGENERAL = idConceptoGeneralTrieniosParla Then
                            Dim tpa1 As Double = persona.TRIENIOSPARLAMENTOA1
                            Dim tpa2 As Double = persona.TRIENIOSPARLAMENTOA2
                            Dim tpc1 As Double = persona.TRIENIOSPARLAMENTOC1
                            Dim tpc2 As Double = persona.TRIENIOSPARLAMENTOC2

                            Dim tpe As Double = persona.TRIENIOSPARLAMENTOE

                            cant = 0
                            Dim anyos As Integer = 0
                            Dim prop As Double = 0
                            Dim flagExtra As Boolean = False

                            'fecha de cumplimiento
                            Dim fcumt As Date? = n.PERSONAS.FECHACUMPLIMIENTOTRIENIO
                            ' Without a completion date, prop and seme stay 0 and the stored
                            ' counts are used unchanged.
                            If fcumt IsNot Nothing Then
                                ' A completion date inside the first-half window bounded by the
                                ' two parsed dates is moved back three years, and seme = 1 removes
                                ' one trienio from the group's count. For example, 15 March 2021
                                ' becomes 15 March 2018.
                                If fcumt.Value <= "20210630".FechaStringADate(True) And fcumt.Value >= "20210101".FechaStringADate(True) Then
                                    fcumt = fcumt.Value.AddYears(-3)
                                    seme = 1
                                Else
                                    seme = 0
                                End If
                                ' If the date falls inside the period, prop is the share of days
                                ' from that date to the end, inclusive. For example, 15 to 31
                                ' March gives 17 days, so prop = 17/31 ≈ 0.548.
                                If fcumt >= n.NOMINAS.FECHAINICIO And fcumt <= n.NOMINAS.FECHAFIN Then
                                    anyos = Math.Max(0, n.NOMINAS.FECHAFIN.Value.Subtract(fcumt.Value).TotalDays() + 1)
                                    If anyos = 0 Then
                                        anyos = n.NOMINAS.FECHAFIN.Value.Subtract(n.NOMINAS.FECHAINICIO.Value).TotalDays() + 1
                                    End If
                                    prop = anyos / ca
                                Else
                                    ' A 2018 date on or before the period start gives a whole
                                    ' period, so anyos equals ca and prop is exactly 1.
                                    If fcumt <= n.NOMINAS.FECHAINICIO And fcumt.Value.Year = 2018 Then
                                        anyos = n.NOMINAS.FECHAFIN.Value.Subtract(n.NOMINAS.FECHAINICIO.Value).TotalDays() + 1
                                        prop = anyos / ca
                                        flagExtra = True
                                    End If
                                End If
                            End If

                            ' nom_ef becomes 1 only when the whole period lies after the
                            ' completion date. The extra-pay branch then adds one trienio to every
                            ' nonzero parliament count.
                            If prop = 1 Then
                                nom_ef = 1
                            Else
                                nom_ef = 0
                            End If

                            ' The header's group is used unless the line names a post, in which
                            ' case that post's group wins. The description comes from the
                            ' in-memory enumerations, and First throws if the ID is absent.
                            Dim idGrupo As Integer? = n.IDGRUPOFUNCIONARIO
                            If p.IDPUESTOTRABAJO <> 0 Then
                                idGrupo = (From x In entidad.PUESTOSTRABAJO Where x.IDPUESTOSTRABAJO = p.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                            End If
                            Dim grupo As String = enumeraciones.First(Function(x) x.IDENUMERACION = idGrupo).DESCRIPCION.Trim
                            ' Descriptions other than the five listed leave every count unchanged,
                            ' so no partial trienio or seme adjustment is applied.
                            Select Case Trim(grupo)
                                Case "A1"
                                    tpa1 = tpa1 - seme + prop
                                Case "A2"
                                    tpa2 = tpa2 - seme + prop
                                Case "C1"
                                    tpc1 = tpc1 - seme + prop
                                Case "C2"
                                    tpc2 = tpc2 - seme + prop
                                Case "E"
                                    tpe = tpe - seme + prop
                            End Select
                            ' Weighted sum of the adjusted counts. For example, 3 A1 trienios with
                            ' no adjustment give 3 × 80.38 = 241.14 before scaling by reduction,
                            ' cj and total.
                            cant = tpa1 * tripade + tpa2 * tripac1 + tpc1 * tripac2 + tpc2 * tripaa1 + tpe * tripaa2
                            cant = Math.Round(cant * Convert.ToDouble(p.REDUCCIONJORNADA) * cj * total, 2, MidpointRounding.AwayFromZero)

                            ' Columns S, T and U. Unlike the administration trienios branch, there
                            ' is no breakdown override here.
                            vdWorkBook.Worksheets(0).Cells("S" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("T" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("U" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            totpa2 = totpa2 + cant - p.TOTALRETRIBUCIONES
                        End If

                        ' Salary extra: the post type must hold this concept or First throws, even
                        ' though the figure written to W is the fixed amount assigned next.
                        If p.IDCONCEPTOGENERAL = idConceptoGeneralSueldoExtra Then
                            cant = (From x In tp.CONCEPTOSTIPOSPUESTOSTRABAJO Where x.IDCONCEPTOSGENERALES = idConceptoGeneralSueldoExtra Select x.IMPORTE).First
                            cant = 3127.22
                            vdWorkBook.Worksheets(0).Cells("V" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("W" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("X" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            totc1i = totc1i + cant - p.TOTALRETRIBUCIONES
                        End If
                        ' Other complements extra: unlike the ordinary concept, there is no Any
                        ' guard, so a missing post-type amount throws. The scaling also leaves out
                        ' total.
                        If p.IDCONCEPTOGENERAL = idConceptoOtrosComplementosExtra Then
                            cant = (From x In tp.CONCEPTOSTIPOSPUESTOSTRABAJO Where x.IDCONCEPTOSGENERALES = idConceptoOtrosComplementosExtra Select x.IMPORTE).First
                            cant = Math.Round(cant * Convert.ToDouble(p.REDUCCIONJORNADA) * cj * 1.015, 2, MidpointRounding.AwayFromZero)
                            vdWorkBook.Worksheets(0).Cells("Y" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("Z" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("AA" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            t_boe = t_boe + cant - p.TOTALRETRIBUCIONES
                        End If
                        ' Administration trienios extra: the amount is built from counts × extra
                        ' rates when the person's stored extra amount is 0. Otherwise it is that
                        ' stored amount × 1.015. For example, 1 C1 trienio gives 23.54.
                        If p.IDCONCEPTOGENERAL = idConceptoGeneralTrieniosAdministracionExtra Then
                            cant = 0
                            If n.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA = 0 Then
                                If n.PERSONAS.TRIENIOSADMINISTRACIONA1 Then
                                    cant += n.PERSONAS.TRIENIOSADMINISTRACIONA1 * tri2e
                                End If

                                If n.PERSONAS.TRIENIOSADMINISTRACIONA2 Then
                                    cant += n.PERSONAS.TRIENIOSADMINISTRACIONA2 * tri2c1
                                End If

                                If n.PERSONAS.TRIENIOSADMINISTRACIONC1 Then
                                    cant += n.PERSONAS.TRIENIOSADMINISTRACIONC1 * tri2c2
                                End If

                                If n.PERSONAS.TRIENIOSADMINISTRACIONC2 Then
                                    cant += n.PERSONAS.TRIENIOSADMINISTRACIONC2 * tri2a1
                                End If

                                If n.PERSONAS.TRIENIOSADMINISTRACIONE Then
                                    cant += n.PERSONAS.TRIENIOSADMINISTRACIONE * tri2a2
                                End If
                            Else
                                cant = Math.Round(Double.Parse(n.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA) * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If
                            ' coef_jornada_nom_ex is the June strike factor (1 in other months).
                            ' Extra-pay amounts are scaled by REDUCCIONJORNADA and it, not by cj or total.
                            cant = Math.Round(cant * Convert.ToDouble(p.REDUCCIONJORNADA) * coef_jornada_nom_ex, 2, MidpointRounding.AwayFromZero)
                            If p.TIENEDESGLOSE And (Not n.NOMINAS.MES = 3) Then
                                cant = Math.Round(p.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If
                            ' Columns AE, AF and AG. No per-header write fills AB, AC or AD.
                            vdWorkBook.Worksheets(0).Cells("AE" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("AF" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("AG" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            totade_boe = totade_boe + cant - p.TOTALRETRIBUCIONES
                        End If
                        ' Parliament trienios extra use the raw counts from the header's person,
                        ' not the adjusted counts of the ordinary branch. Each nonzero count is
                        ' shifted by nom_ef − seme. For example, A1 = 3 with nom_ef = 1 and seme =
                        ' 0 gives 4 × 49.6 = 198.4.
                        If p.IDCONCEPTOGENERAL = idConceptoGeneralTrieniosParlaExtra Then
                            cant = 0

                            If n.PERSONAS.TRIENIOSPARLAMENTOA1 Then
                                cant += (n.PERSONAS.TRIENIOSPARLAMENTOA1 + nom_ef - seme) * tripade2
                            End If

                            If n.PERSONAS.TRIENIOSPARLAMENTOA2 Then
                                cant += (n.PERSONAS.TRIENIOSPARLAMENTOA2 + nom_ef - seme) * tripac12
                            End If

                            If n.PERSONAS.TRIENIOSPARLAMENTOC1 Then
                                cant += (n.PERSONAS.TRIENIOSPARLAMENTOC1 + nom_ef - seme) * tripaa12
                            End If

                            If n.PERSONAS.TRIENIOSPARLAMENTOC2 Then
                                cant += (n.PERSONAS.TRIENIOSPARLAMENTOC2 + nom_ef - seme) * tripac22
                            End If

                            If n.PERSONAS.TRIENIOSPARLAMENTOE Then
                                cant += (n.PERSONAS.TRIENIOSPARLAMENTOE + nom_ef - seme) * tripa2
                            End If
                            ' Scaled only by REDUCCIONJORNADA and the June strike factor, with no
                            ' breakdown override.
                            cant = Math.Round(cant * Convert.ToDouble(p.REDUCCIONJORNADA) * coef_jornada_nom_ex, 2, MidpointRounding.AwayFromZero)
                            vdWorkBook.Worksheets(0).Cells("AH" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("AI" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("AJ" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            totp2e = totp2e + cant - p.TOTALRETRIBUCIONES
                        End If
                        ' Antigüedad complement: sums rate differences over the person's
                        ' DIFERENCIATRIENIOS rows whose ID is greater than the payroll year and
                        ' that are flagged as extra pay.
                        If p.IDCONCEPTOGENERAL = idConceptoGeneralComplementoAntigue Then
                            cant = 0
                            Dim tc0ax As Double = 0
                            Dim tp0e As Double = 0

                            ' Each row's DESCRIPCION holds two group codes. Characters 0–1 give
                            ' the first and characters 3–4 the second, so Substring throws when
                            ' the description is shorter than five characters.
                            Dim trieniosAdmin = (From x In n.PERSONAS.DIFERENCIATRIENIOS Where x.IDDIFERENCIATRIENIOS > n.NOMINAS.AÑO And x.PAGAEXTRA = True).ToList
                            For Each ta In trieniosAdmin
                                ' TIPO "A" selects administration rates and "P" selects parliament
                                ' rates. Because the two rate variables live outside the loop, a
                                ' row with any other TIPO or an unknown code reuses the previous
                                ' row's rates.
                                If ta.TIPO = "A" Then
                                    Select Case ta.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            tc0ax = tri1e
                                        Case "A2"
                                            tc0ax = tri1c1
                                        Case "C1"
                                            tc0ax = tri1c2
                                        Case "C2"
                                            tc0ax = tri1a1
                                        Case "E"
                                            tc0ax = tri1a2
                                    End Select
                                    Select Case ta.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            tp0e = tri1e
                                        Case "A2"
                                            tp0e = tri1c1
                                        Case "C1"
                                            tp0e = tri1c2
                                        Case "C2"
                                            tp0e = tri1a1
                                        Case "E"
                                            tp0e = tri1a2
                                    End Select
                                End If
                                If ta.TIPO = "P" Then
                                    Select Case ta.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            tc0ax = tripade
                                        Case "A2"
                                            tc0ax = tripac1
                                        Case "C1"
                                            tc0ax = tripac2
                                        Case "C2"
                                            tc0ax = tripaa1
                                        Case "E"
                                            tc0ax = tripaa2
                                    End Select
                                    Select Case ta.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            tp0e = tripade
                                        Case "A2"
                                            tp0e = tripac1
                                        Case "C1"
                                            tp0e = tripac2
                                        Case "C2"
                                            tp0e = tripaa1
                                        Case "E"
                                            tp0e = tripaa2
                                    End Select
                                End If
                                ' Each row adds (first rate − second rate) × NUMEROTRIENIOS,
                                ' rounded with Math.Round's default banker's rounding. For
                                ' example, TIPO A, "C1 A2" and 2 trienios give (27.26 − 36.02) × 2
                                ' = −17.52. Value throws if NUMEROTRIENIOS is null.
                                cant += Math.Round((tc0ax - tp0e) * ta.NUMEROTRIENIOS.Value, 2)
                            Next

                            ' Scaled by reduction and cj, but not by total, then subject to the
                            ' same breakdown override outside March.
                            cant = Math.Round(cant * Convert.ToDouble(p.REDUCCIONJORNADA) * cj, 2, MidpointRounding.AwayFromZero)
                            If p.TIENEDESGLOSE And (Not n.NOMINAS.MES = 3) Then
                                cant = Math.Round(p.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            vdWorkBook.Worksheets(0).Cells("AK" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("AL" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("AM" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            totpade_boe = totpade_boe + cant - p.TOTALRETRIBUCIONES
                        End If
                        ' Extra-pay version of the antigüedad complement, using the extra rate
                        ' sets. For example, TIPO P, "A1 C1" and 1 trienio give 49.6 − 45.07 =
                        ' 4.53. The rate variables are shared across rows in the same way.
                        If p.IDCONCEPTOGENERAL = idConceptoGeneralComplementoAntigueExtra Then
                            Dim totcn As Double = 0
                            Dim totcn1 As Double = 0
                            Dim totcn2 As Double = 0
                            Dim trieniosAdmin = (From x In n.PERSONAS.DIFERENCIATRIENIOS Where x.IDDIFERENCIATRIENIOS > n.NOMINAS.AÑO And x.PAGAEXTRA = True).ToList
                            For Each ta In trieniosAdmin
                                If ta.TIPO = "A" Then
                                    Select Case ta.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            totcn1 = tri2e
                                        Case "A2"
                                            totcn1 = tri2c1
                                        Case "C1"
                                            totcn1 = tri2c2
                                        Case "C2"
                                            totcn1 = tri2a1
                                        Case "E"
                                            totcn1 = tri2a2
                                    End Select
                                    Select Case ta.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            totcn2 = tri2e
                                        Case "A2"
                                            totcn2 = tri2c1
                                        Case "C1"
                                            totcn2 = tri2c2
                                        Case "C2"
                                            totcn2 = tri2a1
                                        Case "E"
                                            totcn2 = tri2a2
                                    End Select
                                End If
                                If ta.TIPO = "P" Then
                                    Select Case ta.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            totcn1 = tripade2
                                        Case "A2"
                                            totcn1 = tripac12
                                        Case "C1"
                                            totcn1 = tripaa12
                                        Case "C2"
                                            totcn1 = tripac22
                                        Case "E"
                                            totcn1 = tripa2
                                    End Select
                                    Select Case ta.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            totcn2 = tripade2
                                        Case "A2"
                                            totcn2 = tripac12
                                        Case "C1"
                                            totcn2 = tripaa12
                                        Case "C2"
                                            totcn2 = tripac22
                                        Case "E"
                                            totcn2 = tripa2
                                    End Select
                                End If
                                totcn += Math.Round((totcn1 - totcn2) * ta.NUMEROTRIENIOS.Value, 2)
                            Next

                            ' Scaled by reduction and the June strike factor only.
                            cant = Math.Round(totcn * Convert.ToDouble(p.REDUCCIONJORNADA) * coef_jornada_nom_ex, 2, MidpointRounding.AwayFromZero)
                            If p.TIENEDESGLOSE And (Not n.NOMINAS.MES = 3) Then
                                cant = Math.Round(p.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If
                            vdWorkBook.Worksheets(0).Cells("AN" & fila.ToString.Trim).Value = p.TOTALRETRIBUCIONES
                            vdWorkBook.Worksheets(0).Cells("AO" & fila.ToString.Trim).Value = cant
                            vdWorkBook.Worksheets(0).Cells("AP" & fila.ToString.Trim).Value = cant - p.TOTALRETRIBUCIONES
                            cd21 = cd21 + cant - p.TOTALRETRIBUCIONES
                        End If
                    Next
                Next

                ' The TOTAL row follows the person's last header row and continues both the
                ' sheet-wide row counter and this person's numbering.
                fila += 1
                totp += 1
                vdWorkBook.Worksheets(0).Cells("AQ" & fila.ToString.Trim).Value = totp
                vdWorkBook.Worksheets(0).Cells("A" & fila.ToString.Trim).Value = persona.TIPOPERSONALDESCRIPCION
                vdWorkBook.Worksheets(0).Cells("B" & fila.ToString.Trim).Value = "TOTAL"
                vdWorkBook.Worksheets(0).Cells("C" & fila.ToString.Trim).Value = persona.NIF
                vdWorkBook.Worksheets(0).Cells("D" & fila.ToString.Trim).Value = persona.APELLIDOSNOMBRE
                ' Group taken from the person record, which can differ from the group shown on
                ' individual header rows.
                vdWorkBook.Worksheets(0).Cells("E" & fila.ToString.Trim).Value = (From x In entidad.ENUMERACIONES Where x.IDENUMERACION = persona.IDGRUPOFUNCIONARIO Select x.DESCRIPCION).First
                ' Blank strings in the amount columns keep the TOTAL row to identification fields
                ' and the difference sums. F and G are blank too.
                vdWorkBook.Worksheets(0).Cells("F" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("G" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("H" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("I" & fila.ToString.Trim).Value = totac1
                vdWorkBook.Worksheets(0).Cells("J" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("K" & fila.ToString.Trim).Value = ""

                vdWorkBook.Worksheets(0).Cells("L" & fila.ToString.Trim).Value = totc1

                vdWorkBook.Worksheets(0).Cells("M" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = ""

                vdWorkBook.Worksheets(0).Cells("O" & fila.ToString.Trim).Value = totAdmin
                vdWorkBook.Worksheets(0).Cells("P" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("Q" & fila.ToString.Trim).Value = ""

                vdWorkBook.Worksheets(0).Cells("R" & fila.ToString.Trim).Value = totade
                vdWorkBook.Worksheets(0).Cells("S" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("T" & fila.ToString.Trim).Value = ""

                vdWorkBook.Worksheets(0).Cells("U" & fila.ToString.Trim).Value = totpa2
                vdWorkBook.Worksheets(0).Cells("V" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("W" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("X" & fila.ToString.Trim).Value = totc1i

                vdWorkBook.Worksheets(0).Cells("Y" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("Z" & fila.ToString.Trim).Value = ""

                vdWorkBook.Worksheets(0).Cells("AA" & fila.ToString.Trim).Value = t_boe
                vdWorkBook.Worksheets(0).Cells("AB" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("AC" & fila.ToString.Trim).Value = ""

                vdWorkBook.Worksheets(0).Cells("AD" & fila.ToString.Trim).Value = tota
                vdWorkBook.Worksheets(0).Cells("AE" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("AF" & fila.ToString.Trim).Value = ""

                vdWorkBook.Worksheets(0).Cells("AG" & fila.ToString.Trim).Value = totade_boe
                vdWorkBook.Worksheets(0).Cells("AH" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("AI" & fila.ToString.Trim).Value = ""

                vdWorkBook.Worksheets(0).Cells("AJ" & fila.ToString.Trim).Value = totp2e
                vdWorkBook.Worksheets(0).Cells("AK" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("AL" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("AM" & fila.ToString.Trim).Value = totpade_boe

                vdWorkBook.Worksheets(0).Cells("AN" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("AO" & fila.ToString.Trim).Value = ""
                vdWorkBook.Worksheets(0).Cells("AP" & fila.ToString.Trim).Value = cd21

                ' Opaque yellow: alpha 255, red 255, green 255, blue 0.
                Dim f3 As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 255, 0)

                ' Highlights every column from A through AQ on the TOTAL row, so each person's
                ' block ends in a visible band.
                vdWorkBook.Worksheets(0).Range("A" & fila.ToString.Trim & ":AQ" & fila.ToString.Trim).Fill.BackgroundColor = f3

            Next

            ' Saves to a fixed path and overwrites any existing file. It throws if the folder does
            ' not exist, which lands in the Catch.
            IO.File.WriteAllBytes("c:\tmp\ATRASOSDIUTADOS2018.xls", vdWorkBook.SaveDocument(DocumentFormat.Xls))
            ' This uses the Windows Forms message box, while the Catch uses the WPF one.
            System.Windows.Forms.MessageBox.Show("Documento generado  'c:\tmp\ATRASOSDIUTADOS2018.xls'")
            End Using
        Catch ex As Exception
            ' Any failure, from a missing lookup row to file I/O, is shown with its stack trace
            ' and swallowed, so callers never see an exception.
            System.Windows.MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

End Class
