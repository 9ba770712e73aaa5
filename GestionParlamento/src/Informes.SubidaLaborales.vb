' Builds a spreadsheet that, for every labour-type person with accumulated normal payrolls in a
' fixed year, recomputes each salary concept and sets it against what was paid. It loads an XLS
' template from the database and resolves enumeration and concept ids once. It then walks person
' by person and month by month, writing a paid, a recomputed and a difference column for each
' concept on one row per payroll. The per-person sums of the difference columns go on a yellow
' TOTAL row after that person's months. Some results computed early in a month feed later
' concepts, so the order of payroll lines matters, and the finished workbook is written to a fixed
' path or any exception is shown in a message box.
Imports System.IO
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports norbeno.Extensiones

Partial Public Class Informes

    Public Shared Sub SubidaLaborales()


        Try

            ' The connection is opened inside the Try, so an exception disposes it before the
            ' Catch runs. Any lookup below that finds nothing makes First throw, and the report
            ' then ends with the message and no file.
            Using uEntidad = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), NivelLogs.Debug, "", "")
            ' Only the first worksheet is filled, and cells are addressed as column letter plus
            ' the current Row.
            Dim wd As New Workbook

            ' The template is the binary FICHERO of the PLANTILLAS row with code ATRSUBFUN. It
            ' must be in legacy XLS format because it is loaded, and later saved, as
            ' DocumentFormat.Xls.
            Dim Buffer = (From x In uEntidad.PLANTILLAS Where x.CODIGO = "ATRSUBFUN").First.FICHEROS.FICHERO
            wd.LoadDocument(Buffer, DocumentFormat.Xls)

            ' Row 1 is left as loaded from the template. Row is incremented before every write, so
            ' the first payroll row lands on row 2.
            Dim Row As Integer = 1


            ' Enumeration ids are resolved by CODIGO once up front. The labour, accumulated and
            ' normal-payroll ids drive the payroll filters below.
            Dim uidAltoCargo = (From x In uEntidad.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION
            Dim uidFuncionario = (From x In uEntidad.ENUMERACIONES Where x.CODIGO = "TIPPER.FUNCIONARIO").First.IDENUMERACION
            Dim uidEventual = (From x In uEntidad.ENUMERACIONES Where x.CODIGO = "TIPPER.EVENTUAL").First.IDENUMERACION
            Dim uidInterino = (From x In uEntidad.ENUMERACIONES Where x.CODIGO = "TIPPER.INTERINO").First.IDENUMERACION
            Dim uidLaboral = (From x In uEntidad.ENUMERACIONES Where x.CODIGO = "TIPPER.LABORAL").First.IDENUMERACION
            Dim uidDipSigAlcan = (From x In uEntidad.ENUMERACIONES Where x.CODIGO = "TIPPER.DIPASIG").First.IDENUMERACION
            Dim uidAcumulada = (From x In uEntidad.ENUMERACIONES Where x.CODIGO = "SITNOM.ACUMULADA").First.IDENUMERACION
            Dim uidNominaNormal = (From x In uEntidad.ENUMERACIONES Where x.CODIGO = "TIPONOM.N").First.IDENUMERACION

            ' All concepts are pulled into memory, so the lookups below match DESCRIPCION exactly
            ' in memory. A description with extra spaces, or a missing concept, makes First throw.
            Dim uListaConceptos = uEntidad.CONCEPTOSGENERALES.ToList

            ' Each id is compared against IDCONCEPTOGENERAL on every payroll line to route that
            ' line to its block in the concept loop.
            Dim uidSUELDO As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "SUELDO").IDCONCEPTOSGENERALES
            Dim uidCOMPLEMENTOPUESTOTRABAJO As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "COMPLEMENTO PUESTO DE TRABAJO").IDCONCEPTOSGENERALES
            Dim uidCOMPLEMENTOCATEGORIA As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "COMPLEMENTO CATEGORIA").IDCONCEPTOSGENERALES
            ' Unlike its neighbours, this lookup trims DESCRIPCION and takes the last match. A
            ' padded or duplicated row for this concept is therefore tolerated, and the last one
            ' in list order wins.
            Dim uidTRIENIOSADMINISTRACION As Integer = uListaConceptos.Last(Function(x) x.DESCRIPCION.Trim = "TRIENIOS ADMINISTRACION").IDCONCEPTOSGENERALES
            Dim uidTRIENIOSPARLAMENTO As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "TRIENIOS PARLAMENTO").IDCONCEPTOSGENERALES

            Dim uidSUELDOEXTRA As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "SUELDO EXTRA").IDCONCEPTOSGENERALES
            Dim uidCOMPLEMENTOPUESTOTRABAJOEXTRA As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "COMPLEMENTO PUESTO DE TRABAJO EXTRA").IDCONCEPTOSGENERALES
            Dim uidCOMPLEMENTOCATEGORIAEXTRA As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "COMPLEMENTO CATEGORIA EXTRA").IDCONCEPTOSGENERALES
            Dim uidCOMPLEMENTOANTIGUEDAD As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD").IDCONCEPTOSGENERALES
            Dim uidCOMPLEMENTOANTIGUEDADEXTRA As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "COMPLEMENTO DE ANTIGUEDAD EXTRA").IDCONCEPTOSGENERALES
            Dim uidTRIENIOSADMINISTRACIONEXTRA As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "TRIENIOS ADMINISTRACION EXTRA").IDCONCEPTOSGENERALES
            Dim uidTRIENIOSPARLAMENTOEXTRA As Integer = uListaConceptos.First(Function(x) x.DESCRIPCION = "TRIENIOS PARLAMENTO EXTRA").IDCONCEPTOSGENERALES


            'AGRUPA POR PERSONA
            Dim uNominas = (From x In uEntidad.NOMINATRABAJADORCABECERA Where x.PERSONAS.IDTIPO = uidLaboral And x.NOMINAS.IDSITUACIONNOMINA = uidAcumulada And x.NOMINAS.IDTIPO = uidNominaNormal And x.NOMINAS.AÑO = 2018 Order By x.PERSONAS.APELLIDOS).GroupBy(Function(x) x.IDPERSONA).ToList


            ' Enumerations are cached here for the group-description lookups inside the loops. The
            ' identity column E still queries the database each time.
            Dim uListaENUMERACIONES = (From n In uEntidad.ENUMERACIONES Select n).ToList


            Dim TMXSS = (From n In uListaENUMERACIONES Where n.CODIGO = "NOM.TMXSS").First.VALORNUMERICO1
            Dim TMISS = (From n In uListaENUMERACIONES Where n.CODIGO = "NOM.TMISS").First.VALORNUMERICO1
            Dim CSSU = (From n In uListaENUMERACIONES Where n.CODIGO = "NOM.CSSU").First.VALORNUMERICO1
            Dim CDSU = (From n In uListaENUMERACIONES Where n.CODIGO = "NOM.CDSU").First.VALORNUMERICO1
            Dim CFPR = (From n In uListaENUMERACIONES Where n.CODIGO = "NOM.CFPR").First.VALORNUMERICO1
            Dim PTRP = (From n In uListaENUMERACIONES Where n.CODIGO = "NOM.PTRP").First.VALORNUMERICO1


            ' Rates per group. These five feed monthly administration trienios and TIPO "A"
            ' seniority records. The TOTALHORAS set feeds monthly parliament trienios and TIPO "P"
            ' records. MENSUALIDADESSINTRIENIOS feeds administration extra pay and "A" extra
            ' records, and TRIENIOSPROTOCOLO feeds parliament extra pay and "P" extra records.
            Dim TRIENIOSA1 As Double = 44.18 'ENUMERACION A1
            Dim TRIENIOSA2 As Double = 36.02 'ENUMERACION A2
            Dim TRIENIOSC1 As Double = 27.26 'ENUMERACION C1
            Dim TRIENIOSC2 As Double = 18.55 'ENUMERACION C2
            Dim TRIENIOSE As Double = 13.96 'ENUMERACION E

            Dim TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_A1 As Double = 80.38 'ENUMERACION A1
            Dim TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_A12 As Double = 69.51 'ENUMERACION A2
            Dim TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_C1 As Double = 52.19 'ENUMERACION C1
            Dim TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_C2 As Double = 43.43 'ENUMERACION C2
            Dim TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_E As Double = 39.75 'ENUMERACION E


            Dim MENSUALIDADESSINTRIENIOS_A1 As Double = 27.26
            Dim MENSUALIDADESSINTRIENIOS_A2 As Double = 26.26
            Dim MENSUALIDADESSINTRIENIOS_C1 As Double = 23.54
            Dim MENSUALIDADESSINTRIENIOS_C2 As Double = 18.37
            Dim MENSUALIDADESSINTRIENIOS_E As Double = 13.96


            Dim TRIENIOSPROTOCOLOA1 As Double = 49.6 'ENUMERACION A1
            Dim TRIENIOSPROTOCOLOA2 As Double = 50.67 'ENUMERACION A2
            Dim TRIENIOSPROTOCOLOC1 As Double = 45.07 'ENUMERACION C1
            Dim TRIENIOSPROTOCOLOC2 As Double = 43.01 'ENUMERACION C2
            Dim TRIENIOSPROTOCOLOE As Double = 39.16 'ENUMERACION E

            ' Each group holds one person's payroll headers. The group is read only for its Key,
            ' and the months are re-read below in month order.
            For Each uNomina In uNominas

                ' Per-person running sums of the difference columns, reset for each person and
                ' written on the TOTAL row.
                Dim TotalSueldo As Double = 0
                Dim TotalCategoria As Double = 0
                Dim TotalPuestoTrabajo As Double = 0
                Dim TotalSueldoExtra As Double = 0
                Dim TotalCategoriaExtra As Double = 0
                Dim TotalPuestoTrabajoExtra As Double = 0
                Dim TotalTrieniosAdministracion As Double = 0
                Dim TotalTrieniosAdministracionExtra As Double = 0
                Dim TotalTrieniosParlamento As Double = 0
                Dim TotalTrieniosParlamentoExtra As Double = 0
                Dim TotalAntiguedad As Double = 0
                Dim TotalAntiguedadExtra As Double = 0

                Dim uPersona = (From x In uEntidad.PERSONAS Where x.IDPERSONA = uNomina.Key).First

                ' Latest post by FECHAINICIO. Last throws for a person with no PUESTOSTRABAJO,
                ' which ends the whole report.
                Dim uUltimoPuesto = uPersona.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last

                ' Uses the same filters as the grouping query, restricted to this person and
                ' ordered by MES. Rows therefore appear lowest month first, and values carried
                ' between months, such as ProporcionExtra, follow that order.
                Dim NominasOrde = (From x In uEntidad.NOMINATRABAJADORCABECERA Where x.IDPERSONA = uNomina.Key _
                                        And x.NOMINAS.IDTIPO = uidNominaNormal And x.NOMINAS.IDSITUACIONNOMINA = uidAcumulada _
                                        And x.NOMINAS.AÑO = 2018).OrderBy(Function(x) x.NOMINAS.MES).ToList

                ' Contador numbers this person's rows in column AQ, including the TOTAL row.
                ' ProporcionExtra starts at 1 per person and is reassigned only by a SUELDO EXTRA
                ' line, so later months without one reuse the last ratio.
                Dim Contador As Integer = 0
                Dim ProporcionExtra As Double = 1
                Dim backgroundcolor As System.Drawing.Color

                For Each Linea In NominasOrde

                    ' Inclusive day count of the payroll period; for example, a period from the
                    ' 1st to the 30th gives 29 + 1 = 30. A null FECHAINICIO or FECHAFIN makes
                    ' .Value throw.
                    Dim diasmes As Double = Linea.NOMINAS.FECHAFIN.Value.Subtract(Linea.NOMINAS.FECHAINICIO.Value).TotalDays + 1

                    'SI TIENE HUELGAS CALCULAR REDUCCION SINO 1
                    Dim mult1 As Double = 1
                    ' Only month 3 is reduced, and only for a person who has a strike record with
                    ' the fixed start date. With HORAS of 0 the factor is 30/31; otherwise it is 1
                    ' - HORAS/217, e.g. 7 hours gives 1 - 7/217 = 0.9677.
                    If Linea.NOMINAS.MES = 3 And Linea.PERSONAS.HUELGAS.Any(Function(x) x.FECHAINICIO = #3/8/2018#) Then
                        Dim HorasHuelga = Linea.PERSONAS.HUELGAS.First(Function(x) x.FECHAINICIO = #3/8/2018#).HORAS
                        mult1 = 30 / 31
                        If HorasHuelga <> 0 Then
                            mult1 = CDbl(1 - HorasHuelga / 217)
                        End If
                    End If

                    Dim mult2 As Double = 1
                    If Linea.NOMINAS.MES = 6 And Linea.PERSONAS.HUELGAS.Any(Function(x) x.FECHAINICIO = #3/8/2018#) Then
                        Dim HorasHuelga = Linea.PERSONAS.HUELGAS.First(Function(x) x.FECHAINICIO = #3/8/2018#).HORAS
                        mult2 = 181 / 182
                        If HorasHuelga <> 0 Then
                            mult2 = CDbl(1 - HorasHuelga / 1274)
                        End If
                    End If

                    ' Share of the month actually paid after unpaid leave, times the strike
                    ' factor. For example, 30 days with 3 unpaid and no strike gives 27 / 30 =
                    ' 0.9. Every monthly concept except the workplace complement uses it; the
                    ' extra-pay concepts do not.
                    Dim reduccionLiquidada As Double = (diasmes - Linea.DIASPERMISOSSINRETRIBUIR) / diasmes * mult1

                    ' One spreadsheet row is written per payroll header, even when none of its
                    ' lines match a concept below.
                    Row += 1
                    Contador += 1


                    wd.Worksheets(0).Cells("AQ" & Row.ToString.Trim).Value = Contador

                    ' Columns A to F identify the person and the payroll. Column E shows the
                    ' description of the header's group, not of the post.
                    wd.Worksheets(0).Cells("A" & Row.ToString.Trim).Value = Linea.PERSONAS.TIPOPERSONALDESCRIPCION
                    wd.Worksheets(0).Cells("B" & Row.ToString.Trim).Value = Linea.NOMINAS.DESCRIPCION
                    wd.Worksheets(0).Cells("C" & Row.ToString.Trim).Value = Linea.PERSONAS.NIF
                    wd.Worksheets(0).Cells("D" & Row.ToString.Trim).Value = Linea.PERSONAS.APELLIDOSNOMBRE
                    wd.Worksheets(0).Cells("E" & Row.ToString.Trim).Value = (From x In uEntidad.ENUMERACIONES Where x.IDENUMERACION = Linea.IDGRUPOFUNCIONARIO).First.DESCRIPCION
                    wd.Worksheets(0).Cells("F" & Row.ToString.Trim).Value = Linea.PERSONAS.NIVEL

                    'BUSCAR TIPO DE PUESTO DE TRABAJO PRIMERO EN LAS NOMINAS LUEGO EN EL CONTRATO MAS RECIENTE
                    Dim uidPuesto As Integer
                    ' The post comes from the first payroll line that carries one; otherwise the
                    ' person's latest post by FECHAINICIO is used. A null IDTIPOPUESTOTRABAJO on
                    ' that post makes .Value throw.
                    If Linea.NOMINATRABAJADORLINEA.Any(Function(x) x.IDPUESTOTRABAJO > 0) Then
                        uidPuesto = Linea.NOMINATRABAJADORLINEA.First(Function(x) x.IDPUESTOTRABAJO > 0).IDPUESTOTRABAJO
                    Else
                        uidPuesto = uPersona.PUESTOSTRABAJO.OrderBy(Function(x) x.FECHAINICIO).Last.IDPUESTOSTRABAJO
                    End If
                    Dim CTipoPuesto = (From x In uEntidad.PUESTOSTRABAJO Where x.IDPUESTOSTRABAJO = uidPuesto).First.IDTIPOPUESTOTRABAJO.Value

                    ' The post type supplies the template amounts in CONCEPTOSTIPOSPUESTOSTRABAJO
                    ' and a level. Each block below that reads an amount calls First, so a post
                    ' type lacking that concept aborts the report.
                    Dim uTipoPersonalFuncionario = (From x In uEntidad.TIPOSPUESTOSTRABAJO Where x.IDTIPOPUESTO = CTipoPuesto).First

                    'MULTIPLICADOR POR DIAS
                    Dim dtadeveng2 As Double = 1

                    ' Days-worked factor taken from the salary line's CANTIDAD. A value equal to
                    ' diasmes, or equal to 1, means a full month; anything else gives CANTIDAD /
                    ' diasmes, e.g. 15 of 30 gives 0.5. It feeds the monthly salary, category and
                    ' both trienio concepts, but not seniority.
                    If Linea.NOMINATRABAJADORLINEA.Any(Function(x) x.IDCONCEPTOGENERAL = uidSUELDO) Then
                        Dim MTRConceptoPuesto = Linea.NOMINATRABAJADORLINEA.First(Function(x) x.IDCONCEPTOGENERAL = uidSUELDO).CANTIDAD
                        If MTRConceptoPuesto <> diasmes And MTRConceptoPuesto <> 1 Then
                            dtadeveng2 = MTRConceptoPuesto / diasmes
                        End If
                    End If

                    ' These are reset each month. The TRIENIOS PARLAMENTO block sets them and the
                    ' TRIENIOS PARLAMENTO EXTRA block of the same month reads them, so if the
                    ' extra line comes first in this loop it sees 0.
                    Dim TrienioNuevo As Double = 0
                    Dim TrienioRestado As Integer = 0

                    ' Only lines whose concept is flagged RETRIBUCIONES are visited, and each
                    ' concept has its own If block and its own three columns. Two lines of the
                    ' same concept in one month overwrite each other's cells, while both add to
                    ' the totals.
                    For Each LineaConcepto In Linea.NOMINATRABAJADORLINEA.Where(Function(x) x.CONCEPTOSGENERALES.RETRIBUCIONES).ToList

                        'SUELDO
                        If LineaConcepto.IDCONCEPTOGENERAL = uidSUELDO Then

                            ' The group comes from the line's post when it has one, else from the
                            ' header. Its enumeration description picks the fixed salary below.
                            Dim uGrupo = Linea.IDGRUPOFUNCIONARIO

                            If LineaConcepto.IDPUESTOTRABAJO <> 0 Then
                                uGrupo = (From x In uEntidad.PUESTOSTRABAJO Where x.IDPUESTOSTRABAJO = LineaConcepto.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                            End If

                            Dim uCategoria As String = uListaENUMERACIONES.First(Function(x) x.IDENUMERACION = uGrupo).DESCRIPCION.Trim

                            ' Starting value is the post type's amount: IMPORTE * 12 * 1.015 / 12
                            ' equals IMPORTE * 1.015, so 1000 gives 1015.00. It is kept only for
                            ' categories the Select Case does not list.
                            Dim SUELDO As Double = Math.Round(uTipoPersonalFuncionario.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = uidSUELDO).IMPORTE.GetValueOrDefault * 12 * 1.015 / 12, 2, MidpointRounding.AwayFromZero)

                            Select Case uCategoria.Trim
                                Case "A1"
                                    SUELDO = 1148.34
                                Case "A2"
                                    SUELDO = 992.94
                                Case "C1"
                                    SUELDO = 745.53
                                Case "C2"
                                    SUELDO = 620.48
                                Case "I"
                                    SUELDO = 1148.34
                                Case "II"
                                    SUELDO = 992.94
                                Case "III"
                                    SUELDO = 745.53
                                Case "IV"
                                    SUELDO = 620.48
                            End Select

                            ' With a breakdown, outside month 3, the salary is rebuilt from its
                            ' segments. Each segment adds its category's fixed amount prorated by
                            ' its CANTIDAD days, e.g. A1 for 10 of 30 days adds 1148.34 / 30 * 10
                            ' = 382.78. A segment of an unlisted category adds 0.
                            If LineaConcepto.TIENEDESGLOSE And Not Linea.NOMINAS.MES = 3 Then
                                SUELDO = 0
                                For Each LDESGL In LineaConcepto.NOMINATRABAJADORLINEADESGLOSE.ToList
                                    Dim PuestodeSueldoAnt As Double = 0

                                    uGrupo = Linea.IDGRUPOFUNCIONARIO

                                    If LDESGL.IDPUESTOTRABAJO <> 0 Then
                                        uGrupo = (From x In uEntidad.PUESTOSTRABAJO Where x.IDPUESTOSTRABAJO = LDESGL.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                                    End If

                                    uCategoria = uListaENUMERACIONES.First(Function(x) x.IDENUMERACION = uGrupo).DESCRIPCION.Trim

                                    'BUSCAR LA CATEGORIA ADECUADA
                                    Select Case uCategoria.Trim
                                        Case "A1"
                                            PuestodeSueldoAnt = 1148.34
                                        Case "A2"
                                            PuestodeSueldoAnt = 992.94
                                        Case "C1"
                                            PuestodeSueldoAnt = 745.53
                                        Case "C2"
                                            PuestodeSueldoAnt = 620.48
                                        Case "I"
                                            PuestodeSueldoAnt = 1148.34
                                        Case "II"
                                            PuestodeSueldoAnt = 992.94
                                        Case "III"
                                            PuestodeSueldoAnt = 745.53
                                        Case "IV"
                                            PuestodeSueldoAnt = 620.48
                                    End Select

                                    ' Each segment is rounded before it is added, so the sum can
                                    ' differ by a cent from rounding the whole.
                                    SUELDO += Math.Round(PuestodeSueldoAnt / diasmes * LDESGL.CANTIDAD, 2, MidpointRounding.AwayFromZero)

                                Next

                            End If

                            ' Both paths get the part-time factor, the paid-days share and the
                            ' days-worked factor. For example, 1148.34 * 1 * 0.9 * 1 = 1033.506,
                            ' which rounds away from zero to 1033.51.
                            SUELDO = Math.Round(SUELDO * LineaConcepto.REDUCCIONJORNADA * reduccionLiquidada * dtadeveng2, 2, MidpointRounding.AwayFromZero)

                            ' Each concept writes the paid amount, the recomputed amount and
                            ' recomputed minus paid. Only the difference, which may be negative,
                            ' is summed for the TOTAL row.
                            wd.Worksheets(0).Cells("G" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("H" & Row.ToString.Trim).Value = SUELDO
                            wd.Worksheets(0).Cells("I" & Row.ToString.Trim).Value = SUELDO - LineaConcepto.TOTALRETRIBUCIONES

                            TotalSueldo = TotalSueldo + SUELDO - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                        'COMPLEMENTO CATEGORIA
                        If LineaConcepto.IDCONCEPTOGENERAL = uidCOMPLEMENTOCATEGORIA Then
                            Dim uGrupo = Linea.IDGRUPOFUNCIONARIO

                            ' The level starts as the person's NIVEL and is raised to the post
                            ' type's level when that is higher. A line tied to a post can raise it
                            ' again but never lower it, and the result selects a fixed amount.
                            Dim uCategoria As String = Linea.PERSONAS.NIVEL

                            'BUSCAR LA CATEGORIA ADECUADA
                            If uTipoPersonalFuncionario.NIVEL > uPersona.NIVEL Then
                                uCategoria = uTipoPersonalFuncionario.NIVEL
                            End If

                            If LineaConcepto.IDPUESTOTRABAJO <> 0 Then

                                Dim uPuesto = (From x In uEntidad.PUESTOSTRABAJO Where x.IDPUESTOSTRABAJO = LineaConcepto.IDPUESTOTRABAJO).First
                                uGrupo = uPuesto.IDGRUPOFUNCIONARIO
                                'BUSCAR EL MAXIMO 
                                If uPuesto.NIVEL > uCategoria Then
                                    uCategoria = uPuesto.NIVEL
                                End If
                            End If

                            Dim uPuestoTrab = uListaENUMERACIONES.First(Function(x) x.IDENUMERACION = uGrupo).DESCRIPCION.Trim

                            ' Fallback from the post type's template amount times 1.015, kept only
                            ' when the level is not in the table.
                            Dim ImportePuestoTrabajo As Double = Math.Round(uTipoPersonalFuncionario.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = uidCOMPLEMENTOCATEGORIA).IMPORTE.GetValueOrDefault * 12 * 1.015 / 12, 2, MidpointRounding.AwayFromZero)

                            ' Levels are matched as text; for example, "22" gives 520.09 * 1.015 =
                            ' 527.89135, rounded to 527.89, before the reductions are applied.
                            Select Case uCategoria
                                Case "14"
                                    ImportePuestoTrabajo = Math.Round(311.16 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "15"
                                    ImportePuestoTrabajo = Math.Round(334.03 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "16"
                                    ImportePuestoTrabajo = Math.Round(356.97 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "18"
                                    ImportePuestoTrabajo = Math.Round(402.73 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "20"
                                    ImportePuestoTrabajo = Math.Round(448.55 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "22"
                                    ImportePuestoTrabajo = Math.Round(520.09 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "24"
                                    ImportePuestoTrabajo = Math.Round(594.64 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "26"
                                    ImportePuestoTrabajo = Math.Round(712.25 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "27"
                                    ImportePuestoTrabajo = Math.Round(811.85 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "28"
                                    ImportePuestoTrabajo = Math.Round(849.14 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "29"
                                    ImportePuestoTrabajo = Math.Round(886.4 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "30"
                                    ImportePuestoTrabajo = Math.Round(988.23 * 1.015, 2, MidpointRounding.AwayFromZero)
                            End Select
                            ImportePuestoTrabajo = Math.Round(ImportePuestoTrabajo * LineaConcepto.REDUCCIONJORNADA * reduccionLiquidada * dtadeveng2, 2, MidpointRounding.AwayFromZero)

                            ' With a breakdown outside month 3, the reduced figure is discarded
                            ' and the result is simply the paid amount times 1.015.
                            If LineaConcepto.TIENEDESGLOSE And Not Linea.NOMINAS.MES = 3 Then
                                ImportePuestoTrabajo = Math.Round(LineaConcepto.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            wd.Worksheets(0).Cells("J" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("K" & Row.ToString.Trim).Value = ImportePuestoTrabajo
                            wd.Worksheets(0).Cells("L" & Row.ToString.Trim).Value = ImportePuestoTrabajo - LineaConcepto.TOTALRETRIBUCIONES

                            TotalCategoria = TotalCategoria + ImportePuestoTrabajo - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                        'COMPLEMENTO PUESTO DE TRABAJO
                        If LineaConcepto.IDCONCEPTOGENERAL = uidCOMPLEMENTOPUESTOTRABAJO Then
                            ' The workplace complement is always the paid amount times 1.015 with
                            ' no reductions. For example, 200.00 paid gives 203.00 and a
                            ' difference of 3.00.
                            Dim ImportePuestoTrabajo As Double = Math.Round(LineaConcepto.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            Dim ImporteCobrado As Double = LineaConcepto.TOTALRETRIBUCIONES
                            ImportePuestoTrabajo = Math.Round(ImporteCobrado * 1.015, 2, MidpointRounding.AwayFromZero)

                            wd.Worksheets(0).Cells("M" & Row.ToString.Trim).Value = ImporteCobrado
                            wd.Worksheets(0).Cells("N" & Row.ToString.Trim).Value = ImportePuestoTrabajo
                            wd.Worksheets(0).Cells("O" & Row.ToString.Trim).Value = ImportePuestoTrabajo - ImporteCobrado

                            TotalPuestoTrabajo = TotalPuestoTrabajo + ImportePuestoTrabajo - ImporteCobrado
                        End If

                        'TRIENIOS ADMINISTRACION
                        If LineaConcepto.IDCONCEPTOGENERAL = uidTRIENIOSADMINISTRACION Then

                            ' Each group's count of administration trienios is multiplied by its
                            ' monthly rate, e.g. 2 in A1 and 1 in C1 give 2 * 44.18 + 27.26 =
                            ' 115.62. Groups with a zero count add nothing.
                            Dim IMPORTETRIENIOADMINISTRACION As Double = 0

                            If Linea.PERSONAS.TRIENIOSADMINISTRACIONA1 <> 0 Then
                                IMPORTETRIENIOADMINISTRACION = Linea.PERSONAS.TRIENIOSADMINISTRACIONA1 * TRIENIOSA1
                            End If
                            If Linea.PERSONAS.TRIENIOSADMINISTRACIONA2 <> 0 Then
                                IMPORTETRIENIOADMINISTRACION += Linea.PERSONAS.TRIENIOSADMINISTRACIONA2 * TRIENIOSA2
                            End If
                            If Linea.PERSONAS.TRIENIOSADMINISTRACIONC1 <> 0 Then
                                IMPORTETRIENIOADMINISTRACION += Linea.PERSONAS.TRIENIOSADMINISTRACIONC1 * TRIENIOSC1
                            End If
                            If Linea.PERSONAS.TRIENIOSADMINISTRACIONC2 <> 0 Then
                                IMPORTETRIENIOADMINISTRACION += Linea.PERSONAS.TRIENIOSADMINISTRACIONC2 * TRIENIOSC2
                            End If
                            If Linea.PERSONAS.TRIENIOSADMINISTRACIONE <> 0 Then
                                IMPORTETRIENIOADMINISTRACION += Linea.PERSONAS.TRIENIOSADMINISTRACIONE * TRIENIOSE
                            End If

                            ' The same reductions as the salary apply; for example, 115.62 with a
                            ' paid-days share of 0.9 gives 104.058, rounded to 104.06.
                            IMPORTETRIENIOADMINISTRACION = Math.Round(IMPORTETRIENIOADMINISTRACION * LineaConcepto.REDUCCIONJORNADA * reduccionLiquidada * dtadeveng2, 2, MidpointRounding.AwayFromZero)

                            If LineaConcepto.TIENEDESGLOSE And Not Linea.NOMINAS.MES = 3 Then
                                IMPORTETRIENIOADMINISTRACION = Math.Round(LineaConcepto.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            wd.Worksheets(0).Cells("P" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("Q" & Row.ToString.Trim).Value = IMPORTETRIENIOADMINISTRACION
                            wd.Worksheets(0).Cells("R" & Row.ToString.Trim).Value = IMPORTETRIENIOADMINISTRACION - LineaConcepto.TOTALRETRIBUCIONES

                            TotalTrieniosAdministracion = TotalTrieniosAdministracion + IMPORTETRIENIOADMINISTRACION - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                        'TRIENIOS PARLAMENTO
                        If LineaConcepto.IDCONCEPTOGENERAL = uidTRIENIOSPARLAMENTO Then

                            ' Counts start from the person's stored parliament trienios. Only the
                            ' count of the line's group is then adjusted for a trienio that falls
                            ' in this month.
                            Dim NumTrieniosA1 As Double = uPersona.TRIENIOSPARLAMENTOA1
                            Dim NumTrieniosA2 As Double = uPersona.TRIENIOSPARLAMENTOA2
                            Dim NumTrieniosC1 As Double = uPersona.TRIENIOSPARLAMENTOC1
                            Dim NumTrieniosC2 As Double = uPersona.TRIENIOSPARLAMENTOC2
                            Dim NumTrieniosE As Double = uPersona.TRIENIOSPARLAMENTOE
                            Dim IMPORTETRIENIOSPARLAMENTO As Double = 0
                            Dim DiasTrienio As Integer = 0
                            Dim ProporcionTrienio As Double = 0

                            ' A completion date inside the fixed window in the code is moved back
                            ' three years and flagged with TrienioRestado = 1. That flag takes one
                            ' trienio off the adjusted group here, and off every non-zero group in
                            ' the extra pay.
                            Dim FechaTrienio = Linea.PERSONAS.FECHACUMPLIMIENTOTRIENIO
                            If FechaTrienio.HasValue Then
                                If FechaTrienio.Value <= StringExtensions.FechaStringADate("20210630", True) And FechaTrienio.Value >= StringExtensions.FechaStringADate("20210101", True) Then
                                    FechaTrienio = FechaTrienio.Value.AddYears(-3)
                                    TrienioRestado = 1
                                Else
                                    TrienioRestado = 0
                                End If

                                ' If the possibly shifted date falls inside this payroll period,
                                ' the new trienio counts for the days from that date to period
                                ' end, e.g. the 21st of a 30-day month gives 10 / 30. A date
                                ' before the period start but within the filtered year counts the
                                ' whole month, and any other date leaves 0.
                                If FechaTrienio >= Linea.NOMINAS.FECHAINICIO And FechaTrienio <= Linea.NOMINAS.FECHAFIN Then
                                    DiasTrienio = CInt(Math.Max(0, Linea.NOMINAS.FECHAFIN.Value.Subtract(FechaTrienio.Value).TotalDays + 1))
                                    ' If the computed day count comes to 0, the whole period is
                                    ' counted instead.
                                    If DiasTrienio = 0 Then
                                        DiasTrienio = CInt(Linea.NOMINAS.FECHAFIN.Value.Subtract(Linea.NOMINAS.FECHAINICIO.Value).TotalDays + 1)
                                    End If
                                    ProporcionTrienio = DiasTrienio / diasmes
                                ElseIf FechaTrienio <= Linea.NOMINAS.FECHAINICIO And FechaTrienio.Value.Year = 2018 Then
                                    DiasTrienio = CInt(Linea.NOMINAS.FECHAFIN.Value.Subtract(Linea.NOMINAS.FECHAINICIO.Value).TotalDays + 1)
                                    ProporcionTrienio = DiasTrienio / diasmes
                                End If
                            End If

                            ' Only a full-month proportion counts as a new trienio for the
                            ' parliament extra pay; a partial month gives 0.
                            If ProporcionTrienio = 1 Then
                                TrienioNuevo = 1
                            Else
                                TrienioNuevo = 0
                            End If

                            Dim uGrupo = Linea.IDGRUPOFUNCIONARIO
                            If LineaConcepto.IDPUESTOTRABAJO <> 0 Then
                                uGrupo = (From x In uEntidad.PUESTOSTRABAJO Where x.IDPUESTOSTRABAJO = LineaConcepto.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                            End If

                            Dim uCategoria As String = uListaENUMERACIONES.First(Function(x) x.IDENUMERACION = uGrupo).DESCRIPCION.Trim

                            ' For example, A1 with 3 stored trienios and an unshifted date on the
                            ' 21st of a 30-day month gives 3 + 10/30 = 3.3333, times 80.38 =
                            ' 267.93 before reductions. A group outside A1 to E leaves all counts
                            ' as stored.
                            Select Case Trim(uCategoria)
                                Case "A1"
                                    NumTrieniosA1 = NumTrieniosA1 - TrienioRestado + ProporcionTrienio
                                Case "A2"
                                    NumTrieniosA2 = NumTrieniosA2 - TrienioRestado + ProporcionTrienio
                                Case "C1"
                                    NumTrieniosC1 = NumTrieniosC1 - TrienioRestado + ProporcionTrienio
                                Case "C2"
                                    NumTrieniosC2 = NumTrieniosC2 - TrienioRestado + ProporcionTrienio
                                Case "E"
                                    NumTrieniosE = NumTrieniosE - TrienioRestado + ProporcionTrienio
                            End Select

                            ' All five groups are priced, so trienios stored under other groups
                            ' still count at their own rates.
                            IMPORTETRIENIOSPARLAMENTO = NumTrieniosA1 * TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_A1 + NumTrieniosA2 * TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_A12 + NumTrieniosC1 * TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_C1 + NumTrieniosC2 * TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_C2 + NumTrieniosE * TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_E
                            IMPORTETRIENIOSPARLAMENTO = Math.Round(IMPORTETRIENIOSPARLAMENTO * LineaConcepto.REDUCCIONJORNADA * reduccionLiquidada * dtadeveng2, 2, MidpointRounding.AwayFromZero)

                            wd.Worksheets(0).Cells("S" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("T" & Row.ToString.Trim).Value = IMPORTETRIENIOSPARLAMENTO
                            wd.Worksheets(0).Cells("U" & Row.ToString.Trim).Value = IMPORTETRIENIOSPARLAMENTO - LineaConcepto.TOTALRETRIBUCIONES

                            TotalTrieniosParlamento = TotalTrieniosParlamento + IMPORTETRIENIOSPARLAMENTO - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                        'SUELDO EXTRA
                        If LineaConcepto.IDCONCEPTOGENERAL = uidSUELDOEXTRA Then
                            Dim uGrupo = Linea.IDGRUPOFUNCIONARIO

                            If LineaConcepto.IDPUESTOTRABAJO <> 0 Then
                                uGrupo = (From x In uEntidad.PUESTOSTRABAJO Where x.IDPUESTOSTRABAJO = LineaConcepto.IDPUESTOTRABAJO).First.IDGRUPOFUNCIONARIO
                            End If

                            Dim uCategoria As String = uListaENUMERACIONES.First(Function(x) x.IDENUMERACION = uGrupo).DESCRIPCION.Trim

                            ' The post type's extra-pay amount, rounded to cents, serves both as
                            ' the ratio's denominator and as the fallback amount for unlisted
                            ' categories.
                            Dim ImporteSueldoExtra As Double = CDbl(Math.Round(uTipoPersonalFuncionario.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = uidSUELDOEXTRA).IMPORTE.GetValueOrDefault, 2, MidpointRounding.AwayFromZero))

                            ' Ratio of paid to template extra pay, e.g. 354.31 paid of 708.62
                            ' gives 0.5. It scales this concept and every later extra concept for
                            ' the person until another SUELDO EXTRA line replaces it. With a
                            ' template amount of 0, the Double division yields Infinity or NaN
                            ' rather than throwing.
                            ProporcionExtra = LineaConcepto.TOTALRETRIBUCIONES / ImporteSueldoExtra

                            Select Case uCategoria.Trim
                                Case "A1"
                                    ImporteSueldoExtra = 708.61
                                Case "A2"
                                    ImporteSueldoExtra = 724.16
                                Case "C1"
                                    ImporteSueldoExtra = 644.35
                                Case "C2"
                                    ImporteSueldoExtra = 614.82
                                Case "I"
                                    ImporteSueldoExtra = 708.61
                                Case "II"
                                    ImporteSueldoExtra = 724.16
                                Case "III"
                                    ImporteSueldoExtra = 644.35
                                Case "IV"
                                    ImporteSueldoExtra = 614.82
                            End Select

                            ' Only the part-time factor and ProporcionExtra apply to extra pay;
                            ' for example, 724.16 * 1 * 0.5 = 362.08.
                            ImporteSueldoExtra = Math.Round(ImporteSueldoExtra * LineaConcepto.REDUCCIONJORNADA * ProporcionExtra, 2, MidpointRounding.AwayFromZero)

                            If LineaConcepto.TIENEDESGLOSE And Not Linea.NOMINAS.MES = 3 Then
                                ImporteSueldoExtra = Math.Round(LineaConcepto.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            wd.Worksheets(0).Cells("V" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("W" & Row.ToString.Trim).Value = ImporteSueldoExtra
                            wd.Worksheets(0).Cells("X" & Row.ToString.Trim).Value = ImporteSueldoExtra - LineaConcepto.TOTALRETRIBUCIONES

                            TotalSueldoExtra = TotalSueldoExtra + ImporteSueldoExtra - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                        'COMPLEMENTO CATEGORIA EXTRA
                        If LineaConcepto.IDCONCEPTOGENERAL = uidCOMPLEMENTOCATEGORIAEXTRA Then
                            ' Unlike the monthly category complement, the post type's level is not
                            ' considered here. Only the person's level is used, raised by a higher
                            ' level on the line's post.
                            Dim uCategoria As String = Linea.PERSONAS.NIVEL

                            'BUSCAR LA CATEGORIA ADECUADA
                            If LineaConcepto.IDPUESTOTRABAJO <> 0 Then
                                Dim uPuesto = (From x In uEntidad.PUESTOSTRABAJO Where x.IDPUESTOSTRABAJO = LineaConcepto.IDPUESTOTRABAJO).First
                                'BUSCAR EL MAXIMO 
                                If uPuesto.NIVEL > uCategoria Then
                                    uCategoria = uPuesto.NIVEL
                                End If
                            End If

                            Dim ImportePuestoTrabajo As Double = CDbl(Math.Round(uTipoPersonalFuncionario.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = uidCOMPLEMENTOCATEGORIAEXTRA).IMPORTE.GetValueOrDefault, 2, MidpointRounding.AwayFromZero))

                            Select Case uCategoria
                                Case "14"
                                    ImportePuestoTrabajo = Math.Round(311.16 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "15"
                                    ImportePuestoTrabajo = Math.Round(334.03 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "16"
                                    ImportePuestoTrabajo = Math.Round(356.97 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "18"
                                    ImportePuestoTrabajo = Math.Round(402.73 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "20"
                                    ImportePuestoTrabajo = Math.Round(448.55 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "22"
                                    ImportePuestoTrabajo = Math.Round(520.09 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "24"
                                    ImportePuestoTrabajo = Math.Round(594.64 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "26"
                                    ImportePuestoTrabajo = Math.Round(712.25 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "27"
                                    ImportePuestoTrabajo = Math.Round(811.85 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "28"
                                    ImportePuestoTrabajo = Math.Round(849.14 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "29"
                                    ImportePuestoTrabajo = Math.Round(886.4 * 1.015, 2, MidpointRounding.AwayFromZero)
                                Case "30"
                                    ImportePuestoTrabajo = Math.Round(988.23 * 1.015, 2, MidpointRounding.AwayFromZero)
                            End Select

                            ' Extra-pay scaling applies here: part-time factor and
                            ' ProporcionExtra, without the paid-days share or the days-worked
                            ' factor.
                            ImportePuestoTrabajo = Math.Round(ImportePuestoTrabajo * LineaConcepto.REDUCCIONJORNADA * ProporcionExtra, 2, MidpointRounding.AwayFromZero)

                            If LineaConcepto.TIENEDESGLOSE And Not Linea.NOMINAS.MES = 3 Then
                                ImportePuestoTrabajo = Math.Round(LineaConcepto.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            wd.Worksheets(0).Cells("Y" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("Z" & Row.ToString.Trim).Value = ImportePuestoTrabajo
                            wd.Worksheets(0).Cells("AA" & Row.ToString.Trim).Value = ImportePuestoTrabajo - LineaConcepto.TOTALRETRIBUCIONES

                            TotalCategoriaExtra = TotalCategoriaExtra + ImportePuestoTrabajo - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                        'COMPLEMENTO PUESTO DE TRABAJO EXTRA
                        If LineaConcepto.IDCONCEPTOGENERAL = uidCOMPLEMENTOPUESTOTRABAJOEXTRA Then
                            ' The post type's extra-pay workplace amount times 1.015, then the
                            ' part-time factor and ProporcionExtra. For example, 300 gives 304.50,
                            ' and with a ratio of 0.5 gives 152.25.
                            Dim ImportePuestoTrabajo As Double = Math.Round(uTipoPersonalFuncionario.CONCEPTOSTIPOSPUESTOSTRABAJO.First(Function(x) x.IDCONCEPTOGENERAL = uidCOMPLEMENTOPUESTOTRABAJOEXTRA).IMPORTE.GetValueOrDefault * 1.015, 2, MidpointRounding.AwayFromZero)

                            ImportePuestoTrabajo = Math.Round(ImportePuestoTrabajo * LineaConcepto.REDUCCIONJORNADA * ProporcionExtra, 2, MidpointRounding.AwayFromZero)

                            If LineaConcepto.TIENEDESGLOSE And Not Linea.NOMINAS.MES = 3 Then
                                ImportePuestoTrabajo = Math.Round(LineaConcepto.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            Dim Tmp As Double = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("AB" & Row.ToString.Trim).Value = Tmp
                            wd.Worksheets(0).Cells("AC" & Row.ToString.Trim).Value = ImportePuestoTrabajo
                            wd.Worksheets(0).Cells("AD" & Row.ToString.Trim).Value = ImportePuestoTrabajo - Tmp

                            TotalPuestoTrabajoExtra = TotalPuestoTrabajoExtra + ImportePuestoTrabajo - Tmp

                        End If

                        'TRIENIOS ADMINISTRACION EXTRA
                        If LineaConcepto.IDCONCEPTOGENERAL = uidTRIENIOSADMINISTRACIONEXTRA Then

                            Dim IMPORTETRIENIOADMINISTRACIONPAGAEXTRA As Double = 0

                            ' An amount stored on the person replaces the per-group calculation
                            ' and is scaled by 1.015; the round trip through CStr and Double.Parse
                            ' uses the current culture both ways. Without a stored amount, each
                            ' group's count uses the extra-pay rates, e.g. 2 in A1 give 2 * 27.26
                            ' = 54.52.
                            If Linea.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA = 0 Then

                                If Linea.PERSONAS.TRIENIOSADMINISTRACIONA1 <> 0 Then
                                    IMPORTETRIENIOADMINISTRACIONPAGAEXTRA += Linea.PERSONAS.TRIENIOSADMINISTRACIONA1 * MENSUALIDADESSINTRIENIOS_A1
                                End If
                                If Linea.PERSONAS.TRIENIOSADMINISTRACIONA2 <> 0 Then
                                    IMPORTETRIENIOADMINISTRACIONPAGAEXTRA += Linea.PERSONAS.TRIENIOSADMINISTRACIONA2 * MENSUALIDADESSINTRIENIOS_A2
                                End If
                                If Linea.PERSONAS.TRIENIOSADMINISTRACIONC1 <> 0 Then
                                    IMPORTETRIENIOADMINISTRACIONPAGAEXTRA += Linea.PERSONAS.TRIENIOSADMINISTRACIONC1 * MENSUALIDADESSINTRIENIOS_C1
                                End If
                                If Linea.PERSONAS.TRIENIOSADMINISTRACIONC2 <> 0 Then
                                    IMPORTETRIENIOADMINISTRACIONPAGAEXTRA += Linea.PERSONAS.TRIENIOSADMINISTRACIONC2 * MENSUALIDADESSINTRIENIOS_C2
                                End If
                                If Linea.PERSONAS.TRIENIOSADMINISTRACIONE <> 0 Then
                                    IMPORTETRIENIOADMINISTRACIONPAGAEXTRA += Linea.PERSONAS.TRIENIOSADMINISTRACIONE * MENSUALIDADESSINTRIENIOS_E
                                End If
                            Else
                                IMPORTETRIENIOADMINISTRACIONPAGAEXTRA = Math.Round(Double.Parse(CStr(Linea.PERSONAS.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA)) * 1.015, 2, MidpointRounding.AwayFromZero)

                            End If
                            ' Both branches are scaled by the part-time factor and
                            ' ProporcionExtra, e.g. 54.52 * 0.5 = 27.26.
                            IMPORTETRIENIOADMINISTRACIONPAGAEXTRA = Math.Round(IMPORTETRIENIOADMINISTRACIONPAGAEXTRA * LineaConcepto.REDUCCIONJORNADA * ProporcionExtra, 2, MidpointRounding.AwayFromZero)

                            If LineaConcepto.TIENEDESGLOSE And Not Linea.NOMINAS.MES = 3 Then
                                IMPORTETRIENIOADMINISTRACIONPAGAEXTRA = Math.Round(LineaConcepto.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            wd.Worksheets(0).Cells("AE" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("AF" & Row.ToString.Trim).Value = IMPORTETRIENIOADMINISTRACIONPAGAEXTRA
                            wd.Worksheets(0).Cells("AG" & Row.ToString.Trim).Value = IMPORTETRIENIOADMINISTRACIONPAGAEXTRA - LineaConcepto.TOTALRETRIBUCIONES

                            TotalTrieniosAdministracionExtra = TotalTrieniosAdministracionExtra + IMPORTETRIENIOADMINISTRACIONPAGAEXTRA - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                        'TRIENIOS PARLAMENTO EXTRA
                        If LineaConcepto.IDCONCEPTOGENERAL = uidTRIENIOSPARLAMENTOEXTRA Then

                            ' Every non-zero group count is shifted by this month's TrienioNuevo -
                            ' TrienioRestado. For example, A1 3 and C1 1 with a new trienio give 4
                            ' * 49.6 + 2 * 45.07 = 288.54. Unlike the other concepts, there is no
                            ' breakdown override here.
                            Dim IMPORTETRIENIOPARLAMENTOPAGAEXTRA As Double = 0
                            If Linea.PERSONAS.TRIENIOSPARLAMENTOA1 <> 0 Then
                                IMPORTETRIENIOPARLAMENTOPAGAEXTRA += (Linea.PERSONAS.TRIENIOSPARLAMENTOA1 + TrienioNuevo - TrienioRestado) * TRIENIOSPROTOCOLOA1
                            End If
                            If Linea.PERSONAS.TRIENIOSPARLAMENTOA2 <> 0 Then
                                IMPORTETRIENIOPARLAMENTOPAGAEXTRA += (Linea.PERSONAS.TRIENIOSPARLAMENTOA2 + TrienioNuevo - TrienioRestado) * TRIENIOSPROTOCOLOA2
                            End If
                            If Linea.PERSONAS.TRIENIOSPARLAMENTOC1 <> 0 Then
                                IMPORTETRIENIOPARLAMENTOPAGAEXTRA += (Linea.PERSONAS.TRIENIOSPARLAMENTOC1 + TrienioNuevo - TrienioRestado) * TRIENIOSPROTOCOLOC1
                            End If
                            If Linea.PERSONAS.TRIENIOSPARLAMENTOC2 <> 0 Then
                                IMPORTETRIENIOPARLAMENTOPAGAEXTRA += (Linea.PERSONAS.TRIENIOSPARLAMENTOC2 + TrienioNuevo - TrienioRestado) * TRIENIOSPROTOCOLOC2
                            End If
                            If Linea.PERSONAS.TRIENIOSPARLAMENTOE <> 0 Then
                                IMPORTETRIENIOPARLAMENTOPAGAEXTRA += (Linea.PERSONAS.TRIENIOSPARLAMENTOE + TrienioNuevo - TrienioRestado) * TRIENIOSPROTOCOLOE
                            End If

                            IMPORTETRIENIOPARLAMENTOPAGAEXTRA = Math.Round(IMPORTETRIENIOPARLAMENTOPAGAEXTRA * LineaConcepto.REDUCCIONJORNADA * ProporcionExtra, 2, MidpointRounding.AwayFromZero)

                            wd.Worksheets(0).Cells("AH" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("AI" & Row.ToString.Trim).Value = IMPORTETRIENIOPARLAMENTOPAGAEXTRA
                            wd.Worksheets(0).Cells("AJ" & Row.ToString.Trim).Value = IMPORTETRIENIOPARLAMENTOPAGAEXTRA - LineaConcepto.TOTALRETRIBUCIONES

                            TotalTrieniosParlamentoExtra = TotalTrieniosParlamentoExtra + IMPORTETRIENIOPARLAMENTOPAGAEXTRA - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                        'COMPLEMENTO ANTIGUEDAD
                        If LineaConcepto.IDCONCEPTOGENERAL = uidCOMPLEMENTOANTIGUEDAD Then

                            Dim ImportePuestoTRienio As Double = 0.0
                            Dim ImportePuestoTrabajo2 As Double = 0.0
                            Dim ReduccionImporte As Double = 0.0

                            ' These are the person's DIFFERENCIATRIENIOS rows that belong to this
                            ' payroll; each prices a trienio difference between two groups.
                            Dim TmpAcumTrienios = Linea.PERSONAS.DIFERENCIATRIENIOS.Where(Function(x) x.NOMINAS.IDNOMINAS = Linea.NOMINAS.IDNOMINAS).ToList

                            ' The two rates are not reset per record. A record with an unmatched
                            ' code, or with a TIPO other than "A" or "P", therefore reuses the
                            ' previous record's rates.
                            For Each RegTrienio In TmpAcumTrienios

                                If RegTrienio.TIPO = "A" Then

                                    ' DESCRIPCION is read positionally. Characters 1–2, trimmed,
                                    ' pick the first rate and characters 4–5, trimmed, pick the
                                    ' second. A description shorter than 5 characters throws
                                    ' and aborts the whole report. TIPO "A" uses the monthly
                                    ' administration rates and "P" the monthly parliament
                                    ' rates.
                                    Select Case RegTrienio.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            ImportePuestoTRienio = TRIENIOSA1
                                        Case "A2"
                                            ImportePuestoTRienio = TRIENIOSA2
                                        Case "C1"
                                            ImportePuestoTRienio = TRIENIOSC1
                                        Case "C2"
                                            ImportePuestoTRienio = TRIENIOSC2
                                        Case "E"
                                            ImportePuestoTRienio = TRIENIOSE
                                    End Select

                                    Select Case RegTrienio.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            ImportePuestoTrabajo2 = TRIENIOSA1
                                        Case "A2"
                                            ImportePuestoTrabajo2 = TRIENIOSA2
                                        Case "C1"
                                            ImportePuestoTrabajo2 = TRIENIOSC1
                                        Case "C2"
                                            ImportePuestoTrabajo2 = TRIENIOSC2
                                        Case "E"
                                            ImportePuestoTrabajo2 = TRIENIOSE
                                    End Select
                                End If

                                If RegTrienio.TIPO = "P" Then

                                    Select Case RegTrienio.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            ImportePuestoTRienio = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_A1
                                        Case "A2"
                                            ImportePuestoTRienio = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_A12
                                        Case "C1"
                                            ImportePuestoTRienio = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_C1
                                        Case "C2"
                                            ImportePuestoTRienio = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_C2
                                        Case "E"
                                            ImportePuestoTRienio = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_E
                                    End Select

                                    Select Case RegTrienio.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            ImportePuestoTrabajo2 = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_A1
                                        Case "A2"
                                            ImportePuestoTrabajo2 = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_A12
                                        Case "C1"
                                            ImportePuestoTrabajo2 = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_C1
                                        Case "C2"
                                            ImportePuestoTrabajo2 = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_C2
                                        Case "E"
                                            ImportePuestoTrabajo2 = TOTALHORASTRIENIOSTOTALUNTIL6CATORCE_E
                                    End Select

                                End If

                                ' Each record adds (first rate - second rate) * NUMEROTRIENIOS,
                                ' rounded with the default to-even mode. For example, "A2 A1" of
                                ' type A with 2 trienios gives (36.02 - 44.18) * 2 = -16.32. A
                                ' null NUMEROTRIENIOS throws.
                                ReduccionImporte += Math.Round((ImportePuestoTRienio - ImportePuestoTrabajo2) * RegTrienio.NUMEROTRIENIOS.Value, 2)

                            Next

                            'TOTAL MES
                            ReduccionImporte = Math.Round(ReduccionImporte * LineaConcepto.REDUCCIONJORNADA * reduccionLiquidada, 2, MidpointRounding.AwayFromZero)

                            ' Before this line, the month total was scaled by the part-time factor
                            ' and the paid-days share only. A breakdown outside month 3 replaces
                            ' it with the paid amount times 1.015.
                            If LineaConcepto.TIENEDESGLOSE And Not Linea.NOMINAS.MES = 3 Then
                                ReduccionImporte = Math.Round(LineaConcepto.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            wd.Worksheets(0).Cells("AK" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("AL" & Row.ToString.Trim).Value = ReduccionImporte
                            wd.Worksheets(0).Cells("AM" & Row.ToString.Trim).Value = ReduccionImporte - LineaConcepto.TOTALRETRIBUCIONES

                            TotalAntiguedad = TotalAntiguedad + ReduccionImporte - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                        'COMPLEMENTO ANTIGUEDAD EXTRA
                        If LineaConcepto.IDCONCEPTOGENERAL = uidCOMPLEMENTOANTIGUEDADEXTRA Then

                            Dim ImportePuestoTRienio As Double = 0.0
                            Dim ImportePuestoTrabajo As Double = 0.0
                            Dim ReduccionImporte As Double = 0.0

                            ' The same records are priced with the extra-pay rate sets:
                            ' MENSUALIDADESSINTRIENIOS for "A" and TRIENIOSPROTOCOLO for "P". The
                            ' sum is then scaled by ProporcionExtra instead of the paid-days
                            ' share.
                            Dim TmpTrienil = Linea.PERSONAS.DIFERENCIATRIENIOS.Where(Function(x) x.NOMINAS.IDNOMINAS = Linea.NOMINAS.IDNOMINAS).ToList

                            For Each RegTrienio In TmpTrienil

                                If RegTrienio.TIPO = "A" Then

                                    'BUSCAR CATEGORIA
                                    Select Case RegTrienio.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            ImportePuestoTRienio = MENSUALIDADESSINTRIENIOS_A1
                                        Case "A2"
                                            ImportePuestoTRienio = MENSUALIDADESSINTRIENIOS_A2
                                        Case "C1"
                                            ImportePuestoTRienio = MENSUALIDADESSINTRIENIOS_C1
                                        Case "C2"
                                            ImportePuestoTRienio = MENSUALIDADESSINTRIENIOS_C2
                                        Case "E"
                                            ImportePuestoTRienio = MENSUALIDADESSINTRIENIOS_E
                                    End Select

                                    Select Case RegTrienio.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            ImportePuestoTrabajo = MENSUALIDADESSINTRIENIOS_A1
                                        Case "A2"
                                            ImportePuestoTrabajo = MENSUALIDADESSINTRIENIOS_A2
                                        Case "C1"
                                            ImportePuestoTrabajo = MENSUALIDADESSINTRIENIOS_C1
                                        Case "C2"
                                            ImportePuestoTrabajo = MENSUALIDADESSINTRIENIOS_C2
                                        Case "E"
                                            ImportePuestoTrabajo = MENSUALIDADESSINTRIENIOS_E
                                    End Select
                                End If

                                If RegTrienio.TIPO = "P" Then

                                    'BUSCAR CATEGORIA
                                    Select Case RegTrienio.DESCRIPCION.Substring(0, 2).Trim
                                        Case "A1"
                                            ImportePuestoTRienio = TRIENIOSPROTOCOLOA1
                                        Case "A2"
                                            ImportePuestoTRienio = TRIENIOSPROTOCOLOA2
                                        Case "C1"
                                            ImportePuestoTRienio = TRIENIOSPROTOCOLOC1
                                        Case "C2"
                                            ImportePuestoTRienio = TRIENIOSPROTOCOLOC2
                                        Case "E"
                                            ImportePuestoTRienio = TRIENIOSPROTOCOLOE
                                    End Select

                                    Select Case RegTrienio.DESCRIPCION.Substring(3, 2).Trim
                                        Case "A1"
                                            ImportePuestoTrabajo = TRIENIOSPROTOCOLOA1
                                        Case "A2"
                                            ImportePuestoTrabajo = TRIENIOSPROTOCOLOA2
                                        Case "C1"
                                            ImportePuestoTrabajo = TRIENIOSPROTOCOLOC1
                                        Case "C2"
                                            ImportePuestoTrabajo = TRIENIOSPROTOCOLOC2
                                        Case "E"
                                            ImportePuestoTrabajo = TRIENIOSPROTOCOLOE
                                    End Select

                                End If

                                ' For example, "C1 C2" of type P with 1 trienio adds 45.07 - 43.01
                                ' = 2.06.
                                ReduccionImporte += Math.Round((ImportePuestoTRienio - ImportePuestoTrabajo) * RegTrienio.NUMEROTRIENIOS.Value, 2)

                            Next

                            'TOTAL MES
                            ReduccionImporte = Math.Round(ReduccionImporte * LineaConcepto.REDUCCIONJORNADA * ProporcionExtra, 2, MidpointRounding.AwayFromZero)

                            If LineaConcepto.TIENEDESGLOSE And Not Linea.NOMINAS.MES = 3 Then
                                ReduccionImporte = Math.Round(LineaConcepto.TOTALRETRIBUCIONES * 1.015, 2, MidpointRounding.AwayFromZero)
                            End If

                            wd.Worksheets(0).Cells("AN" & Row.ToString.Trim).Value = LineaConcepto.TOTALRETRIBUCIONES
                            wd.Worksheets(0).Cells("AO" & Row.ToString.Trim).Value = ReduccionImporte
                            wd.Worksheets(0).Cells("AP" & Row.ToString.Trim).Value = ReduccionImporte - LineaConcepto.TOTALRETRIBUCIONES

                            TotalAntiguedadExtra = TotalAntiguedadExtra + ReduccionImporte - LineaConcepto.TOTALRETRIBUCIONES

                        End If

                    Next

                Next


                ' After the last month, the TOTAL row takes the next counter value, so 12 months
                ' give 13.
                Row += 1
                Contador += 1
                wd.Worksheets(0).Cells("AQ" & Row.ToString.Trim).Value = Contador


                wd.Worksheets(0).Cells("A" & Row.ToString.Trim).Value = uPersona.TIPOPERSONALDESCRIPCION
                wd.Worksheets(0).Cells("B" & Row.ToString.Trim).Value = "TOTAL"
                wd.Worksheets(0).Cells("C" & Row.ToString.Trim).Value = uPersona.NIF
                wd.Worksheets(0).Cells("D" & Row.ToString.Trim).Value = uPersona.APELLIDOSNOMBRE
                ' The group and level here come from the person, not the payroll. Integer.Parse on
                ' a non-numeric or empty NIVEL throws and ends the report.
                wd.Worksheets(0).Cells("E" & Row.ToString.Trim).Value = (From x In uEntidad.ENUMERACIONES Where x.IDENUMERACION = uPersona.IDGRUPOFUNCIONARIO).First.DESCRIPCION

                wd.Worksheets(0).Cells("F" & Row.ToString.Trim).Value = Integer.Parse(uPersona.NIVEL)
                ' Paid and recomputed columns are blanked on the total row, so only the summed
                ' differences show.
                wd.Worksheets(0).Cells("G" & Row.ToString.Trim).Value = ""

                wd.Worksheets(0).Cells("H" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("I" & Row.ToString.Trim).Value = TotalSueldo

                wd.Worksheets(0).Cells("J" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("K" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("L" & Row.ToString.Trim).Value = TotalCategoria

                wd.Worksheets(0).Cells("M" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("N" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("O" & Row.ToString.Trim).Value = TotalPuestoTrabajo

                wd.Worksheets(0).Cells("P" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("Q" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("R" & Row.ToString.Trim).Value = TotalTrieniosAdministracion

                wd.Worksheets(0).Cells("S" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("T" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("U" & Row.ToString.Trim).Value = TotalTrieniosParlamento

                wd.Worksheets(0).Cells("V" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("W" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("X" & Row.ToString.Trim).Value = TotalSueldoExtra

                wd.Worksheets(0).Cells("Y" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("Z" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AA" & Row.ToString.Trim).Value = TotalCategoriaExtra

                wd.Worksheets(0).Cells("AB" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AC" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AD" & Row.ToString.Trim).Value = TotalPuestoTrabajoExtra

                wd.Worksheets(0).Cells("AE" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AF" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AG" & Row.ToString.Trim).Value = TotalTrieniosAdministracionExtra

                wd.Worksheets(0).Cells("AH" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AI" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AJ" & Row.ToString.Trim).Value = TotalTrieniosParlamentoExtra

                wd.Worksheets(0).Cells("AK" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AL" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AM" & Row.ToString.Trim).Value = TotalAntiguedad

                wd.Worksheets(0).Cells("AN" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AO" & Row.ToString.Trim).Value = ""
                wd.Worksheets(0).Cells("AP" & Row.ToString.Trim).Value = TotalAntiguedadExtra

                ' ARGB with full alpha, red and green at 255 and blue at 0 gives yellow, which is
                ' applied across A to AQ to mark the total row.
                backgroundcolor = System.Drawing.Color.FromArgb(255, 255, 255, 0)

                wd.Worksheets(0).Range("A" & Row.ToString.Trim & ":AQ" & Row.ToString.Trim).Fill.BackgroundColor = backgroundcolor

            Next

            ' SaveDocument returns the workbook bytes, and WriteAllBytes replaces any existing
            ' file. A missing folder, or a file held open elsewhere, throws into the Catch.
            File.WriteAllBytes("c:\tmp\ATRASOSLABORALES2018.xls", wd.SaveDocument(DocumentFormat.Xls))

            System.Windows.Forms.MessageBox.Show("Documento generado  'c:\tmp\ATRASOSLABORALES2018.xls'")
            End Using
        Catch ex As Exception
            ' A failure at any step is reported only with its message and stack trace. No partial
            ' file is saved, because the write is the last step.
            System.Windows.MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try


    End Sub
End Class
