' Builds a pay-arrears spreadsheet for people whose type code is TIPPER.EVENTUAL. It loads an XLS
' template stored in the database, reads each of those people's accumulated ordinary payrolls for
' the hard-coded year, and recomputes selected pay concepts at new rates for each payroll month.
' Each concept fills a fixed triple of columns: amount paid, recomputed amount and their
' difference. There is one row per payroll, then a yellow TOTAL row per person that sums the
' differences. Rates come from in-code tables, post-type template amounts and per-payroll factors
' built before the concept loop, and the workbook is saved to a fixed local path.
Imports System.Data.Entity
Imports bd = bdParlamento
Imports System.IO
Imports System.Windows.Forms
Imports System.Security
Imports DevExpress.XtraReports.UI
Imports System.Drawing
Imports DevExpress.Drawing
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraRichEdit.API.Native
Imports System.Data.SqlClient
Imports DevExpress.Office
Imports DevExpress.Office.Utils
Imports DevExpress.Office.PInvoke
Imports System.Net.Mail
Imports System.Data.OleDb


Partial Public Class Informes

    ''' <summary>
    ''' Takes no input and returns nothing. Its only outputs are the saved workbook and a message
    ''' box, so a caller gets no signal of success or failure beyond what the user sees.
    ''' </summary>
    Public Shared Sub SubidaEventuales()
        ' A single Try wraps the whole run. Any First or Last on an empty sequence, any parse
        ' error or any file error ends the report before the file is written, and control falls to
        ' the Catch at the end.
        Try
            ' The context is opened on the first configured database with normal logging. Every
            ' entity read and navigation below happens inside this Using block, which disposes the
            ' context after the file is saved.
            Using entidades As bd.parlamentoEntities = bd.Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), bd.NivelLogs.Normal, "", "")
            Dim libro As New Workbook
            ' The template is the stored file of the PLANTILLAS row whose code is ATRSUBFUN. First
            ' throws if no such row exists, and only the first worksheet of the loaded workbook is
            ' written to below.
            Dim datosPlantilla As Byte() = entidades.PLANTILLAS.Where(Function(x) x.CODIGO = "ATRSUBFUN").First.FICHEROS.FICHERO
            libro.LoadDocument(datosPlantilla, DevExpress.Spreadsheet.DocumentFormat.Xls)
            ' fila is incremented before every write, so the first payroll lands on spreadsheet
            ' row 2 and row 1 of the template is never touched. Rows then run on without gaps from
            ' one person to the next.
            Dim fila As Integer = 1
            ' Enumeration codes are resolved to database ids once, before the loops, and each
            ' lookup throws if its code is absent. The temporary-staff type, the accumulated
            ' situation and payroll type N are the ids that the payroll queries filter on.
            Dim idtipoAltoCargo As Integer = entidades.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION
            Dim idtipoFuncionario As Integer = entidades.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").First.IDENUMERACION
            Dim idtipoEventual As Integer = entidades.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPPER.EVENTUAL").First.IDENUMERACION
            Dim idtipoInterino As Integer = entidades.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPPER.INTERINO").First.IDENUMERACION
            Dim idtipoLaboral As Integer = entidades.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPPER.LABORAL").First.IDENUMERACION
            Dim idtipoDipAsig As Integer = entidades.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPPER.DIPASIG").First.IDENUMERACION

            ' An accumulated payroll situation and ordinary payroll type N together select the
            ' payrolls whose concepts are recomputed. Both the outer grouping query and the
            ' per-person query use the same pair.
            Dim idSituAcumulada As Integer = entidades.ENUMERACIONES.Where(Function(x) x.CODIGO = "SITNOM.ACUMULADA").First.IDENUMERACION
            Dim idTipoN As Integer = entidades.ENUMERACIONES.Where(Function(x) x.CODIGO = "TIPONOM.N").First.IDENUMERACION

            ' All general concepts are loaded into memory once, and each id below is found by
            ' exact description text. These ids are what the per-line Ifs in the concept loop
            ' compare against, so a description that no longer matches makes First throw.
            Dim listaConceptos As List(Of bd.CONCEPTOSGENERALES) = entidades.CONCEPTOSGENERALES.ToList
            Dim idSueldo As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "SUELDO").First.IDCONCEPTOSGENERALES
            Dim idComplementoDestino As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "COMPLEMENTO DESTINO").First.IDCONCEPTOSGENERALES
            Dim idComplementoEspecifico As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "COMPLEMENTO ESPECIFICO").First.IDCONCEPTOSGENERALES
            ' Unlike its neighbours, this lookup trims the description and takes the Last match.
            ' If several concepts trim to the same text, the one that appears last in the loaded
            ' list wins.
            Dim idTrieniosAdministracion As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION.Trim = "TRIENIOS ADMINISTRACION").Last.IDCONCEPTOSGENERALES
            Dim idTrieniosParlamento As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "TRIENIOS PARLAMENTO").First.IDCONCEPTOSGENERALES
            Dim idSueldoExtra As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "SUELDO EXTRA").First.IDCONCEPTOSGENERALES
            Dim idComplementoDestinoExtra As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "COMPLEMENTO DESTINO EXTRA").First.IDCONCEPTOSGENERALES
            Dim idComplementoEspecificoExtra As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "COMPLEMENTO ESPECIFICO EXTRA").First.IDCONCEPTOSGENERALES
            Dim idtrieniosAntiguedadExtra As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD").First.IDCONCEPTOSGENERALES 'COMPLEMENTO DE ANTIGUEDAD EXTRA, pero es el rendimiento
            ' This id, found by the EXTRA description, drives columns AN to AP, while the id above
            ' drives AK to AM. The two branches that use them differ in their rate tables and in
            ' the factor applied at the end.
            Dim idtrieniosAntiguedadExtraAtraso As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD EXTRA").First.IDCONCEPTOSGENERALES
            Dim idTrieniosAdministracionExtra As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "TRIENIOS ADMINISTRACION EXTRA").First.IDCONCEPTOSGENERALES
            Dim idTrieniosParlamentoExtra As Integer = listaConceptos.Where(Function(x) x.DESCRIPCION = "TRIENIOS PARLAMENTO EXTRA").First.IDCONCEPTOSGENERALES

            'Cómo determinar el IPC que se va a aplicar en el 2017.
            'Según lo establecido en las Leyes de PGE de 2016 y 2017, la subida para el 2017 será la determinada por el Gobierno central en los PGE de 2017.

            Dim listaNominas As List(Of IGrouping(Of Integer, bd.NOMINATRABAJADORCABECERA)) = entidades.NOMINATRABAJADORCABECERA.Where(Function(x) x.PERSONAS.IDTIPO = idtipoEventual And x.NOMINAS.IDSITUACIONNOMINA = idSituAcumulada And x.NOMINAS.IDTIPO = idTipoN And x.NOMINAS.AÑO = 2018) _
                                                               .OrderBy(Function(x) x.PERSONAS.APELLIDOS) _
                                                               .GroupBy(Function(x) x.IDPERSONA) _
                                                               .ToList

            ' The enumeration table is cached in full so that a payroll's or post's group id can
            ' be turned into its description (A1, C2, I, IV and so on) in memory inside the loops,
            ' without a query per line.
            Dim listaEnumeraciones As List(Of bd.ENUMERACIONES) = entidades.ENUMERACIONES.Select(Function(n) n).ToList
            Dim idTmixtoSS As Decimal? = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.TMXSS").First.VALORNUMERICO1
            Dim idTmiss As Decimal? = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.TMISS").First.VALORNUMERICO1
            Dim idCssu As Decimal? = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.CSSU").First.VALORNUMERICO1
            Dim idCdsu As Decimal? = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.CDSU").First.VALORNUMERICO1
            Dim idcfpr As Decimal? = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.CFPR").First.VALORNUMERICO1
            Dim idptrp As Decimal? = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.PTRP").First.VALORNUMERICO1

            ' Per-triennium rates by group. These trienio values price administration triennia in
            ' the monthly pay and the type-A rows of the seniority differences in columns AK to
            ' AM.
            Dim trienioA1 As Double = 44.18
            Dim trienioA2 As Double = 36.02
            Dim trienioC1 As Double = 27.26
            Dim trienioC2 As Double = 18.55
            Dim trienioE As Double = 13.96

            ' The complDestino rates price parliament triennia in the monthly pay, the type-P rows
            ' of the seniority differences, and the seniority fallback used when those differences
            ' sum to zero.
            Dim complDestinoA1 As Double = 80.38
            Dim complDestinoA2 As Double = 69.51
            Dim complDestinoC1 As Double = 52.19
            Dim complDestinoC2 As Double = 43.43
            Dim complDestinoE As Double = 39.75

            ' The complEspecifico rates price administration triennia in the extra pay when the
            ' person has no stored amount. They also price the type-A rows of the arrears
            ' seniority differences in columns AN to AP.
            Dim complEspecificoA1 As Double = 27.26
            Dim complEspecificoA2 As Double = 26.26
            Dim complEspecificoC1 As Double = 23.54
            Dim complEspecificoC2 As Double = 18.37
            Dim complEspecificoE As Double = 13.96

            ' The ComplDestinoTribunales rates price parliament triennia in the extra pay, plus
            ' the type-P rows and the fallback of the arrears seniority branch.
            Dim ComplDestinoTribunalesA1 As Double = 49.6
            Dim ComplDestinoTribunalesA2 As Double = 50.67
            Dim ComplDestinoTribunalesC1 As Double = 45.07
            Dim ComplDestinoTribunalesC2 As Double = 43.01
            Dim ComplDestinoTribunalesE As Double = 39.16

            'Leer todos los conceptos de retribuciones
            For Each personaNomina In listaNominas.ToList
                ' Per-person running sums of recomputed minus paid, one for each column triple.
                ' They are reset for each person and written only in that person's TOTAL row,
                ' never in the payroll rows.
                Dim SubidaSue As Double = 0
                Dim SubidaSD As Double = 0
                Dim SubidaSE As Double = 0
                Dim SueldoExtra As Double = 0
                Dim CDExtra As Double = 0
                Dim CEExtra As Double = 0
                Dim TrieniosAd As Double = 0
                Dim TriAd As Double = 0
                Dim TrieniosPar As Double = 0
                Dim TriPExtra As Double = 0
                Dim Rendimiento As Double = 0
                Dim Rend As Double = 0

                ' The group key is the person's id. The groups come from payrolls filtered by
                ' temporary-staff type, accumulated situation, ordinary type and the hard-coded
                ' year.
                Dim idPersonaLU As Integer = personaNomina.Key

                ' The person is read again by id. The TOTAL row, the parliament-triennium counts
                ' and the post fallback use this object, while the per-payroll cells read the same
                ' person through nomina.PERSONAS.
                Dim personaLU = entidades.PERSONAS.Where(Function(x) x.IDPERSONA = idPersonaLU).First
                Dim puestoNormal = personaLU.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last

                ' The person's payrolls are queried again with the same filters as the outer
                ' query, now sorted by month, so this person's rows appear in month order.
                Dim listaNominatrabajador2 As List(Of bd.NOMINATRABAJADORCABECERA) = entidades.NOMINATRABAJADORCABECERA _
                          .Where(Function(x) x.IDPERSONA = personaNomina.Key And x.NOMINAS.IDTIPO = idTipoN And x.NOMINAS.IDSITUACIONNOMINA = idSituAcumulada And x.NOMINAS.AÑO = 2018) _
                          .OrderBy(Function(x) x.NOMINAS.MES) _
                          .ToList

                ' aActualizar numbers this person's rows in column AQ starting at 1, and the TOTAL
                ' row takes the next number after the last payroll row.
                Dim aActualizar As Integer = 0
                ' factorRendi starts at 1 for each person but is overwritten by every extra-salary
                ' line. It carries into later payrolls of the same person and is read by the other
                ' extra-pay branches.
                Dim factorRendi As Double = 1
                Dim colorTotal As System.Drawing.Color

                ' Each payroll month gets one row. Before its concept lines are read, four
                ' per-payroll values are built: the days in the period, a strike factor, the
                ' paid-days share and a reduced-working-day share.
                For Each nomina In listaNominatrabajador2
                    ' This is the inclusive day count of the payroll period: a period from the 1st
                    ' to the 30th gives 29 + 1 = 30. Both dates must have values, or .Value
                    ' throws.
                    Dim dias As Double = nomina.NOMINAS.FECHAFIN.Value.Subtract(nomina.NOMINAS.FECHAINICIO.Value).TotalDays + 1
                    ' A strike record starting on the fixed day lowers this factor in month 3
                    ' only. With recorded hours the factor is 1 - hours / 217, so 14 hours gives 1
                    ' - 14 / 217 ≈ 0.9355; otherwise the fixed constant below is used.
                    Dim factorResolucionConflicto As Double = 1
                    'Si hay huelga
                    If nomina.NOMINAS.MES = 3 And nomina.PERSONAS.HUELGAS.Any(Function(x) x.FECHAINICIO = New DateTime(2018, 3, 8)) Then
                        Dim horas As Decimal? = nomina.PERSONAS.HUELGAS.First(Function(x) x.FECHAINICIO = New DateTime(2018, 3, 8)).HORAS
                        factorResolucionConflicto = 0.967741935483871
                        ' A Decimal? in an If counts as true only when it has a nonzero value, so
                        ' null or zero hours keep the fixed constant.
                        If horas Then
                            factorResolucionConflicto = 1 - horas / 217
                        End If
                    End If

                    Dim factorResolucionConflicto6 As Double = 1
                    'Si hay huelga
                    If nomina.NOMINAS.MES = 6 And nomina.PERSONAS.HUELGAS.Any(Function(x) x.FECHAINICIO = New DateTime(2018, 3, 8)) Then
                        Dim horas As Decimal? = nomina.PERSONAS.HUELGAS.First(Function(x) x.FECHAINICIO = New DateTime(2018, 3, 8)).HORAS
                        factorResolucionConflicto6 = 0.9945054945054945
                        If horas Then
                            factorResolucionConflicto6 = 1 - horas / 1274
                        End If
                    End If

                    ' This is the share of the period actually paid, times the strike factor. For
                    ' example, 31 days with 2 unpaid leave days and no strike give (31 - 2) / 31 ≈
                    ' 0.9355. The monthly concepts and the AK–AM seniority branch use this factor;
                    ' the other extra-pay concepts use factorRendi instead.
                    Dim factorTrabajador As Double = (dias - nomina.DIASPERMISOSSINRETRIBUIR) / dias * factorResolucionConflicto

                    ' Starts a new row for this payroll and writes the identifying columns A to F.
                    ' A concept that is absent from the payroll leaves its column triple empty on
                    ' this row.
                    fila += 1
                    aActualizar += 1
                    libro.Worksheets(0).Cells("AQ" & fila.ToString.Trim).Value = aActualizar
                    libro.Worksheets(0).Cells("A" & fila.ToString.Trim).Value = nomina.PERSONAS.TIPOPERSONALDESCRIPCION
                    libro.Worksheets(0).Cells("B" & fila.ToString.Trim).Value = nomina.NOMINAS.DESCRIPCION
                    libro.Worksheets(0).Cells("C" & fila.ToString.Trim).Value = nomina.PERSONAS.NIF
                    libro.Worksheets(0).Cells("D" & fila.ToString.Trim).Value = nomina.PERSONAS.APELLIDOSNOMBRE
                    ' The group description is queried from the database by the payroll's group id
                    ' rather than taken from the cached list. First throws if the id is missing.
                    libro.Worksheets(0).Cells("E" & fila.ToString.Trim).Value = entidades.ENUMERACIONES.First(Function(x) x.IDENUMERACION = nomina.IDGRUPOFUNCIONARIO).DESCRIPCION
                    libro.Worksheets(0).Cells("F" & fila.ToString.Trim).Value = nomina.PERSONAS.NIVEL

                    'Leer puesto de trabajo de la nómina
                    Dim idPuesto As Integer
                    Dim idTipoPuesto As Integer
                    ' The post comes from the first payroll line that carries one. Only the post
                    ' type is kept; it supplies the template amounts that several branches start
                    ' from.
                    If nomina.NOMINATRABAJADORLINEA.Any(Function(x) x.IDPUESTOTRABAJO > 0) Then
                        idPuesto = nomina.NOMINATRABAJADORLINEA.First(Function(x) x.IDPUESTOTRABAJO > 0).IDPUESTOTRABAJO
                    Else
                        ' With no post on any line, the person's post with the latest start date
                        ' is used. Last throws if the person has no posts at all.
                        idPuesto = personaLU.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last.IDPUESTOSTRABAJO
                    End If
                    ' .Value throws if the post has no post type, and the following First throws
                    ' if that type id has no TIPOSPUESTOSTRABAJO row.
                    idTipoPuesto = entidades.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = idPuesto).IDTIPOPUESTOTRABAJO.Value
                    Dim tipoPuesto As bd.TIPOSPUESTOSTRABAJO = entidades.TIPOSPUESTOSTRABAJO.First(Function(x) x.IDTIPOPUESTO = idTipoPuesto)

                    Dim factorReduccionJornada As Double = 1
                    ' If the payroll has a salary line, its quantity can become a working-day
                    ' factor. A quantity that is neither the full day count nor 1 is divided by
                    ' the days: 15 over 30 days gives 0.5. Otherwise the factor stays 1.
                    If nomina.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idSueldo) Then
                        Dim cantidad As Decimal = nomina.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idSueldo).CANTIDAD
                        If CDbl(cantidad) <> dias And cantidad <> 1 Then factorReduccionJornada = CDbl(cantidad) / dias
                    End If

                    ' factorReduc and tresAnyos are reset for each payroll but set only inside the
                    ' parliament-triennium branches. The parliament-extra branch and the arrears
                    ' seniority fallback read whatever values those branches left, so their result
                    ' depends on the order of lines within the payroll.
                    Dim factorReduc As Double = 0
                    Dim tresAnyos As Integer = 0

                    'Accedemos a cada línea y detectamos los conceptos que hay que tratar para calcular su importe nuevo
                    For Each nomlin In nomina.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.RETRIBUCIONES).ToList

                        If personaLU.NIF = "00000000T" And nomina.NOMINAS.MES = 3 Then
                            Dim fallobreak As String = ""
                        End If

                        ' Each remuneration line is checked against the concept ids by independent
                        ' Ifs, and a line that matches none is ignored. Salary: the post-type
                        ' template times 1.015 is only a fallback (1000.00 becomes 1015.00); the
                        ' group table below replaces it for every listed group.
                        If nomlin.IDCONCEPTOGENERAL = idSueldo Then
                            Dim idGrupoFuncionario As Integer? = nomina.IDGRUPOFUNCIONARIO
                            ' A nonzero post id on the line overrides the payroll's group with
                            ' that post's group. The same override appears in the other
                            ' group-based branches.
                            If nomlin.IDPUESTOTRABAJO Then
                                idGrupoFuncionario = entidades.PUESTOSTRABAJO.Where(Function(x) x.IDPUESTOSTRABAJO = nomlin.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                            End If
                            ' The cached description is trimmed before matching, so descriptions
                            ' padded with spaces still hit the cases below. First throws if the
                            ' group id is not in the cached list.
                            Dim nivel As String = listaEnumeraciones.First(Function(n) n.IDENUMERACION = idGrupoFuncionario).DESCRIPCION.Trim
                            Dim subida2018 As Double = Math.Round(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(y) y.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = idSueldo).IMPORTE.GetValueOrDefault * 12 * 1.015 / 12, 2, MidpointRounding.AwayFromZero)

                            ' Groups A1, A2, C1, C2 and I, II, III, IV map pairwise onto the same
                            ' four monthly amounts. A group in neither set keeps the
                            ' template-based value computed above.
                            Select Case nivel.Trim
                                Case "A1"
                                    subida2018 = 1148.34
                                Case "A2"
                                    subida2018 = 992.94
                                Case "C1"
                                    subida2018 = 745.53
                                Case "C2"
                                    subida2018 = 620.48
                                Case "I"
                                    subida2018 = 1148.34
                                Case "II"
                                    subida2018 = 992.94
                                Case "III"
                                    subida2018 = 745.53
                                Case "IV"
                                    subida2018 = 620.48
                            End Select

                            ' With a breakdown in any month but 3, the amount is rebuilt from the
                            ' breakdown items. Each item's group amount is prorated by its
                            ' quantity over the period days: A1 with 10 of 30 days adds 1148.34 /
                            ' 30 × 10 = 382.78.
                            If nomlin.TIENEDESGLOSE And nomina.NOMINAS.MES <> 3 Then
                                subida2018 = 0

                                For Each desglose In nomlin.NOMINATRABAJADORLINEADESGLOSE.ToList

                                    Dim subidaLinea2018 As Double = 0
                                    idGrupoFuncionario = nomina.IDGRUPOFUNCIONARIO
                                    ' As at line level, a nonzero post id on the breakdown item
                                    ' replaces the payroll group for that item only.
                                    If desglose.IDPUESTOTRABAJO Then
                                        idGrupoFuncionario = entidades.PUESTOSTRABAJO.Where(Function(x) x.IDPUESTOSTRABAJO = desglose.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                                    End If

                                    nivel = listaEnumeraciones.First(Function(n) n.IDENUMERACION = idGrupoFuncionario).DESCRIPCION.Trim
                                    'Aquí si hay desglose leer cada elemento del desglose
                                    Select Case nivel.Trim
                                        Case "A1"
                                            subidaLinea2018 = 1148.34
                                        Case "A2"
                                            subidaLinea2018 = 992.94
                                        Case "C1"
                                            subidaLinea2018 = 745.53
                                        Case "C2"
                                            subidaLinea2018 = 620.48
                                        Case "I"
                                            subidaLinea2018 = 1148.34
                                        Case "II"
                                            subidaLinea2018 = 992.94
                                        Case "III"
                                            subidaLinea2018 = 745.53
                                        Case "IV"
                                            subidaLinea2018 = 620.48
                                    End Select

                                    ' Each item is rounded on its own before it is added, so the
                                    ' total can differ by cents from rounding the sum. An item
                                    ' whose group matches no case adds 0.
                                    subida2018 += Math.Round(subidaLinea2018 / dias * desglose.CANTIDAD, 2, MidpointRounding.AwayFromZero)

                                Next
                            End If

                            ' The final salary is the table or breakdown amount scaled by the
                            ' line's own reduction, the paid-days factor and the working-day
                            ' factor, rounded half away from zero. In the breakdown case these
                            ' factors come on top of the proration by quantity.
                            subida2018 = Math.Round(subida2018 * nomlin.REDUCCIONJORNADA * factorTrabajador * factorReduccionJornada, 2, MidpointRounding.AwayFromZero)
                            libro.Worksheets(0).Cells("G" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("H" & fila.ToString.Trim).Value = subida2018
                            libro.Worksheets(0).Cells("I" & fila.ToString.Trim).Value = subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)

                            SubidaSue = SubidaSue + subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                        If nomlin.IDCONCEPTOGENERAL = idComplementoDestino Then
                            Dim idGrupoFuncionario As Integer? = nomina.IDGRUPOFUNCIONARIO
                            ' Destination complement: the level starts as the person's level and
                            ' is raised to the post type's level and then to the line's post level
                            ' wherever the > comparisons on these values say so.
                            Dim nivel2018 As String = nomina.PERSONAS.NIVEL
                            If tipoPuesto.NIVEL > personaLU.NIVEL Then nivel2018 = tipoPuesto.NIVEL

                            If nomlin.IDPUESTOTRABAJO Then
                                Dim puesto As bd.PUESTOSTRABAJO = entidades.PUESTOSTRABAJO.Where(Function(x) x.IDPUESTOSTRABAJO = nomlin.IDPUESTOTRABAJO).First
                                idGrupoFuncionario = puesto.IDGRUPOFUNCIONARIO
                                ' The line's post also supplies the group, though this branch
                                ' selects its amount by level alone. The group description is
                                ' looked up but does not enter the amount.
                                If puesto.NIVEL > nivel2018 Then nivel2018 = puesto.NIVEL
                            End If

                            Dim nivel As String = listaEnumeraciones.First(Function(n) n.IDENUMERACION = idGrupoFuncionario).DESCRIPCION.Trim
                            ' The template times 1.015 is kept only for a level missing from the
                            ' table. For a listed level the fixed value replaces it, e.g. level 14
                            ' gives Math.Round(315.8274, 2) = 315.83.
                            Dim subida2018 As Double = Math.Round(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(y) y.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = idComplementoDestino).IMPORTE.GetValueOrDefault * 12 * 1.015 / 12, 2, MidpointRounding.AwayFromZero)
                            Select Case nivel2018
                                Case "14"
                                    subida2018 = Math.Round(315.82739999999995, 2, MidpointRounding.AwayFromZero)
                                Case "15"
                                    subida2018 = Math.Round(339.0404499999999, 2, MidpointRounding.AwayFromZero)
                                Case "16"
                                    subida2018 = Math.Round(362.32455, 2, MidpointRounding.AwayFromZero)
                                Case "18"
                                    subida2018 = Math.Round(408.77095, 2, MidpointRounding.AwayFromZero)
                                Case "20"
                                    subida2018 = Math.Round(455.27825, 2, MidpointRounding.AwayFromZero)
                                Case "22"
                                    subida2018 = Math.Round(527.89135, 2, MidpointRounding.AwayFromZero)
                                Case "24"
                                    subida2018 = Math.Round(603.5595999999999, 2, MidpointRounding.AwayFromZero)
                                Case "26"
                                    subida2018 = Math.Round(722.93375, 2, MidpointRounding.AwayFromZero)
                                Case "27"
                                    subida2018 = Math.Round(824.0277500000001, 2, MidpointRounding.AwayFromZero)
                                Case "28"
                                    subida2018 = Math.Round(861.8771, 2, MidpointRounding.AwayFromZero)
                                Case "29"
                                    subida2018 = Math.Round(899.6959999999999, 2, MidpointRounding.AwayFromZero)
                                Case "30"
                                    subida2018 = Math.Round(1003.0534499999999, 2, MidpointRounding.AwayFromZero)
                            End Select

                            ' The level amount is scaled like the salary. Then, with a breakdown
                            ' outside month 3, it is replaced by the paid amount times 1.015,
                            ' which discards that scaling.
                            subida2018 = Math.Round(subida2018 * nomlin.REDUCCIONJORNADA * factorTrabajador * factorReduccionJornada, 2, MidpointRounding.AwayFromZero)
                            If nomlin.TIENEDESGLOSE And nomina.NOMINAS.MES <> 3 Then
                                subida2018 = Math.Round(nomlin.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            ' Columns J, K and L hold the destination complement's paid,
                            ' recomputed and difference values.
                            libro.Worksheets(0).Cells("J" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("K" & fila.ToString.Trim).Value = subida2018
                            libro.Worksheets(0).Cells("L" & fila.ToString.Trim).Value = subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)

                            SubidaSD = SubidaSD + subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                        If nomlin.IDCONCEPTOGENERAL = idComplementoEspecifico Then
                            ' Specific complement: this is always the paid amount raised by 1.015,
                            ' with no template, table or factors. For example, 500.00 paid gives
                            ' 507.50 and a difference of 7.50 in column O.
                            Dim subida2018 As Double = Math.Round(CDbl(nomlin.TOTALRETRIBUCIONES) * 1.015, 2, MidpointRounding.AwayFromZero)
                            Dim RetriE As Double = CDbl(nomlin.TOTALRETRIBUCIONES)

                            subida2018 = Math.Round(RetriE * 1.015, 2, MidpointRounding.AwayFromZero)

                            libro.Worksheets(0).Cells("M" & fila.ToString.Trim).Value = RetriE
                            libro.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = subida2018
                            libro.Worksheets(0).Cells("O" & fila.ToString.Trim).Value = subida2018 - RetriE

                            SubidaSE = SubidaSE + subida2018 - RetriE
                        End If

                        ' Administration triennia: each group's count on the person times its
                        ' trienio rate. For example, 2 in A1 and 1 in C1 give 2 × 44.18 + 27.26 =
                        ' 115.62 before scaling; a zero or null count adds nothing.
                        If nomlin.IDCONCEPTOGENERAL = idTrieniosAdministracion Then
                            Dim trienios As Double = 0
                            If nomina.PERSONAS.TRIENIOSADMINISTRACIONA1 Then trienios = nomina.PERSONAS.TRIENIOSADMINISTRACIONA1 * trienioA1
                            If nomina.PERSONAS.TRIENIOSADMINISTRACIONA2 Then trienios = trienios + nomina.PERSONAS.TRIENIOSADMINISTRACIONA2 * trienioA2
                            If nomina.PERSONAS.TRIENIOSADMINISTRACIONC1 Then trienios = trienios + nomina.PERSONAS.TRIENIOSADMINISTRACIONC1 * trienioC1
                            If nomina.PERSONAS.TRIENIOSADMINISTRACIONC2 Then trienios = trienios + nomina.PERSONAS.TRIENIOSADMINISTRACIONC2 * trienioC2
                            If nomina.PERSONAS.TRIENIOSADMINISTRACIONE Then trienios = trienios + nomina.PERSONAS.TRIENIOSADMINISTRACIONE * trienioE

                            trienios = Math.Round(trienios * nomlin.REDUCCIONJORNADA * factorTrabajador * factorReduccionJornada, 2, MidpointRounding.AwayFromZero)
                            ' With a breakdown outside month 3, the count-based figure is replaced
                            ' by the paid amount times 1.015.
                            If nomlin.TIENEDESGLOSE And nomina.NOMINAS.MES <> 3 Then
                                trienios = Math.Round(nomlin.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            ' Columns P, Q and R hold the administration triennia; their
                            ' differences feed TrieniosAd.
                            libro.Worksheets(0).Cells("P" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("Q" & fila.ToString.Trim).Value = trienios
                            libro.Worksheets(0).Cells("R" & fila.ToString.Trim).Value = trienios - CDbl(nomlin.TOTALRETRIBUCIONES)

                            TrieniosAd = TrieniosAd + trienios - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                        ' Parliament triennia: the counts start from the person's record, then the
                        ' payroll's group is adjusted for a triennium that falls due in this
                        ' payroll.
                        If nomlin.IDCONCEPTOGENERAL = idTrieniosParlamento Then
                            'Si ya tiene el plazo de los tres años cumplido
                            Dim TriA1 As Double = personaLU.TRIENIOSPARLAMENTOA1
                            Dim TriA2 As Double = personaLU.TRIENIOSPARLAMENTOA2
                            Dim TriC1 As Double = personaLU.TRIENIOSPARLAMENTOC1
                            Dim TriC2 As Double = personaLU.TRIENIOSPARLAMENTOC2
                            Dim TriE As Double = personaLU.TRIENIOSPARLAMENTOE
                            Dim trienios As Double = 0
                            Dim diasTrienio As Integer = 0
                            Dim fraccionTrienio As Double = 0
                            Dim incremento As Boolean = False

                            ' If the due date lies in the fixed six-month window, it is moved back
                            ' three years and tresAnyos becomes 1, which removes one triennium
                            ' from the group below. Any other date sets tresAnyos to 0, and a
                            ' person with no due date leaves it at whatever it held.
                            Dim fechaTrienio As Date? = nomina.PERSONAS.FECHACUMPLIMIENTOTRIENIO
                            If fechaTrienio.HasValue Then
                                If fechaTrienio.Value <= norbeno.Extensiones.StringExtensions.FechaStringADate("20210630", True) And
                                    fechaTrienio.Value >= norbeno.Extensiones.StringExtensions.FechaStringADate("20210101", True) Then
                                    fechaTrienio = fechaTrienio.Value.AddYears(-3)
                                    tresAnyos = 1
                                Else
                                    tresAnyos = 0
                                End If
                                ' A due date inside the period gives the share of days from that
                                ' date to the end. For example, due on the 21st of a 1–30 period
                                ' gives (30 - 21 + 1) / 30 = 10 / 30 ≈ 0.333. A date before the
                                ' period start but within the hard-coded year gives the whole
                                ' period, a fraction of 1.
                                If fechaTrienio >= nomina.NOMINAS.FECHAINICIO And
                                    fechaTrienio <= nomina.NOMINAS.FECHAFIN Then
                                    diasTrienio = Math.Max(0, nomina.NOMINAS.FECHAFIN.Value.Subtract(fechaTrienio.Value).TotalDays + 1)
                                    If diasTrienio = 0 Then
                                        'tomar todos los dias de la nómina
                                        diasTrienio = nomina.NOMINAS.FECHAFIN.Value.Subtract(nomina.NOMINAS.FECHAINICIO.Value).TotalDays + 1
                                    End If
                                    fraccionTrienio = diasTrienio / dias

                                ElseIf fechaTrienio <= nomina.NOMINAS.FECHAINICIO And fechaTrienio.Value.Year = 2018 Then
                                    diasTrienio = nomina.NOMINAS.FECHAFIN.Value.Subtract(nomina.NOMINAS.FECHAINICIO.Value).TotalDays + 1
                                    fraccionTrienio = diasTrienio / dias
                                    incremento = True
                                End If
                            End If

                            ' factorReduc is 1 only when the triennium covers the whole period; a
                            ' partial fraction gives 0. The parliament-extra branch and the
                            ' arrears fallback add this whole unit rather than the fraction.
                            If fraccionTrienio = 1 Then
                                factorReduc = 1
                            Else
                                factorReduc = 0
                            End If

                            Dim idGrupoFuncionario As Integer? = nomina.IDGRUPOFUNCIONARIO

                            If nomlin.IDPUESTOTRABAJO Then
                                idGrupoFuncionario = entidades.PUESTOSTRABAJO.Where(Function(x) x.IDPUESTOSTRABAJO = nomlin.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                            End If
                            Dim nivel As String = listaEnumeraciones.First(Function(n) n.IDENUMERACION = idGrupoFuncionario).DESCRIPCION.Trim

                            ' Only the payroll's group, or the line post's group, is adjusted: it
                            ' loses tresAnyos and gains the fraction. So 3 in A1 with tresAnyos 0
                            ' and fraction 1/3 becomes 3.333, and a group outside the five cases
                            ' leaves every count as stored.
                            Select Case Trim(nivel)
                                Case "A1"
                                    TriA1 = TriA1 - tresAnyos + fraccionTrienio
                                Case "A2"
                                    TriA2 = TriA2 - tresAnyos + fraccionTrienio
                                Case "C1"
                                    TriC1 = TriC1 - tresAnyos + fraccionTrienio
                                Case "C2"
                                    TriC2 = TriC2 - tresAnyos + fraccionTrienio
                                Case "E"
                                    TriE = TriE - tresAnyos + fraccionTrienio
                            End Select

                            ' The adjusted counts are priced with the complDestino rates: 3 A1
                            ' triennia give 3 × 80.38 = 241.14. This branch has no breakdown
                            ' override, so it always yields the scaled count-based amount.
                            trienios = TriA1 * complDestinoA1 + TriA2 * complDestinoA2 + TriC1 * complDestinoC1 + TriC2 * complDestinoC2 + TriE * complDestinoE

                            trienios = Math.Round(trienios * nomlin.REDUCCIONJORNADA * factorTrabajador * factorReduccionJornada, 2, MidpointRounding.AwayFromZero)

                            libro.Worksheets(0).Cells("S" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("T" & fila.ToString.Trim).Value = trienios
                            libro.Worksheets(0).Cells("U" & fila.ToString.Trim).Value = trienios - CDbl(nomlin.TOTALRETRIBUCIONES)

                            ' Columns S, T and U hold the parliament triennia; their differences
                            ' feed TrieniosPar.
                            TrieniosPar = TrieniosPar + trienios - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                        If nomlin.IDCONCEPTOGENERAL = idSueldoExtra Then
                            Dim idGrupoFuncionario As Integer? = nomina.IDGRUPOFUNCIONARIO

                            If nomlin.IDPUESTOTRABAJO Then
                                idGrupoFuncionario = entidades.PUESTOSTRABAJO.Where(Function(x) x.IDPUESTOSTRABAJO = nomlin.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                            End If
                            Dim nivel As String = listaEnumeraciones.First(Function(n) n.IDENUMERACION = idGrupoFuncionario).DESCRIPCION.Trim

                            Dim subida2018 As Double = System.Math.Round(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(y) y.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = idSueldoExtra).IMPORTE.GetValueOrDefault, 2, MidpointRounding.AwayFromZero)
                            ' Extra salary: the template amount serves only to derive factorRendi
                            ' as paid divided by template, so 354.31 paid on a 708.62 template
                            ' gives 0.5. A zero template makes the Double division give infinity
                            ' or NaN instead of throwing.
                            factorRendi = CDbl(nomlin.TOTALRETRIBUCIONES) / subida2018

                            ' As in the monthly salary, A1–C2 and I–IV share four values, and a
                            ' group in neither set keeps the template amount.
                            Select Case nivel.Trim
                                Case "A1"
                                    subida2018 = 708.61
                                Case "A2"
                                    subida2018 = 724.16
                                Case "C1"
                                    subida2018 = 644.35
                                Case "C2"
                                    subida2018 = 614.82
                                Case "I"
                                    subida2018 = 708.61
                                Case "II"
                                    subida2018 = 724.16
                                Case "III"
                                    subida2018 = 644.35
                                Case "IV"
                                    subida2018 = 614.82
                            End Select

                            ' The table value is scaled by the line reduction and factorRendi, not
                            ' by the paid-days factors: C2 at factor 0.5 gives 614.82 × 0.5 =
                            ' 307.41.
                            subida2018 = Math.Round(subida2018 * nomlin.REDUCCIONJORNADA * factorRendi, 2, MidpointRounding.AwayFromZero)

                            ' With a breakdown outside month 3, the paid amount times 1.015
                            ' replaces the figure, as in the other branches.
                            If nomlin.TIENEDESGLOSE And nomina.NOMINAS.MES <> 3 Then
                                subida2018 = Math.Round(nomlin.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            libro.Worksheets(0).Cells("V" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("W" & fila.ToString.Trim).Value = subida2018
                            libro.Worksheets(0).Cells("X" & fila.ToString.Trim).Value = subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)

                            SueldoExtra = SueldoExtra + subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                        ' Extra destination complement: the level is chosen as in the monthly
                        ' complement, but without considering the post type's level.
                        If nomlin.IDCONCEPTOGENERAL = idComplementoDestinoExtra Then
                            Dim idGrupoFuncionario As Integer? = nomina.IDGRUPOFUNCIONARIO
                            Dim nivel As String = nomina.PERSONAS.NIVEL

                            If nomlin.IDPUESTOTRABAJO Then
                                Dim puesto As bd.PUESTOSTRABAJO = entidades.PUESTOSTRABAJO.Where(Function(x) x.IDPUESTOSTRABAJO = nomlin.IDPUESTOTRABAJO).First
                                idGrupoFuncionario = puesto.IDGRUPOFUNCIONARIO
                                If puesto.NIVEL > nivel Then nivel = puesto.NIVEL
                            End If

                            ' Unlike the monthly complement, this template amount is not raised by
                            ' 1.015, and it is kept only for a level missing from the table.
                            Dim subida2018 As Double = System.Math.Round(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(y) y.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = idComplementoDestinoExtra).IMPORTE.GetValueOrDefault, 2, MidpointRounding.AwayFromZero)

                            Select Case nivel
                                Case "14"
                                    subida2018 = Math.Round(315.82739999999995, 2, MidpointRounding.AwayFromZero)
                                Case "15"
                                    subida2018 = Math.Round(339.0404499999999, 2, MidpointRounding.AwayFromZero)
                                Case "16"
                                    subida2018 = Math.Round(362.32455, 2, MidpointRounding.AwayFromZero)
                                Case "18"
                                    subida2018 = Math.Round(408.77095, 2, MidpointRounding.AwayFromZero)
                                Case "20"
                                    subida2018 = Math.Round(455.27825, 2, MidpointRounding.AwayFromZero)
                                Case "22"
                                    subida2018 = Math.Round(527.89135, 2, MidpointRounding.AwayFromZero)
                                Case "24"
                                    subida2018 = Math.Round(603.5595999999999, 2, MidpointRounding.AwayFromZero)
                                Case "26"
                                    subida2018 = Math.Round(722.93375, 2, MidpointRounding.AwayFromZero)
                                Case "27"
                                    subida2018 = Math.Round(824.0277500000001, 2, MidpointRounding.AwayFromZero)
                                Case "28"
                                    subida2018 = Math.Round(861.8771, 2, MidpointRounding.AwayFromZero)
                                Case "29"
                                    subida2018 = Math.Round(899.6959999999999, 2, MidpointRounding.AwayFromZero)
                                Case "30"
                                    subida2018 = Math.Round(1003.0534499999999, 2, MidpointRounding.AwayFromZero)
                            End Select

                            ' The amount is scaled by factorRendi from the extra-salary line, so
                            ' it depends on that line having been processed earlier for this
                            ' person. A breakdown outside month 3 replaces it with paid × 1.015.
                            subida2018 = Math.Round(subida2018 * nomlin.REDUCCIONJORNADA * factorRendi, 2, MidpointRounding.AwayFromZero)
                            If nomlin.TIENEDESGLOSE And nomina.NOMINAS.MES <> 3 Then
                                subida2018 = Math.Round(nomlin.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            libro.Worksheets(0).Cells("Y" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("Z" & fila.ToString.Trim).Value = subida2018
                            libro.Worksheets(0).Cells("AA" & fila.ToString.Trim).Value = subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)

                            CDExtra = CDExtra + subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                        If nomlin.IDCONCEPTOGENERAL = idComplementoEspecificoExtra Then
                            ' Extra specific complement: the post-type template raised by 1.015
                            ' and scaled by factorRendi, so a 600.00 template at factor 1 gives
                            ' 609.00.
                            Dim subida2018 As Double = Math.Round(CDbl(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(y) y.CONCEPTOSGENERALES.IDCONCEPTOSGENERALES = idComplementoEspecificoExtra).IMPORTE) * 1.015, 2, MidpointRounding.AwayFromZero)
                            subida2018 = Math.Round(subida2018 * nomlin.REDUCCIONJORNADA * factorRendi, 2, MidpointRounding.AwayFromZero)
                            If nomlin.TIENEDESGLOSE And nomina.NOMINAS.MES <> 3 Then
                                subida2018 = Math.Round(nomlin.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If
                            ' Columns AB, AC and AD hold the extra specific complement; their
                            ' differences feed CEExtra.
                            Dim retribucion As Double = CDbl(nomlin.TOTALRETRIBUCIONES)

                            libro.Worksheets(0).Cells("AB" & fila.ToString.Trim).Value = retribucion
                            libro.Worksheets(0).Cells("AC" & fila.ToString.Trim).Value = subida2018
                            libro.Worksheets(0).Cells("AD" & fila.ToString.Trim).Value = subida2018 - retribucion

                            CEExtra = CEExtra + subida2018 - retribucion
                        End If

                        If nomlin.IDCONCEPTOGENERAL = idTrieniosAdministracionExtra Then
                            Dim trieniosExtra As Double = 0

                            ' Administration triennia in the extra pay. With no stored amount on
                            ' the person, the counts are priced with the complEspecifico rates.
                            If nomina.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA = 0 Then

                                If nomina.PERSONAS.TRIENIOSADMINISTRACIONA1 Then trieniosExtra = trieniosExtra + nomina.PERSONAS.TRIENIOSADMINISTRACIONA1 * complEspecificoA1
                                If nomina.PERSONAS.TRIENIOSADMINISTRACIONA2 Then trieniosExtra = trieniosExtra + nomina.PERSONAS.TRIENIOSADMINISTRACIONA2 * complEspecificoA2
                                If nomina.PERSONAS.TRIENIOSADMINISTRACIONC1 Then trieniosExtra = trieniosExtra + nomina.PERSONAS.TRIENIOSADMINISTRACIONC1 * complEspecificoC1
                                If nomina.PERSONAS.TRIENIOSADMINISTRACIONC2 Then trieniosExtra = trieniosExtra + nomina.PERSONAS.TRIENIOSADMINISTRACIONC2 * complEspecificoC2
                                If nomina.PERSONAS.TRIENIOSADMINISTRACIONE Then trieniosExtra = trieniosExtra + nomina.PERSONAS.TRIENIOSADMINISTRACIONE * complEspecificoE

                            Else
                                ' A stored amount is parsed and raised by 1.015 instead of being
                                ' computed from counts. Double.Parse throws on text that is not a
                                ' number, which ends the whole report.
                                trieniosExtra = Math.Round(Double.Parse(nomina.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA) * 1.015, 2, MidpointRounding.AwayFromZero)

                            End If

                            ' The amount is scaled by the line reduction and factorRendi, then
                            ' replaced by paid × 1.015 when there is a breakdown outside month 3.
                            trieniosExtra = Math.Round(trieniosExtra * nomlin.REDUCCIONJORNADA * factorRendi, 2, MidpointRounding.AwayFromZero)
                            If nomlin.TIENEDESGLOSE And nomina.NOMINAS.MES <> 3 Then
                                trieniosExtra = Math.Round(nomlin.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            libro.Worksheets(0).Cells("AE" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("AF" & fila.ToString.Trim).Value = trieniosExtra
                            libro.Worksheets(0).Cells("AG" & fila.ToString.Trim).Value = trieniosExtra - CDbl(nomlin.TOTALRETRIBUCIONES)

                            TriAd = TriAd + trieniosExtra - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                        If nomlin.IDCONCEPTOGENERAL = idTrieniosParlamentoExtra Then
                            Dim trieniosExtra As Double = 0

                            ' Parliament triennia in the extra pay: each nonzero count gets the
                            ' factorReduc and tresAnyos left by the earlier branch, then is priced
                            ' at the tribunal rates. For example, 4 in A2 with factorReduc 1 and
                            ' tresAnyos 0 give 5 × 50.67 = 253.35. Unlike the monthly branch,
                            ' every group the person has is adjusted, not only the payroll's
                            ' group.
                            If nomina.PERSONAS.TRIENIOSPARLAMENTOA1 Then trieniosExtra = trieniosExtra + (nomina.PERSONAS.TRIENIOSPARLAMENTOA1 + factorReduc - tresAnyos) * ComplDestinoTribunalesA1
                            If nomina.PERSONAS.TRIENIOSPARLAMENTOA2 Then trieniosExtra = trieniosExtra + (nomina.PERSONAS.TRIENIOSPARLAMENTOA2 + factorReduc - tresAnyos) * ComplDestinoTribunalesA2
                            If nomina.PERSONAS.TRIENIOSPARLAMENTOC1 Then trieniosExtra = trieniosExtra + (nomina.PERSONAS.TRIENIOSPARLAMENTOC1 + factorReduc - tresAnyos) * ComplDestinoTribunalesC1
                            If nomina.PERSONAS.TRIENIOSPARLAMENTOC2 Then trieniosExtra = trieniosExtra + (nomina.PERSONAS.TRIENIOSPARLAMENTOC2 + factorReduc - tresAnyos) * ComplDestinoTribunalesC2
                            If nomina.PERSONAS.TRIENIOSPARLAMENTOE Then trieniosExtra = trieniosExtra + (nomina.PERSONAS.TRIENIOSPARLAMENTOE + factorReduc - tresAnyos) * ComplDestinoTribunalesE

                            ' This branch has no breakdown override and uses factorRendi, not the
                            ' paid-days factor.
                            trieniosExtra = Math.Round(trieniosExtra * nomlin.REDUCCIONJORNADA * factorRendi, 2, MidpointRounding.AwayFromZero)

                            libro.Worksheets(0).Cells("AH" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("AI" & fila.ToString.Trim).Value = trieniosExtra
                            libro.Worksheets(0).Cells("AJ" & fila.ToString.Trim).Value = trieniosExtra - CDbl(nomlin.TOTALRETRIBUCIONES)

                            TriPExtra = TriPExtra + trieniosExtra - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                        ' Seniority concept (columns AK to AM): for each of the person's
                        ' DIFERENCIATRIENIOS rows, the rate of the group in DESCRIPCION characters
                        ' 0–1 minus the rate in characters 3–4, times NUMEROTRIENIOS. Type A rows
                        ' use the trienio rates and type P rows the complDestino rates.
                        If nomlin.IDCONCEPTOGENERAL = idtrieniosAntiguedadExtra Then
                            Dim subiGrupo As Double = 0
                            Dim restaGrupo As Double = 0
                            Dim subida2018 As Double = 0

                            Dim listaDiferencias As List(Of bd.DIFERENCIATRIENIOS) = nomina.PERSONAS.DIFERENCIATRIENIOS.Where(Function(x) x.IDPERSONA = nomina.IDPERSONA).ToList
                            For Each Grupo In listaDiferencias
                                ' subiGrupo and restaGrupo are not reset per row. A row whose type
                                ' or group codes match no case reuses the previous row's rates,
                                ' and its product is still added.
                                If Grupo.TIPO = "A" Then
                                    ' A DESCRIPCION shorter than five characters makes Substring
                                    ' throw. For "A1 C2" of type A with 2 triennia: (44.18 -
                                    ' 18.55) × 2 = 51.26.
                                    Select Case Grupo.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            subiGrupo = trienioA1
                                        Case "A2"
                                            subiGrupo = trienioA2
                                        Case "C1"
                                            subiGrupo = trienioC1
                                        Case "C2"
                                            subiGrupo = trienioC2
                                        Case "E"
                                            subiGrupo = trienioE
                                    End Select
                                    Select Case Grupo.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            restaGrupo = trienioA1
                                        Case "A2"
                                            restaGrupo = trienioA2
                                        Case "C1"
                                            restaGrupo = trienioC1
                                        Case "C2"
                                            restaGrupo = trienioC2
                                        Case "E"
                                            restaGrupo = trienioE
                                    End Select
                                End If
                                If Grupo.TIPO = "P" Then
                                    Select Case Grupo.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            subiGrupo = complDestinoA1
                                        Case "A2"
                                            subiGrupo = complDestinoA2
                                        Case "C1"
                                            subiGrupo = complDestinoC1
                                        Case "C2"
                                            subiGrupo = complDestinoC2
                                        Case "E"
                                            subiGrupo = complDestinoE
                                    End Select
                                    Select Case Grupo.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            restaGrupo = complDestinoA1
                                        Case "A2"
                                            restaGrupo = complDestinoA2
                                        Case "C1"
                                            restaGrupo = complDestinoC1
                                        Case "C2"
                                            restaGrupo = complDestinoC2
                                        Case "E"
                                            restaGrupo = complDestinoE
                                    End Select
                                End If
                                ' This Math.Round uses the default round-half-to-even, unlike the
                                ' away-from-zero rounding elsewhere. NUMEROTRIENIOS.Value throws
                                ' if the count is null.
                                subida2018 += Math.Round((subiGrupo - restaGrupo) * Grupo.NUMEROTRIENIOS.Value, 2)
                            Next

                            Dim importeTrienios As Double = 0
                            ' When the differences sum to exactly zero, including when there are
                            ' no rows, a fallback prices the person's parliament triennia with the
                            ' complDestino rates. It repeats the due-date logic of the monthly
                            ' branch and overwrites the shared tresAnyos and factorReduc that
                            ' later lines read.
                            If subida2018 = 0 Then
                                Dim TrieniosA1 As Double = personaLU.TRIENIOSPARLAMENTOA1
                                Dim TrieniosA2 As Double = personaLU.TRIENIOSPARLAMENTOA2
                                Dim TrieniosC1 As Double = personaLU.TRIENIOSPARLAMENTOC1
                                Dim TrieniosC2 As Double = personaLU.TRIENIOSPARLAMENTOC2
                                Dim TrieniosE As Double = personaLU.TRIENIOSPARLAMENTOE
                                Dim Anyos As Integer = 0
                                Dim ReduccionTrienio As Double = 0
                                Dim Trienio2018 As Boolean = False

                                Dim fechaTrienio As Date? = nomina.PERSONAS.FECHACUMPLIMIENTOTRIENIO
                                If fechaTrienio.HasValue Then
                                    If fechaTrienio.Value <= norbeno.Extensiones.StringExtensions.FechaStringADate("20210630", True) And
                                        fechaTrienio.Value >= norbeno.Extensiones.StringExtensions.FechaStringADate("20210101", True) Then
                                        fechaTrienio = fechaTrienio.Value.AddYears(-3)
                                        tresAnyos = 1
                                    Else
                                        tresAnyos = 0
                                    End If
                                    If fechaTrienio >= nomina.NOMINAS.FECHAINICIO And
                                        fechaTrienio <= nomina.NOMINAS.FECHAFIN Then
                                        ' Same inclusive count as diasTrienio: due on the 21st of
                                        ' a 1–30 period gives 10 days, so ReduccionTrienio = 10 /
                                        ' 30.
                                        Anyos = Math.Max(0, nomina.NOMINAS.FECHAFIN.Value.Subtract(fechaTrienio.Value).TotalDays + 1)
                                        If Anyos = 0 Then
                                            'tomar todos los dias de la nómina
                                            Anyos = nomina.NOMINAS.FECHAFIN.Value.Subtract(nomina.NOMINAS.FECHAINICIO.Value).TotalDays + 1
                                        End If
                                        ReduccionTrienio = Anyos / dias

                                    ElseIf fechaTrienio <= nomina.NOMINAS.FECHAINICIO And fechaTrienio.Value.Year = 2018 Then
                                        Anyos = nomina.NOMINAS.FECHAFIN.Value.Subtract(nomina.NOMINAS.FECHAINICIO.Value).TotalDays + 1
                                        ReduccionTrienio = Anyos / dias
                                        Trienio2018 = True
                                    End If
                                End If

                                If ReduccionTrienio = 1 Then
                                    factorReduc = 1
                                Else
                                    factorReduc = 0
                                End If

                                Dim idGrupoFuncionario As Integer? = nomina.IDGRUPOFUNCIONARIO

                                If nomlin.IDPUESTOTRABAJO Then
                                    idGrupoFuncionario = entidades.PUESTOSTRABAJO.Where(Function(x) x.IDPUESTOSTRABAJO = nomlin.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                                End If

                                Dim nivelTrienio = listaEnumeraciones.First(Function(n) n.IDENUMERACION = idGrupoFuncionario).DESCRIPCION.Trim

                                ' Only the payroll's group, or the line post's group, loses
                                ' tresAnyos and gains the fraction, as in the monthly parliament
                                ' branch.
                                Select Case Trim(nivelTrienio)
                                    Case "A1"
                                        TrieniosA1 = TrieniosA1 - tresAnyos + ReduccionTrienio
                                    Case "A2"
                                        TrieniosA2 = TrieniosA2 - tresAnyos + ReduccionTrienio
                                    Case "C1"
                                        TrieniosC1 = TrieniosC1 - tresAnyos + ReduccionTrienio
                                    Case "C2"
                                        TrieniosC2 = TrieniosC2 - tresAnyos + ReduccionTrienio
                                    Case "E"
                                        TrieniosE = TrieniosE - tresAnyos + ReduccionTrienio
                                End Select

                                importeTrienios = TrieniosA1 * complDestinoA1 + TrieniosA2 * complDestinoA2 + TrieniosC1 * complDestinoC1 + TrieniosC2 * complDestinoC2 + TrieniosE * complDestinoE
                            End If
                            ' The difference sum plus any fallback amount is scaled by the line
                            ' reduction and the paid-days factor, not by factorRendi. A breakdown
                            ' outside month 3 then replaces it with paid × 1.015.
                            subida2018 = Math.Round((subida2018 + importeTrienios) * nomlin.REDUCCIONJORNADA * factorTrabajador, 2, MidpointRounding.AwayFromZero)
                            If nomlin.TIENEDESGLOSE And nomina.NOMINAS.MES <> 3 Then
                                subida2018 = Math.Round(nomlin.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            libro.Worksheets(0).Cells("AK" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("AL" & fila.ToString.Trim).Value = subida2018
                            libro.Worksheets(0).Cells("AM" & fila.ToString.Trim).Value = subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)

                            Rendimiento = Rendimiento + subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                        ' Arrears seniority concept (columns AN to AP): the same difference sum as
                        ' above, but type A rows use the complEspecifico rates and type P rows the
                        ' tribunal rates.
                        If nomlin.IDCONCEPTOGENERAL = idtrieniosAntiguedadExtraAtraso Then
                            Dim subiGrupo As Double = 0
                            Dim restaGrupo As Double = 0
                            Dim subida2018 As Double = 0

                            Dim listaDiferencias As List(Of bd.DIFERENCIATRIENIOS) = nomina.PERSONAS.DIFERENCIATRIENIOS.Where(Function(x) x.IDPERSONA = nomina.IDPERSONA).ToList
                            Dim importeTrienios As Double
                            For Each Grupo In listaDiferencias
                                If Grupo.TIPO = "A" Then
                                    Select Case Grupo.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            subiGrupo = complEspecificoA1
                                        Case "A2"
                                            subiGrupo = complEspecificoA2
                                        Case "C1"
                                            subiGrupo = complEspecificoC1
                                        Case "C2"
                                            subiGrupo = complEspecificoC2
                                        Case "E"
                                            subiGrupo = complEspecificoE
                                    End Select
                                    Select Case Grupo.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            restaGrupo = complEspecificoA1
                                        Case "A2"
                                            restaGrupo = complEspecificoA2
                                        Case "C1"
                                            restaGrupo = complEspecificoC1
                                        Case "C2"
                                            restaGrupo = complEspecificoC2
                                        Case "E"
                                            restaGrupo = complEspecificoE
                                    End Select
                                End If
                                If personaLU.NIF = "11111111H" Then
                                    Dim fallobreak As String = ""
                                End If
                                If Grupo.TIPO = "P" Then
                                    Select Case Grupo.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            subiGrupo = ComplDestinoTribunalesA1
                                        Case "A2"
                                            subiGrupo = ComplDestinoTribunalesA2
                                        Case "C1"
                                            subiGrupo = ComplDestinoTribunalesC1
                                        Case "C2"
                                            subiGrupo = ComplDestinoTribunalesC2
                                        Case "E"
                                            subiGrupo = ComplDestinoTribunalesE
                                    End Select
                                    Select Case Grupo.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            restaGrupo = ComplDestinoTribunalesA1
                                        Case "A2"
                                            restaGrupo = ComplDestinoTribunalesA2
                                        Case "C1"
                                            restaGrupo = ComplDestinoTribunalesC1
                                        Case "C2"
                                            restaGrupo = ComplDestinoTribunalesC2
                                        Case "E"
                                            restaGrupo = ComplDestinoTribunalesE
                                    End Select
                                End If
                                ' As above, this rounds half to even, and a null NUMEROTRIENIOS
                                ' throws.
                                subida2018 += Math.Round((subiGrupo - restaGrupo) * Grupo.NUMEROTRIENIOS.Value, 2)
                            Next

                            importeTrienios = 0
                            ' Fallback when the differences sum to zero: the parliament counts are
                            ' adjusted by the shared factorReduc and tresAnyos and priced at the
                            ' tribunal rates, as in the parliament-extra branch. Nothing here
                            ' recomputes those two values.
                            If subida2018 = 0 Then
                                If nomina.PERSONAS.TRIENIOSPARLAMENTOA1 Then importeTrienios = importeTrienios + (nomina.PERSONAS.TRIENIOSPARLAMENTOA1 + factorReduc - tresAnyos) * ComplDestinoTribunalesA1
                                If nomina.PERSONAS.TRIENIOSPARLAMENTOA2 Then importeTrienios = importeTrienios + (nomina.PERSONAS.TRIENIOSPARLAMENTOA2 + factorReduc - tresAnyos) * ComplDestinoTribunalesA2
                                If nomina.PERSONAS.TRIENIOSPARLAMENTOC1 Then importeTrienios = importeTrienios + (nomina.PERSONAS.TRIENIOSPARLAMENTOC1 + factorReduc - tresAnyos) * ComplDestinoTribunalesC1
                                If nomina.PERSONAS.TRIENIOSPARLAMENTOC2 Then importeTrienios = importeTrienios + (nomina.PERSONAS.TRIENIOSPARLAMENTOC2 + factorReduc - tresAnyos) * ComplDestinoTribunalesC2
                                If nomina.PERSONAS.TRIENIOSPARLAMENTOE Then importeTrienios = importeTrienios + (nomina.PERSONAS.TRIENIOSPARLAMENTOE + factorReduc - tresAnyos) * ComplDestinoTribunalesE
                            End If

                            ' The sum is scaled by factorRendi, unlike the AK–AM branch, and then
                            ' replaced by paid × 1.015 when there is a breakdown outside month 3.
                            subida2018 = Math.Round((subida2018 + importeTrienios) * nomlin.REDUCCIONJORNADA * factorRendi, 2, MidpointRounding.AwayFromZero)
                            If nomlin.TIENEDESGLOSE And nomina.NOMINAS.MES <> 3 Then
                                subida2018 = Math.Round(nomlin.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            libro.Worksheets(0).Cells("AN" & fila.ToString.Trim).Value = nomlin.TOTALRETRIBUCIONES
                            libro.Worksheets(0).Cells("AO" & fila.ToString.Trim).Value = subida2018
                            libro.Worksheets(0).Cells("AP" & fila.ToString.Trim).Value = subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)

                            Rend = Rend + subida2018 - CDbl(nomlin.TOTALRETRIBUCIONES)
                        End If

                    Next

                Next

                ' After all of a person's payrolls, one TOTAL row follows. Its identity columns
                ' come from the person record, each difference column holds the running sum, and
                ' the paid and recomputed columns are blanked.
                fila += 1
                aActualizar += 1
                libro.Worksheets(0).Cells("AQ" & fila.ToString.Trim).Value = aActualizar
                libro.Worksheets(0).Cells("A" & fila.ToString.Trim).Value = personaLU.TIPOPERSONALDESCRIPCION
                libro.Worksheets(0).Cells("B" & fila.ToString.Trim).Value = "TOTAL"
                libro.Worksheets(0).Cells("C" & fila.ToString.Trim).Value = personaLU.NIF
                libro.Worksheets(0).Cells("D" & fila.ToString.Trim).Value = personaLU.APELLIDOSNOMBRE
                ' First throws if the person's group id has no enumeration row, which aborts the
                ' report.
                libro.Worksheets(0).Cells("E" & fila.ToString.Trim).Value = entidades.ENUMERACIONES.First(Function(x) x.IDENUMERACION = personaLU.IDGRUPOFUNCIONARIO).DESCRIPCION
                ' Integer.Parse throws on a level that is not a whole number, which also aborts
                ' the report.
                libro.Worksheets(0).Cells("F" & fila.ToString.Trim).Value = Integer.Parse(personaLU.NIVEL)
                libro.Worksheets(0).Cells("G" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("H" & fila.ToString.Trim).Value = ""
                ' Each running sum goes into the difference column of its concept's triple, so I,
                ' L, O, R, U, X, AA, AD, AG, AJ, AM and AP line up with the payroll rows above.
                libro.Worksheets(0).Cells("I" & fila.ToString.Trim).Value = SubidaSue
                libro.Worksheets(0).Cells("J" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("K" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("L" & fila.ToString.Trim).Value = SubidaSD
                libro.Worksheets(0).Cells("M" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("N" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("O" & fila.ToString.Trim).Value = SubidaSE
                libro.Worksheets(0).Cells("P" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("Q" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("R" & fila.ToString.Trim).Value = TrieniosAd
                libro.Worksheets(0).Cells("S" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("T" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("U" & fila.ToString.Trim).Value = TrieniosPar
                libro.Worksheets(0).Cells("V" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("W" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("X" & fila.ToString.Trim).Value = SueldoExtra
                libro.Worksheets(0).Cells("Y" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("Z" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AA" & fila.ToString.Trim).Value = CDExtra
                libro.Worksheets(0).Cells("AB" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AC" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AD" & fila.ToString.Trim).Value = CEExtra
                libro.Worksheets(0).Cells("AE" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AF" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AG" & fila.ToString.Trim).Value = TriAd
                libro.Worksheets(0).Cells("AH" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AI" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AJ" & fila.ToString.Trim).Value = TriPExtra
                libro.Worksheets(0).Cells("AK" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AL" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AM" & fila.ToString.Trim).Value = Rendimiento
                libro.Worksheets(0).Cells("AN" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AO" & fila.ToString.Trim).Value = ""
                libro.Worksheets(0).Cells("AP" & fila.ToString.Trim).Value = Rend
                ' Opaque yellow (ARGB 255, 255, 255, 0) fills columns A to AQ of the TOTAL row.
                colorTotal = System.Drawing.Color.FromArgb(255, 255, 255, 0)
                libro.Worksheets(0).Range("A" & fila.ToString.Trim & ":AQ" & fila.ToString.Trim).Fill.BackgroundColor = colorTotal

            Next

            ' The workbook is saved as XLS to the fixed path. An existing file there is
            ' overwritten, and a missing folder throws, falling to the Catch so no confirmation
            ' appears.
            File.WriteAllBytes("c:\tmp\ATRASOSEVENTUALES2018.xls", libro.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xls))
            MessageBox.Show("Documento generado  'c:\tmp\ATRASOSEVENTUALES2018.xls'")
            End Using
        Catch ex As Exception
            ' Shows the message and stack trace without rethrowing, so nothing is saved and the
            ' caller cannot tell that the run failed.
            System.Windows.MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

End Class
