' Builds a spreadsheet that compares, for each person of the funcionario type with accumulated
' normal payrolls in a fixed year, each paid pay concept with an amount recomputed from fixed
' tables in the code. The single method loads a stored template and resolves enumeration and
' concept ids. It then walks person by person and payroll by payroll, writing one row per payroll
' with paid, recomputed and difference columns for twelve concepts. A yellow total row with the
' summed differences follows each person. Values set by one concept line, such as the extra-pay
' factor and the trienio adjustments, are reused by later lines, so line order matters.
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports System.IO
Imports bdParlamento
Imports bdParlamento.Utilidades
Imports DevExpress.Charts.Model
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DevExpress.DataProcessing.SimilarityAnalysisDataAggregator
Imports DevExpress.DataProcessing.TimeSeriesDataAggregator
Imports DevExpress.Docs
Imports DevExpress.Drawing
Imports DevExpress.Office.Drawing
Imports DevExpress.Spreadsheet
Imports norbeno.Extensiones.ch.ielse
Imports norbeno.Extensiones.DecimalExtensiones
Imports norbeno.Extensiones.FechaExtensiones
Imports norbeno.Extensiones.StringExtensions
Imports GestionParlamento.ClasesSQL
Imports DevExpress.CodeParser

Partial Public Class Informes

    ''' <summary>
    ''' Everything runs inside one Try. Any exception ends the report and is shown in a message box:
    ''' a missing lookup code, an empty value read through .Value, or a failed file write. The two
    ''' Using blocks still dispose the context and the workbook. The only outputs are the written
    ''' file and the message.
    ''' </summary>
    Public Shared Sub SubidaFuncionarios()
        Try
            ' Opens the entity context on the first configured database. Every later query goes
            ' through this one context, including the per-row lookups inside the loops, so it must
            ' stay open until the file is written.
            Using dcn As parlamentoEntities = bdParlamento.Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), NivelLogs.Errores, "", "")
            Dim wbx As DevExpress.Spreadsheet.Workbook
            wbx = New DevExpress.Spreadsheet.Workbook()
            Using wbx
            ' The template is found by its code, and its stored file content is loaded as XLS.
            ' First raises if no template has that code, which ends the run before any row is
            ' written.
            Dim plantilla = dcn.PLANTILLAS.First(Function(x) x.CODIGO = "ATRSUBFUN").FICHEROS.FICHERO
            wbx.LoadDocument(plantilla, DevExpress.Spreadsheet.DocumentFormat.Xls)
            ' Starts at 1 and is incremented before every write, so the first row filled is row 2
            ' and row 1 keeps whatever the template holds. It is never reset, so all people share
            ' one growing sequence of rows.
            Dim numeroFila As Integer = 1
            ' Each enumeration id is fetched by exact code with First, so a missing code raises
            ' and the Catch reports it.
            Dim idAltoCargo = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION
            Dim idFuncionario = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
            Dim idEventual = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.EVENTUAL").IDENUMERACION
            Dim idInterino = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.INTERINO").IDENUMERACION
            Dim idLaboral = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.LABORAL").IDENUMERACION
            Dim idDiplomatico = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.DIPASIG").IDENUMERACION
            Dim idSituacionAcumulada = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "SITNOM.ACUMULADA").IDENUMERACION
            Dim idTipoNominaNormal = dcn.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.N").IDENUMERACION
            ' All general concepts are loaded once into a list, so the twelve id lookups below run
            ' in memory. Each matches DESCRIPCION exactly and raises through First if that text is
            ' absent.
            Dim ctsl = dcn.CONCEPTOSGENERALES.ToList
            Dim idCgSueldo = ctsl.First(Function(x) x.DESCRIPCION = "SUELDO").IDCONCEPTOSGENERALES
            Dim idCgComplementoDestino = ctsl.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DESTINO").IDCONCEPTOSGENERALES
            Dim idCgComplementoEspecifico = ctsl.First(Function(x) x.DESCRIPCION = "COMPLEMENTO ESPECIFICO").IDCONCEPTOSGENERALES
            ' Unlike its neighbours, this lookup trims DESCRIPCION before comparing and keeps the
            ' last match in list order. A description stored with surrounding spaces still
            ' matches, and among duplicates the later row's id is used.
            Dim idCgTrieniosAdministracion = ctsl.Last(Function(x) x.DESCRIPCION.Trim = "TRIENIOS ADMINISTRACION").IDCONCEPTOSGENERALES
            Dim idCgTrieniosParlamento = ctsl.First(Function(x) x.DESCRIPCION = "TRIENIOS PARLAMENTO").IDCONCEPTOSGENERALES
            Dim idCgSueldoExtra = ctsl.First(Function(x) x.DESCRIPCION = "SUELDO EXTRA").IDCONCEPTOSGENERALES
            Dim idCgComplementoDestinoExtra = ctsl.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DESTINO EXTRA").IDCONCEPTOSGENERALES
            Dim idCgComplementoEspecificoExtra = ctsl.First(Function(x) x.DESCRIPCION = "COMPLEMENTO ESPECIFICO EXTRA").IDCONCEPTOSGENERALES
            Dim idCgComplementoAntiguedad = ctsl.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD").IDCONCEPTOSGENERALES
            Dim idCgComplementoAntiguedadExtra = ctsl.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD EXTRA").IDCONCEPTOSGENERALES
            Dim idCgTrieniosAdministracionExtra = ctsl.First(Function(x) x.DESCRIPCION = "TRIENIOS ADMINISTRACION EXTRA").IDCONCEPTOSGENERALES
            Dim idCgTrieniosParlamentoExtra = ctsl.First(Function(x) x.DESCRIPCION = "TRIENIOS PARLAMENTO EXTRA").IDCONCEPTOSGENERALES
            ' Selects payroll headers whose person has the funcionario type and whose payroll is
            ' accumulated, of the normal type and in a fixed year, then groups them by person.
            ' Only each group's key is used; the person's payrolls are queried again inside the
            ' loop in month order.
            Dim listadoTI As List(Of IGrouping(Of Integer, NOMINATRABAJADORCABECERA)) = (From x In dcn.NOMINATRABAJADORCABECERA
                                                                                   Where x.PERSONAS.IDTIPO = idFuncionario And
                                                                                   x.NOMINAS.IDSITUACIONNOMINA = idSituacionAcumulada And
                                                                                   x.NOMINAS.IDTIPO = idTipoNominaNormal And
                                                                                   x.NOMINAS.AÑO = 2018
                                                                                   Order By x.PERSONAS.APELLIDOS).GroupBy(Function(x) x.IDPERSONA).ToList
            ' The whole enumeration table is cached in memory. The group lookups by id inside the
            ' line loop read from this list instead of querying the database for every line.
            Dim listaEnumeraciones As List(Of ENUMERACIONES) = (From n In dcn.ENUMERACIONES Select n).ToList
            ' Each value is read by code with Where then First, so a missing code raises before
            ' any row is written.
            Dim pagasExtraAltoCargoMarzo = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.TMXSS").First.VALORNUMERICO1
            Dim pagasMensualidadesSuprimidasMarzo = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.TMISS").First.VALORNUMERICO1
            Dim porcentajeCSSU = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.CSSU").First.VALORNUMERICO1
            Dim porcentajeCDSU = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.CDSU").First.VALORNUMERICO1
            Dim porcentajeCFPR = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.CFPR").First.VALORNUMERICO1
            Dim porcentajeRTRP = listaEnumeraciones.Where(Function(n) n.CODIGO = "NOM.PTRP").First.VALORNUMERICO1

            ' Fixed per-trienio amounts by group. The first five price administration trienios and
            ' the "A" difference records of the monthly complemento de antiguedad. The Parlamento
            ' A1 to E set prices monthly parliament trienios and the "P" records. B1, B2, D1, D2
            ' and D3 stand in for A1, A2, C1, C2 and E in extra-pay administration trienios and
            ' "A" extra records. The sueldoParlamento set prices extra-pay parliament trienios and
            ' "P" extra records.
            Dim trieniosA1 As Double = 44.18
            Dim trieniosA2 As Double = 36.02
            Dim trieniosC1 As Double = 27.26
            Dim trieniosC2 As Double = 18.55
            Dim trieniosE As Double = 13.96
            Dim trieniosParlamentoA1 As Double = 80.38
            Dim trieniosParlamentoA2 As Double = 69.51
            Dim trieniosParlamentoC1 As Double = 52.19
            Dim trieniosParlamentoC2 As Double = 43.43
            Dim trieniosParlamentoE As Double = 39.75
            Dim trieniosParlamentoB1 As Double = 27.26
            Dim trieniosParlamentoB2 As Double = 26.26
            Dim trieniosParlamentoD1 As Double = 23.54
            Dim trieniosParlamentoD2 As Double = 18.37
            Dim trieniosParlamentoD3 As Double = 13.96
            Dim sueldoParlamentoA1 As Double = 49.6
            Dim sueldoParlamentoA2 As Double = 50.67
            Dim sueldoParlamentoC1 As Double = 45.07
            Dim sueldoParlamentoC2 As Double = 43.01
            Dim sueldoParlamentoE As Double = 39.16

            ' One iteration per person, in the order the grouped query returns them.
            For Each cab In listadoTI.ToList
                Dim tme As Double = 0
                Dim tmm As Double = 0
                Dim tma As Double = 0
                Dim tms As Double = 0
                Dim tmp As Double = 0
                Dim tmq As Double = 0
                Dim tmx As Double = 0
                Dim tmr As Double = 0
                Dim tmn As Double = 0
                Dim tmw As Double = 0
                Dim tmy As Double = 0
                Dim tmz As Double = 0
                Dim idPersona = cab.Key
                ' The person entity is read once. It supplies the fallback post, the parliament
                ' trienio counts, the level comparison and the identity cells of the total row.
                Dim trabajador = dcn.PERSONAS.First(Function(x) x.IDPERSONA = idPersona)
                Dim ptrb = trabajador.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last
                ' Re-reads this person's payrolls with the same filters, now ordered by month.
                ' Rows therefore appear in month order, and factorSueldoExtra carries forward in
                ' that order.
                Dim nominas = (From x In dcn.NOMINATRABAJADORCABECERA
                               Where
                               x.IDPERSONA = cab.Key And
                               x.NOMINAS.IDTIPO = idTipoNominaNormal And
                               x.NOMINAS.IDSITUACIONNOMINA = idSituacionAcumulada And
                               x.NOMINAS.AÑO = 2018
                               Order By x.NOMINAS.MES).ToList
                ' Numbers the person's rows in column AQ from 1. The total row takes the next
                ' number, so twelve payrolls are numbered 1 to 12 and the total row 13.
                Dim contador As Integer = 0
                ' Ratio of the paid sueldo extra to its post-type reference, set only when a
                ' sueldo extra line is processed. It starts at 1 for each person and then keeps
                ' the last value set, across lines and months, for every later extra-pay concept.
                ' An extra concept reached before any sueldo extra line uses 1.
                Dim factorSueldoExtra As Double = 1
                Dim back As System.Drawing.Color
                For Each nom In nominas
                    ' Inclusive length of the payroll period in days; a period from the 1st to the
                    ' 30th gives 29 + 1 = 30. Both dates must have values, since .Value raises on
                    ' Nothing.
                    Dim ndias As Double = nom.NOMINAS.FECHAFIN.Value.Subtract(nom.NOMINAS.FECHAINICIO.Value).TotalDays + 1
                    'marzo
                    Dim pagaAltoCargoMarzo As Double = 1
                    ' Applies only in month 3, and only to a person with a strike record starting
                    ' on the date fixed in the code. A zero hour count gives the fixed factor;
                    ' otherwise the factor is 1 minus hours over 217, so 14 hours gives 1 - 14/217
                    ' ≈ 0.9355. In every other case the factor stays 1.
                    If nom.NOMINAS.MES = 3 And nom.PERSONAS.HUELGAS.Any(Function(x) x.FECHAINICIO = #3/8/2018#) Then
                        Dim huelga = nom.PERSONAS.HUELGAS.First(Function(x) x.FECHAINICIO = #3/8/2018#).HORAS
                        pagaAltoCargoMarzo = 0.967741935483871
                        If huelga Then
                            pagaAltoCargoMarzo = 1 - huelga / 217
                        End If
                    End If

                    Dim devengadoMensualidadesSuministradasMarzo As Double = 1
                    If nom.NOMINAS.MES = 6 And nom.PERSONAS.HUELGAS.Any(Function(x) x.FECHAINICIO = #3/8/2018#) Then
                        Dim huelga = nom.PERSONAS.HUELGAS.First(Function(x) x.FECHAINICIO = #3/8/2018#).HORAS
                        devengadoMensualidadesSuministradasMarzo = 0.9945054945054945
                        If huelga Then
                            devengadoMensualidadesSuministradasMarzo = 1 - huelga / 1274
                        End If
                    End If

                    ' Share of the period actually paid, times the strike factor: 30 days with 3
                    ' unpaid gives 27/30 = 0.9, and in month 3 the strike factor can lower it
                    ' further. It scales sueldo, destino, both monthly trienio concepts and
                    ' antiguedad. It does not scale especifico or any extra-pay concept.
                    Dim porcentajeJornadaAgosto As Double = (ndias - nom.DIASPERMISOSSINRETRIBUIR) / ndias * pagaAltoCargoMarzo
                    numeroFila = numeroFila + 1
                    contador = contador + 1
                    ' Per-payroll row: AQ holds the running number, and columns A to F identify
                    ' the person, the payroll and its group.
                    wbx.Worksheets(0).Cells("AQ" & numeroFila.ToString.Trim).Value = contador
                    wbx.Worksheets(0).Cells("A" & numeroFila.ToString.Trim).Value = nom.PERSONAS.TIPOPERSONALDESCRIPCION
                    wbx.Worksheets(0).Cells("B" & numeroFila.ToString.Trim).Value = nom.NOMINAS.DESCRIPCION
                    wbx.Worksheets(0).Cells("C" & numeroFila.ToString.Trim).Value = nom.PERSONAS.NIF
                    wbx.Worksheets(0).Cells("D" & numeroFila.ToString.Trim).Value = nom.PERSONAS.APELLIDOSNOMBRE
                    ' The group description comes from the group stored on the payroll header,
                    ' found with one database query per row.
                    wbx.Worksheets(0).Cells("E" & numeroFila.ToString.Trim).Value = dcn.ENUMERACIONES.First(Function(x) x.IDENUMERACION = nom.IDGRUPOFUNCIONARIO).DESCRIPCION
                    wbx.Worksheets(0).Cells("F" & numeroFila.ToString.Trim).Value = nom.PERSONAS.NIVEL
                    Dim idPtrbNomina As Integer
                    ' The post that selects the post type is the one on the first line naming a
                    ' post. With none, the person's latest post by start date is used, and Last
                    ' raises if the person has no posts.
                    If nom.NOMINATRABAJADORLINEA.Any(Function(x) x.IDPUESTOTRABAJO > 0) Then
                        idPtrbNomina = nom.NOMINATRABAJADORLINEA.First(Function(x) x.IDPUESTOTRABAJO > 0).IDPUESTOTRABAJO
                    Else
                        idPtrbNomina = trabajador.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last.IDPUESTOSTRABAJO
                    End If
                    ' IDTIPOPUESTOTRABAJO must have a value. The post type's
                    ' CONCEPTOSTIPOSPUESTOSTRABAJO rows give the reference amounts the concept
                    ' blocks start from when no fixed group or level value replaces them.
                    Dim idTipoPuesto As Integer = dcn.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = idPtrbNomina).IDTIPOPUESTOTRABAJO.Value
                    Dim tipoPuesto = dcn.TIPOSPUESTOSTRABAJO.First(Function(x) x.IDTIPOPUESTO = idTipoPuesto)
                    ' Covered fraction of the period, taken from the CANTIDAD of the destino line.
                    ' A quantity equal to the period's days or to 1 keeps 1; any other value
                    ' becomes CANTIDAD over days, so 15 in a 30-day period gives 0.5. It scales
                    ' sueldo, destino and the two monthly trienio concepts.
                    Dim dias As Double = 1
                    If nom.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = idCgComplementoDestino) Then
                        Dim cantidad As Decimal = nom.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = idCgComplementoDestino).CANTIDAD
                        If cantidad <> ndias And cantidad <> 1 Then
                            dias = cantidad / ndias
                        End If
                    End If
                    ' Both values are reset for each payroll and set only by the trienios
                    ' parlamento line. The trienios parlamento extra line reads them, so it sees
                    ' that payroll's values only if it comes later in the line order.
                    Dim diasTrieniosParlamento As Double = 0
                    Dim auxDias As Integer = 0
                    ' Only lines whose concept is flagged RETRIBUCIONES are compared. Each block
                    ' matches one concept id, writes paid, recomputed and difference into its
                    ' three columns, and adds the difference to its accumulator. A second line of
                    ' the same concept in one payroll overwrites the cells but is added to the
                    ' accumulator again.
                    For Each linea In nom.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.RETRIBUCIONES).ToList
                        'sueldo
                        If linea.IDCONCEPTOGENERAL = idCgSueldo Then
                            ' The group comes from the payroll header unless the line names a
                            ' post, in which case that post's group is used.
                            Dim idGrupo = nom.IDGRUPOFUNCIONARIO
                            If linea.IDPUESTOTRABAJO <> 0 Then
                                idGrupo = dcn.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = linea.IDPUESTOTRABAJO).IDGRUPOFUNCIONARIO
                            End If
                            Dim grupo As String = listaEnumeraciones.First(Function(x) x.IDENUMERACION = idGrupo).DESCRIPCION.Trim
                            ' Reference amount from the post type, times 1.015 and rounded half
                            ' away from zero to cents, so 1000.00 becomes 1015.00; the multiply
                            ' and divide by 12 cancel. First raises if the post type has no sueldo
                            ' concept, even when a fixed group value then replaces the result.
                            Dim cuantiaRetribucion As Double = Math.Round(CDbl(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = idCgSueldo).IMPORTE * 12) * 1.015 / 12, 2, MidpointRounding.AwayFromZero)
                            ' Known group codes replace the reference with a fixed monthly amount.
                            ' Letter and Roman-numeral codes map to the same four values, and any
                            ' other code keeps the post-type figure.
                            Select Case grupo.Trim
                                Case "A1"
                                    cuantiaRetribucion = 1148.34
                                Case "A2"
                                    cuantiaRetribucion = 992.94
                                Case "C1"
                                    cuantiaRetribucion = 745.53
                                Case "C2"
                                    cuantiaRetribucion = 620.48
                                Case "I"
                                    cuantiaRetribucion = 1148.34
                                Case "II"
                                    cuantiaRetribucion = 992.94
                                Case "III"
                                    cuantiaRetribucion = 745.53
                                Case "IV"
                                    cuantiaRetribucion = 620.48
                            End Select
                            ' A line with a breakdown, outside month 3, is rebuilt from its
                            ' pieces. Each piece takes its own group's fixed amount prorated over
                            ' its CANTIDAD days, and an unknown group adds 0. Over 30 days, 10
                            ' days of A1 give 1148.34 / 30 × 10 = 382.78 and 20 days of C1 give
                            ' 497.02, totalling 879.80 before the scaling below.
                            If linea.TIENEDESGLOSE And nom.NOMINAS.MES <> 3 Then
                                cuantiaRetribucion = 0
                                For Each desglose In linea.NOMINATRABAJADORLINEADESGLOSE.ToList
                                    Dim pretrNomin As Double = 0
                                    idGrupo = nom.IDGRUPOFUNCIONARIO
                                    If desglose.IDPUESTOTRABAJO <> 0 Then
                                        idGrupo = dcn.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = desglose.IDPUESTOTRABAJO).IDGRUPOFUNCIONARIO
                                    End If
                                    grupo = listaEnumeraciones.First(Function(x) x.IDENUMERACION = idGrupo).DESCRIPCION.Trim
                                    Select Case grupo.Trim
                                        Case "A1"
                                            pretrNomin = 1148.34
                                        Case "A2"
                                            pretrNomin = 992.94
                                        Case "C1"
                                            pretrNomin = 745.53
                                        Case "C2"
                                            pretrNomin = 620.48
                                        Case "I"
                                            pretrNomin = 1148.34
                                        Case "II"
                                            pretrNomin = 992.94
                                        Case "III"
                                            pretrNomin = 745.53
                                        Case "IV"
                                            pretrNomin = 620.48
                                    End Select
                                    cuantiaRetribucion += Math.Round(pretrNomin / ndias * desglose.CANTIDAD, 2, MidpointRounding.AwayFromZero)
                                Next
                            End If
                            ' Applies REDUCCIONJORNADA, the paid-day share and the covered
                            ' fraction, then rounds to cents. A1 with factors 1, 0.9 and 1 gives
                            ' 1148.34 × 0.9 = 1033.506, rounded to 1033.51.
                            cuantiaRetribucion = Math.Round(cuantiaRetribucion * linea.REDUCCIONJORNADA * porcentajeJornadaAgosto * dias, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("G" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("H" & numeroFila.ToString.Trim).Value = cuantiaRetribucion
                            wbx.Worksheets(0).Cells("I" & numeroFila.ToString.Trim).Value = cuantiaRetribucion - linea.TOTALRETRIBUCIONES
                            tme = tme + cuantiaRetribucion - linea.TOTALRETRIBUCIONES
                        End If
                        'complemento destino
                        If linea.IDCONCEPTOGENERAL = idCgComplementoDestino Then
                            Dim idGrupo = nom.IDGRUPOFUNCIONARIO
                            ' The level starts as the person's. It is raised to the post type's
                            ' level, then to the line post's level, whenever that one compares
                            ' greater.
                            Dim nivel As String = nom.PERSONAS.NIVEL
                            If tipoPuesto.NIVEL > trabajador.NIVEL Then nivel = tipoPuesto.NIVEL
                            If linea.IDPUESTOTRABAJO <> 0 Then
                                Dim puesto = dcn.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = linea.IDPUESTOTRABAJO)
                                idGrupo = puesto.IDGRUPOFUNCIONARIO
                                If puesto.NIVEL > nivel Then nivel = puesto.NIVEL
                            End If
                            Dim grupo As String = listaEnumeraciones.First(Function(x) x.IDENUMERACION = idGrupo).DESCRIPCION.Trim
                            ' Reference from the post type with the same 1.015 scaling as sueldo.
                            ' The Select then replaces it with a table value for the listed
                            ' levels, each literal rounded to cents (315.8274 becomes 315.83).
                            ' Unlisted levels keep the reference.
                            Dim complementoDestino As Double = Math.Round(CDbl(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = idCgComplementoDestino).IMPORTE * 12) * 1.015 / 12, 2, MidpointRounding.AwayFromZero)
                            Select Case nivel
                                Case "14"
                                    complementoDestino = Math.Round(315.82739999999995, 2, MidpointRounding.AwayFromZero)
                                Case "15"
                                    complementoDestino = Math.Round(339.0404499999999, 2, MidpointRounding.AwayFromZero)
                                Case "16"
                                    complementoDestino = Math.Round(362.32455, 2, MidpointRounding.AwayFromZero)
                                Case "18"
                                    complementoDestino = Math.Round(408.77095, 2, MidpointRounding.AwayFromZero)
                                Case "20"
                                    complementoDestino = Math.Round(455.27825, 2, MidpointRounding.AwayFromZero)
                                Case "22"
                                    complementoDestino = Math.Round(527.89135, 2, MidpointRounding.AwayFromZero)
                                Case "24"
                                    complementoDestino = Math.Round(603.5595999999999, 2, MidpointRounding.AwayFromZero)
                                Case "26"
                                    complementoDestino = Math.Round(722.93375, 2, MidpointRounding.AwayFromZero)
                                Case "27"
                                    complementoDestino = Math.Round(824.0277500000001, 2, MidpointRounding.AwayFromZero)
                                Case "28"
                                    complementoDestino = Math.Round(861.8771, 2, MidpointRounding.AwayFromZero)
                                Case "29"
                                    complementoDestino = Math.Round(899.6959999999999, 2, MidpointRounding.AwayFromZero)
                                Case "30"
                                    complementoDestino = Math.Round(1003.0534499999999, 2, MidpointRounding.AwayFromZero)
                            End Select
                            ' Scaled like sueldo. The breakdown check runs after the scaling, so a
                            ' breakdown line outside month 3 ends up as simply paid × 1.015
                            ' (500.00 becomes 507.50), with no day or reduction factors.
                            complementoDestino = Math.Round(complementoDestino * linea.REDUCCIONJORNADA * porcentajeJornadaAgosto * dias, 2, MidpointRounding.AwayFromZero)
                            If linea.TIENEDESGLOSE And nom.NOMINAS.MES <> 3 Then complementoDestino = Math.Round(linea.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("J" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("K" & numeroFila.ToString.Trim).Value = complementoDestino
                            wbx.Worksheets(0).Cells("L" & numeroFila.ToString.Trim).Value = complementoDestino - linea.TOTALRETRIBUCIONES
                            tmm = tmm + complementoDestino - linea.TOTALRETRIBUCIONES
                        End If
                        'complemento especifico
                        If linea.IDCONCEPTOGENERAL = idCgComplementoEspecifico Then
                            ' Especifico is never rebuilt from a table. The expected value is
                            ' always paid × 1.015 rounded to cents: 400.00 becomes 406.00, giving
                            ' 6.00 in column O. No day, strike or reduction factor applies.
                            Dim impProrrateado As Double = Math.Round(linea.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            Dim impMensual As Double = linea.TOTALRETRIBUCIONES
                            impProrrateado = Math.Round(impMensual * 1.015, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("M" & numeroFila.ToString.Trim).Value = impMensual
                            wbx.Worksheets(0).Cells("N" & numeroFila.ToString.Trim).Value = impProrrateado
                            wbx.Worksheets(0).Cells("O" & numeroFila.ToString.Trim).Value = impProrrateado - impMensual
                            tma = tma + impProrrateado - impMensual
                        End If
                        'trienios administracion
                        If linea.IDCONCEPTOGENERAL = idCgTrieniosAdministracion Then
                            ' Sums the stored administration trienio counts times the per-group
                            ' rates; the If skips zero counts. Two in A1 and one in C1 give 2 ×
                            ' 44.18 + 27.26 = 115.62 before scaling by reduction, paid-day share
                            ' and covered fraction.
                            Dim imp As Double = 0
                            If nom.PERSONAS.TRIENIOSADMINISTRACIONA1 Then imp = nom.PERSONAS.TRIENIOSADMINISTRACIONA1 * trieniosA1
                            If nom.PERSONAS.TRIENIOSADMINISTRACIONA2 Then imp += nom.PERSONAS.TRIENIOSADMINISTRACIONA2 * trieniosA2
                            If nom.PERSONAS.TRIENIOSADMINISTRACIONC1 Then imp += nom.PERSONAS.TRIENIOSADMINISTRACIONC1 * trieniosC1
                            If nom.PERSONAS.TRIENIOSADMINISTRACIONC2 Then imp += nom.PERSONAS.TRIENIOSADMINISTRACIONC2 * trieniosC2
                            If nom.PERSONAS.TRIENIOSADMINISTRACIONE Then imp += nom.PERSONAS.TRIENIOSADMINISTRACIONE * trieniosE
                            imp = Math.Round(imp * linea.REDUCCIONJORNADA * porcentajeJornadaAgosto * dias, 2, MidpointRounding.AwayFromZero)
                            ' As with destino, a breakdown line outside month 3 replaces the
                            ' scaled value with paid × 1.015.
                            If linea.TIENEDESGLOSE And nom.NOMINAS.MES <> 3 Then imp = Math.Round(linea.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("P" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("Q" & numeroFila.ToString.Trim).Value = imp
                            wbx.Worksheets(0).Cells("R" & numeroFila.ToString.Trim).Value = imp - linea.TOTALRETRIBUCIONES
                            tmx = tmx + imp - linea.TOTALRETRIBUCIONES
                        End If
                        'trienios parlamento
                        If linea.IDCONCEPTOGENERAL = idCgTrieniosParlamento Then
                            ' Parliament trienio counts are copied from the person, so the
                            ' adjustment below changes only these local values.
                            Dim tpA1 As Double = trabajador.TRIENIOSPARLAMENTOA1
                            Dim tpA2 As Double = trabajador.TRIENIOSPARLAMENTOA2
                            Dim tpC1 As Double = trabajador.TRIENIOSPARLAMENTOC1
                            Dim tpC2 As Double = trabajador.TRIENIOSPARLAMENTOC2
                            Dim tpE As Double = trabajador.TRIENIOSPARLAMENTOE
                            Dim imp As Double = 0
                            Dim diasTrienio As Integer = 0
                            Dim valorDiasTrieniosParlamento As Double = 0
                            ' FECHACUMPLIMIENTOTRIENIO drives a per-payroll adjustment. When it
                            ' lies in the half-year range fixed in the code, it is moved back
                            ' three years and auxDias becomes 1, which removes one trienio from
                            ' the line's group below; otherwise auxDias is 0. A missing date
                            ' leaves both the share and auxDias at 0.
                            Dim primerasDias = nom.PERSONAS.FECHACUMPLIMIENTOTRIENIO
                            If primerasDias IsNot Nothing Then
                                If primerasDias.Value <= "20210630".FechaStringADate(True) And primerasDias.Value >= "20210101".FechaStringADate(True) Then
                                    primerasDias = primerasDias.Value.AddYears(-3)
                                    auxDias = 1
                                Else
                                    auxDias = 0
                                End If

                                ' If the possibly shifted date falls inside the period, the share
                                ' of days from it to the period end is credited: the 16th of a
                                ' 30-day period gives 15 days, a share of 0.5. If it falls before
                                ' the period start in the same fixed year the payrolls are
                                ' filtered on, the share is 1. Later dates and other years credit
                                ' nothing.
                                If primerasDias >= nom.NOMINAS.FECHAINICIO And primerasDias <= nom.NOMINAS.FECHAFIN Then
                                    diasTrienio = CInt(Math.Max(0, nom.NOMINAS.FECHAFIN.Value.Subtract(primerasDias.Value).TotalDays + 1))
                                    If diasTrienio = 0 Then
                                        diasTrienio = CInt(nom.NOMINAS.FECHAFIN.Value.Subtract(nom.NOMINAS.FECHAINICIO.Value).TotalDays + 1)
                                    End If
                                    valorDiasTrieniosParlamento = diasTrienio / ndias
                                ElseIf primerasDias <= nom.NOMINAS.FECHAINICIO And primerasDias.Value.Year = 2018 Then
                                    diasTrienio = CInt(nom.NOMINAS.FECHAFIN.Value.Subtract(nom.NOMINAS.FECHAINICIO.Value).TotalDays + 1)
                                    valorDiasTrieniosParlamento = diasTrienio / ndias
                                End If
                            End If
                            'Si cumple los tres años de trienios parlamento a lo largo del mes, se toma en cuenta. Son dos trienios por año. Un trienio el 30 de junio de cada año y otro el 31 de diciembre de cada año. Por eso los meses en los que se cumplen trienios de parlamento se verá incrementado en en importe de los trienios de parlamento correspondiente
                            If valorDiasTrieniosParlamento = 1 Then
                                diasTrieniosParlamento = 1
                            Else
                                diasTrieniosParlamento = 0
                            End If
                            Dim idGrupo = nom.IDGRUPOFUNCIONARIO
                            If linea.IDPUESTOTRABAJO <> 0 Then
                                idGrupo = dcn.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = linea.IDPUESTOTRABAJO).IDGRUPOFUNCIONARIO
                            End If
                            Dim grupo As String = listaEnumeraciones.First(Function(x) x.IDENUMERACION = idGrupo).DESCRIPCION.Trim
                            ' Only the group of the line's post, or else of the payroll, is
                            ' adjusted to count − auxDias + share. Three A1 trienios with auxDias
                            ' 1 and share 0.5 become 2.5, priced 2.5 × 80.38 = 200.95 before
                            ' scaling. An unlisted group leaves every count unchanged.
                            Select Case Trim(grupo)
                                Case "A1"
                                    tpA1 = tpA1 - auxDias + valorDiasTrieniosParlamento
                                Case "A2"
                                    tpA2 = tpA2 - auxDias + valorDiasTrieniosParlamento
                                Case "C1"
                                    tpC1 = tpC1 - auxDias + valorDiasTrieniosParlamento
                                Case "C2"
                                    tpC2 = tpC2 - auxDias + valorDiasTrieniosParlamento
                                Case "E"
                                    tpE = tpE - auxDias + valorDiasTrieniosParlamento
                            End Select
                            ' All five group counts are priced, not only the adjusted one, then
                            ' scaled by reduction, paid-day share and covered fraction. This block
                            ' has no breakdown fallback.
                            imp = tpA1 * trieniosParlamentoA1 + tpA2 * trieniosParlamentoA2 + tpC1 * trieniosParlamentoC1 + tpC2 * trieniosParlamentoC2 + tpE * trieniosParlamentoE
                            imp = Math.Round(imp * linea.REDUCCIONJORNADA * porcentajeJornadaAgosto * dias, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("S" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("T" & numeroFila.ToString.Trim).Value = imp
                            wbx.Worksheets(0).Cells("U" & numeroFila.ToString.Trim).Value = imp - linea.TOTALRETRIBUCIONES
                            tmn = tmn + imp - linea.TOTALRETRIBUCIONES
                        End If
                        'sueldo extra
                        If linea.IDCONCEPTOGENERAL = idCgSueldoExtra Then
                            Dim idGrupo = nom.IDGRUPOFUNCIONARIO
                            If linea.IDPUESTOTRABAJO <> 0 Then
                                idGrupo = dcn.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = linea.IDPUESTOTRABAJO).IDGRUPOFUNCIONARIO
                            End If
                            Dim grupo As String = listaEnumeraciones.First(Function(x) x.IDENUMERACION = idGrupo).DESCRIPCION.Trim
                            ' Reference extra pay from the post type, or 0 when IMPORTE is empty;
                            ' First raises if the concept row is absent. Paid over reference
                            ' becomes factorSueldoExtra, so paid 350.00 over reference 700.00
                            ' gives 0.5. This is Double division, so a zero reference gives
                            ' Infinity or NaN, which then carries into every later extra concept
                            ' for the person.
                            Dim sueldoExtra As Double = CDbl(Math.Round(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = idCgSueldoExtra).IMPORTE.GetValueOrDefault, 2, MidpointRounding.AwayFromZero))
                            factorSueldoExtra = linea.TOTALRETRIBUCIONES / sueldoExtra
                            ' The fixed group amounts replace the reference only after the factor
                            ' is taken, so the factor still compares the payroll with the post
                            ' type. A2 with factor 0.5 and reduction 1 gives 724.16 × 0.5 =
                            ' 362.08.
                            Select Case grupo.Trim
                                Case "A1"
                                    sueldoExtra = 708.61
                                Case "A2"
                                    sueldoExtra = 724.16
                                Case "C1"
                                    sueldoExtra = 644.35
                                Case "C2"
                                    sueldoExtra = 614.82
                                Case "I"
                                    sueldoExtra = 708.61
                                Case "II"
                                    sueldoExtra = 724.16
                                Case "III"
                                    sueldoExtra = 644.35
                                Case "IV"
                                    sueldoExtra = 614.82
                            End Select
                            sueldoExtra = Math.Round(sueldoExtra * linea.REDUCCIONJORNADA * factorSueldoExtra, 2, MidpointRounding.AwayFromZero)
                            ' As in the other extra concepts, a breakdown line outside month 3
                            ' ignores the factor and uses paid × 1.015.
                            If linea.TIENEDESGLOSE And nom.NOMINAS.MES <> 3 Then sueldoExtra = Math.Round(linea.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("V" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("W" & numeroFila.ToString.Trim).Value = sueldoExtra
                            wbx.Worksheets(0).Cells("X" & numeroFila.ToString.Trim).Value = sueldoExtra - linea.TOTALRETRIBUCIONES
                            tms = tms + sueldoExtra - linea.TOTALRETRIBUCIONES
                        End If
                        'complemento destino extra
                        If linea.IDCONCEPTOGENERAL = idCgComplementoDestinoExtra Then
                            ' Destino extra takes the higher of the person's level and the line
                            ' post's level; unlike monthly destino, the post type's level is not
                            ' compared. The same level table then applies, scaled by reduction and
                            ' factorSueldoExtra instead of the day factors.
                            Dim nivel As String = nom.PERSONAS.NIVEL
                            If linea.IDPUESTOTRABAJO <> 0 Then
                                Dim puesto = dcn.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = linea.IDPUESTOTRABAJO)
                                If puesto.NIVEL > nivel Then nivel = puesto.NIVEL
                            End If
                            Dim complementoDestinoExtra As Double = CDbl(Math.Round(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = idCgComplementoDestinoExtra).IMPORTE.GetValueOrDefault, 2, MidpointRounding.AwayFromZero))
                            Select Case nivel
                                Case "14"
                                    complementoDestinoExtra = Math.Round(315.82739999999995, 2, MidpointRounding.AwayFromZero)
                                Case "15"
                                    complementoDestinoExtra = Math.Round(339.0404499999999, 2, MidpointRounding.AwayFromZero)
                                Case "16"
                                    complementoDestinoExtra = Math.Round(362.32455, 2, MidpointRounding.AwayFromZero)
                                Case "18"
                                    complementoDestinoExtra = Math.Round(408.77095, 2, MidpointRounding.AwayFromZero)
                                Case "20"
                                    complementoDestinoExtra = Math.Round(455.27825, 2, MidpointRounding.AwayFromZero)
                                Case "22"
                                    complementoDestinoExtra = Math.Round(527.89135, 2, MidpointRounding.AwayFromZero)
                                Case "24"
                                    complementoDestinoExtra = Math.Round(603.5595999999999, 2, MidpointRounding.AwayFromZero)
                                Case "26"
                                    complementoDestinoExtra = Math.Round(722.93375, 2, MidpointRounding.AwayFromZero)
                                Case "27"
                                    complementoDestinoExtra = Math.Round(824.0277500000001, 2, MidpointRounding.AwayFromZero)
                                Case "28"
                                    complementoDestinoExtra = Math.Round(861.8771, 2, MidpointRounding.AwayFromZero)
                                Case "29"
                                    complementoDestinoExtra = Math.Round(899.6959999999999, 2, MidpointRounding.AwayFromZero)
                                Case "30"
                                    complementoDestinoExtra = Math.Round(1003.0534499999999, 2, MidpointRounding.AwayFromZero)
                            End Select
                            complementoDestinoExtra = Math.Round(complementoDestinoExtra * linea.REDUCCIONJORNADA * factorSueldoExtra, 2, MidpointRounding.AwayFromZero)
                            If linea.TIENEDESGLOSE And nom.NOMINAS.MES <> 3 Then complementoDestinoExtra = Math.Round(linea.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("Y" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("Z" & numeroFila.ToString.Trim).Value = complementoDestinoExtra
                            wbx.Worksheets(0).Cells("AA" & numeroFila.ToString.Trim).Value = complementoDestinoExtra - linea.TOTALRETRIBUCIONES
                            tmp = tmp + complementoDestinoExtra - linea.TOTALRETRIBUCIONES
                        End If
                        'complemento especifico extra
                        If linea.IDCONCEPTOGENERAL = idCgComplementoEspecificoExtra Then
                            ' Especifico extra starts from the post type's reference times 1.015,
                            ' then is scaled by reduction and factorSueldoExtra. A reference of
                            ' 600.00 gives 609.00, and 304.50 with a factor of 0.5.
                            Dim impProrrateado As Double = Math.Round(tipoPuesto.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = idCgComplementoEspecificoExtra).IMPORTE.GetValueOrDefault * 1.015, 2, MidpointRounding.AwayFromZero)
                            impProrrateado = Math.Round(impProrrateado * linea.REDUCCIONJORNADA * factorSueldoExtra, 2, MidpointRounding.AwayFromZero)
                            If linea.TIENEDESGLOSE And nom.NOMINAS.MES <> 3 Then impProrrateado = Math.Round(linea.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            Dim impMensual As Double = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("AB" & numeroFila.ToString.Trim).Value = impMensual
                            wbx.Worksheets(0).Cells("AC" & numeroFila.ToString.Trim).Value = impProrrateado
                            wbx.Worksheets(0).Cells("AD" & numeroFila.ToString.Trim).Value = impProrrateado - impMensual
                            tmq = tmq + impProrrateado - impMensual
                        End If
                        'trienios administracion extra
                        If linea.IDCONCEPTOGENERAL = idCgTrieniosAdministracionExtra Then
                            Dim imp As Double = 0
                            ' With no stored extra-pay administration trienio amount, the counts
                            ' are priced with the B1 to D3 rates: two in A1 give 2 × 27.26 =
                            ' 54.52. Otherwise the stored amount times 1.015 is used. An empty
                            ' stored amount does not compare equal to 0, so it takes the Else
                            ' branch, where .Value raises.
                            If nom.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA = 0 Then
                                If nom.PERSONAS.TRIENIOSADMINISTRACIONA1 Then imp += nom.PERSONAS.TRIENIOSADMINISTRACIONA1 * trieniosParlamentoB1
                                If nom.PERSONAS.TRIENIOSADMINISTRACIONA2 Then imp += nom.PERSONAS.TRIENIOSADMINISTRACIONA2 * trieniosParlamentoB2
                                If nom.PERSONAS.TRIENIOSADMINISTRACIONC1 Then imp += nom.PERSONAS.TRIENIOSADMINISTRACIONC1 * trieniosParlamentoD1
                                If nom.PERSONAS.TRIENIOSADMINISTRACIONC2 Then imp += nom.PERSONAS.TRIENIOSADMINISTRACIONC2 * trieniosParlamentoD2
                                If nom.PERSONAS.TRIENIOSADMINISTRACIONE Then imp += nom.PERSONAS.TRIENIOSADMINISTRACIONE * trieniosParlamentoD3
                            Else
                                imp = Math.Round(Double.Parse(CStr(nom.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA.Value)) * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If
                            ' The chosen amount is scaled by reduction and factorSueldoExtra, and
                            ' the breakdown fallback may then replace it.
                            imp = Math.Round(imp * linea.REDUCCIONJORNADA * factorSueldoExtra, 2, MidpointRounding.AwayFromZero)
                            If linea.TIENEDESGLOSE And nom.NOMINAS.MES <> 3 Then imp = Math.Round(linea.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("AE" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("AF" & numeroFila.ToString.Trim).Value = imp
                            wbx.Worksheets(0).Cells("AG" & numeroFila.ToString.Trim).Value = imp - linea.TOTALRETRIBUCIONES
                            tmr = tmr + imp - linea.TOTALRETRIBUCIONES
                        End If
                        'trienios parlamento extra
                        If linea.IDCONCEPTOGENERAL = idCgTrieniosParlamentoExtra Then
                            Dim imp As Double = 0
                            ' Each group with a nonzero stored count is priced with its
                            ' sueldoParlamento rate after adding this payroll's full-period credit
                            ' and subtracting auxDias. Three A1 with credit 1 and auxDias 1 give 3
                            ' × 49.6 = 148.80. The adjustment applies to every such group, and the
                            ' sum is scaled by reduction and factorSueldoExtra.
                            If nom.PERSONAS.TRIENIOSPARLAMENTOA1 Then imp += (nom.PERSONAS.TRIENIOSPARLAMENTOA1 + diasTrieniosParlamento - auxDias) * sueldoParlamentoA1
                            If nom.PERSONAS.TRIENIOSPARLAMENTOA2 Then imp += (nom.PERSONAS.TRIENIOSPARLAMENTOA2 + diasTrieniosParlamento - auxDias) * sueldoParlamentoA2
                            If nom.PERSONAS.TRIENIOSPARLAMENTOC1 Then imp += (nom.PERSONAS.TRIENIOSPARLAMENTOC1 + diasTrieniosParlamento - auxDias) * sueldoParlamentoC1
                            If nom.PERSONAS.TRIENIOSPARLAMENTOC2 Then imp += (nom.PERSONAS.TRIENIOSPARLAMENTOC2 + diasTrieniosParlamento - auxDias) * sueldoParlamentoC2
                            If nom.PERSONAS.TRIENIOSPARLAMENTOE Then imp += (nom.PERSONAS.TRIENIOSPARLAMENTOE + diasTrieniosParlamento - auxDias) * sueldoParlamentoE
                            imp = Math.Round(imp * linea.REDUCCIONJORNADA * factorSueldoExtra, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("AH" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("AI" & numeroFila.ToString.Trim).Value = imp
                            wbx.Worksheets(0).Cells("AJ" & numeroFila.ToString.Trim).Value = imp - linea.TOTALRETRIBUCIONES
                            tmw = tmw + imp - linea.TOTALRETRIBUCIONES
                        End If
                        'complemento de antiguedad
                        If linea.IDCONCEPTOGENERAL = idCgComplementoAntiguedad Then
                            ' difA and difC live outside the record loop. A record whose TIPO is
                            ' neither "A" nor "P", or whose code is not listed, reuses the rate
                            ' from the previous record.
                            Dim difA As Double = 0
                            Dim difC As Double = 0
                            Dim difTot As Double = 0
                            ' Difference records of IDTIPO 52 drive the monthly antiguedad. Each
                            ' adds (rate of the first group − rate of the second) ×
                            ' NUMEROTRIENIOS. "A" records use administration rates and "P" records
                            ' parliament rates.
                            Dim listado = (From x In nom.PERSONAS.DIFERENCIATRIENIOS Where x.IDTIPO = 52).ToList
                            For Each trie In listado
                                If trie.TIPO = "A" Then
                                    ' DESCRIPCION must have at least five characters, or Substring
                                    ' throws. Characters 0-1, trimmed, give the group that feeds difA,
                                    ' and characters 3-4, trimmed, give the group that feeds difC.
                                    Select Case trie.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            difA = trieniosA1
                                        Case "A2"
                                            difA = trieniosA2
                                        Case "C1"
                                            difA = trieniosC1
                                        Case "C2"
                                            difA = trieniosC2
                                        Case "E"
                                            difA = trieniosE
                                    End Select
                                    Select Case trie.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            difC = trieniosA1
                                        Case "A2"
                                            difC = trieniosA2
                                        Case "C1"
                                            difC = trieniosC1
                                        Case "C2"
                                            difC = trieniosC2
                                        Case "E"
                                            difC = trieniosE
                                    End Select
                                End If
                                ' Parliament difference records price both groups with the monthly
                                ' parliament trienio rates.
                                If trie.TIPO = "P" Then
                                    Select Case trie.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            difA = trieniosParlamentoA1
                                        Case "A2"
                                            difA = trieniosParlamentoA2
                                        Case "C1"
                                            difA = trieniosParlamentoC1
                                        Case "C2"
                                            difA = trieniosParlamentoC2
                                        Case "E"
                                            difA = trieniosParlamentoE
                                    End Select
                                    Select Case trie.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            difC = trieniosParlamentoA1
                                        Case "A2"
                                            difC = trieniosParlamentoA2
                                        Case "C1"
                                            difC = trieniosParlamentoC1
                                        Case "C2"
                                            difC = trieniosParlamentoC2
                                        Case "E"
                                            difC = trieniosParlamentoE
                                    End Select
                                End If
                                ' A TIPO "A" record with codes A1 and C1 and 2 trienios adds
                                ' (44.18 − 27.26) × 2 = 33.84. NUMEROTRIENIOS must have a value.
                                ' This Math.Round uses the default round-half-to-even mode, not
                                ' the away-from-zero mode used elsewhere.
                                difTot += Math.Round((difA - difC) * trie.NUMEROTRIENIOS.Value, 2)
                            Next
                            ' Scaled by reduction and paid-day share but not by the covered
                            ' fraction. A breakdown line outside month 3 then falls back to paid ×
                            ' 1.015.
                            difTot = Math.Round(difTot * linea.REDUCCIONJORNADA * porcentajeJornadaAgosto, 2, MidpointRounding.AwayFromZero)
                            If linea.TIENEDESGLOSE And nom.NOMINAS.MES <> 3 Then difTot = Math.Round(linea.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("AK" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("AL" & numeroFila.ToString.Trim).Value = difTot
                            wbx.Worksheets(0).Cells("AM" & numeroFila.ToString.Trim).Value = difTot - linea.TOTALRETRIBUCIONES
                            tmy = tmy + difTot - linea.TOTALRETRIBUCIONES
                        End If
                        'complemento de antiguedad extra
                        If linea.IDCONCEPTOGENERAL = idCgComplementoAntiguedadExtra Then
                            Dim difA As Double = 0
                            Dim difC As Double = 0
                            Dim difTot As Double = 0
                            ' Antiguedad extra repeats the same walk over IDTIPO 56 records.
                            ' Administration records use the B1 to D3 rates and parliament records
                            ' the sueldoParlamento rates, and the sum is scaled by reduction and
                            ' factorSueldoExtra.
                            Dim listado = (From x In nom.PERSONAS.DIFERENCIATRIENIOS Where x.IDTIPO = 56).ToList
                            For Each trie In listado
                                If trie.TIPO = "A" Then
                                    Select Case trie.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            difA = trieniosParlamentoB1
                                        Case "A2"
                                            difA = trieniosParlamentoB2
                                        Case "C1"
                                            difA = trieniosParlamentoD1
                                        Case "C2"
                                            difA = trieniosParlamentoD2
                                        Case "E"
                                            difA = trieniosParlamentoD3
                                    End Select
                                    Select Case trie.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            difC = trieniosParlamentoB1
                                        Case "A2"
                                            difC = trieniosParlamentoB2
                                        Case "C1"
                                            difC = trieniosParlamentoD1
                                        Case "C2"
                                            difC = trieniosParlamentoD2
                                        Case "E"
                                            difC = trieniosParlamentoD3
                                    End Select
                                End If
                                If trie.TIPO = "P" Then
                                    Select Case trie.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            difA = sueldoParlamentoA1
                                        Case "A2"
                                            difA = sueldoParlamentoA2
                                        Case "C1"
                                            difA = sueldoParlamentoC1
                                        Case "C2"
                                            difA = sueldoParlamentoC2
                                        Case "E"
                                            difA = sueldoParlamentoE
                                    End Select
                                    Select Case trie.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            difC = sueldoParlamentoA1
                                        Case "A2"
                                            difC = sueldoParlamentoA2
                                        Case "C1"
                                            difC = sueldoParlamentoC1
                                        Case "C2"
                                            difC = sueldoParlamentoC2
                                        Case "E"
                                            difC = sueldoParlamentoE
                                    End Select
                                End If
                                difTot += Math.Round((difA - difC) * trie.NUMEROTRIENIOS.Value, 2)
                            Next
                            difTot = Math.Round(difTot * linea.REDUCCIONJORNADA * factorSueldoExtra, 2, MidpointRounding.AwayFromZero)
                            If linea.TIENEDESGLOSE And nom.NOMINAS.MES <> 3 Then difTot = Math.Round(linea.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            wbx.Worksheets(0).Cells("AN" & numeroFila.ToString.Trim).Value = linea.TOTALRETRIBUCIONES
                            wbx.Worksheets(0).Cells("AO" & numeroFila.ToString.Trim).Value = difTot
                            wbx.Worksheets(0).Cells("AP" & numeroFila.ToString.Trim).Value = difTot - linea.TOTALRETRIBUCIONES
                            tmz = tmz + difTot - linea.TOTALRETRIBUCIONES
                        End If
                    Next 'linea
                Next 'mes
                ' After the person's last payroll comes one total row. Its identity cells come
                ' from the person rather than a payroll, B reads TOTAL, each concept's paid and
                ' recomputed cells are blank, and each difference cell receives its accumulator.
                numeroFila = numeroFila + 1
                contador = contador + 1
                wbx.Worksheets(0).Cells("AQ" & numeroFila.ToString.Trim).Value = contador
                wbx.Worksheets(0).Cells("A" & numeroFila.ToString.Trim).Value = trabajador.TIPOPERSONALDESCRIPCION
                wbx.Worksheets(0).Cells("B" & numeroFila.ToString.Trim).Value = "TOTAL"
                wbx.Worksheets(0).Cells("C" & numeroFila.ToString.Trim).Value = trabajador.NIF
                wbx.Worksheets(0).Cells("D" & numeroFila.ToString.Trim).Value = trabajador.APELLIDOSNOMBRE
                ' The group on the total row is the person's own group, which can differ from the
                ' payroll groups shown above it in column E.
                wbx.Worksheets(0).Cells("E" & numeroFila.ToString.Trim).Value = dcn.ENUMERACIONES.First(Function(x) x.IDENUMERACION = trabajador.IDGRUPOFUNCIONARIO).DESCRIPCION
                ' NIVEL is parsed as an integer here, so a non-numeric level raises and the Catch
                ' ends the whole report.
                wbx.Worksheets(0).Cells("F" & numeroFila.ToString.Trim).Value = Integer.Parse(trabajador.NIVEL)
                wbx.Worksheets(0).Cells("G" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("H" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("I" & numeroFila.ToString.Trim).Value = tme
                wbx.Worksheets(0).Cells("J" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("K" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("L" & numeroFila.ToString.Trim).Value = tmm
                wbx.Worksheets(0).Cells("M" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("N" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("O" & numeroFila.ToString.Trim).Value = tma
                wbx.Worksheets(0).Cells("P" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("Q" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("R" & numeroFila.ToString.Trim).Value = tmx
                wbx.Worksheets(0).Cells("S" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("T" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("U" & numeroFila.ToString.Trim).Value = tmn
                wbx.Worksheets(0).Cells("V" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("W" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("X" & numeroFila.ToString.Trim).Value = tms
                wbx.Worksheets(0).Cells("Y" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("Z" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AA" & numeroFila.ToString.Trim).Value = tmp
                wbx.Worksheets(0).Cells("AB" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AC" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AD" & numeroFila.ToString.Trim).Value = tmq
                wbx.Worksheets(0).Cells("AE" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AF" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AG" & numeroFila.ToString.Trim).Value = tmr
                wbx.Worksheets(0).Cells("AH" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AI" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AJ" & numeroFila.ToString.Trim).Value = tmw
                wbx.Worksheets(0).Cells("AK" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AL" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AM" & numeroFila.ToString.Trim).Value = tmy
                wbx.Worksheets(0).Cells("AN" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AO" & numeroFila.ToString.Trim).Value = ""
                wbx.Worksheets(0).Cells("AP" & numeroFila.ToString.Trim).Value = tmz

                ' An opaque yellow fill across columns A to AQ marks each total row.
                back = System.Drawing.Color.FromArgb(255, 255, 255, 0)
                wbx.Worksheets(0).Range("A" & numeroFila.ToString.Trim & ":AQ" & numeroFila.ToString.Trim).Fill.BackgroundColor = back
            Next 'empleado

            ' The workbook is saved only after every person is processed, as XLS bytes to a fixed
            ' path. WriteAllBytes replaces an existing file and raises if the folder is missing;
            ' the Catch reports that.
            File.WriteAllBytes("c:\tmp\SUBIDASFUNCIONARIOS.xls", wbx.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xls))
            ' Success is reported with a Windows Forms message box naming the output file.
            System.Windows.Forms.MessageBox.Show("Documento generado  'c:\tmp\SUBIDASFUNCIONARIOS.xls'")
            End Using
            End Using

        Catch ex As Exception
            ' Errors are shown in the WPF message box together with the stack trace. The file is
            ' written last, so an earlier exception leaves any existing output file untouched.
            System.Windows.MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub
End Class
