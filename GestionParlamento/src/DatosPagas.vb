' Builds the extra-pay data workbook for the period finicio to ffin. It loads the DATPAGAS
' template stored in PLANTILLAS and writes person blocks into the worksheets at indexes 1 to 8 of
' the zero-based Worksheets collection, so the sheet at index 0 stays as loaded. GeneraLibro first
' gathers its sources: post changes from CambiosPuesto.CambioPuesto, reduction, leave and
' maternity data from ucListadoMatRedPer.ObtieneMaternidades, and direct queries on PERSONAS,
' ASISTENCIAS and HUELGAS. It then fills each sheet with its own row counter, so no sheet's layout
' depends on another's. Some day counts are written as values computed here and others as cell
' formulas that use Spanish function names with semicolon separators. Peralta and Perbaja are
' standalone date-range queries over PERSONAS.
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Editors
Imports Color = System.Drawing.Color

''' <summary>
''' The extra-pay data workbook of ucCalculoparapagas.Calcular_ItemClick and its Peralta/Perbaja, moved here unchanged
''' (the screen's dates as finicio/ffin; the post changes read from CambiosPuesto.CambioPuesto, the code the screen's
''' ucLisPerCamPues.CambioPuesto calls), so that it runs where WPF is absent; the screen saves and opens the workbook.
''' </summary>
Public Module DatosPagas

    ''' <summary>The DATPAGAS workbook filled for finicio-ffin: sheets 1 to 8 (post changes, reductions, unpaid leave, maternity, joiners, leavers, unjustified sickness, strikes).</summary>
    Public Function GeneraLibro(bd As parlamentoEntities, finicio As Date, ffin As Date) As Workbook
        ' Days in the period, counting both ends: 1 to 31 March gives 30 + 1 = 31. This is the
        ' divisor in the daily-amount formula of sheet 1.
        Dim Dias_mes As Double
        Dias_mes = (ffin.Subtract(finicio).TotalDays) + 1

        Dim arraymatred As List(Of PersonaMatRedPer)
        ' One PersonaMatRedPer per person, carrying the reductions, unpaid leaves and maternities
        ' that feed sheets 2 to 4.
        arraymatred = ucListadoMatRedPer.ObtieneMaternidades(finicio, ffin, bd)

        Dim ArrayPuestos As List(Of PUESTOSTRABAJO)

        ' Post-change rows for the period, one per post interval. Each row carries its PERSONAS
        ' and TIPOSPUESTOSTRABAJO navigation data, which is read below.
        ArrayPuestos = CambiosPuesto.CambioPuesto(finicio, ffin, bd, "PERSONAL")


        Dim lista_alta = Peralta(finicio, ffin, bd)
        Dim lista_baja = Perbaja(finicio, ffin, bd)

        ' Ids of the five person types used as filters throughout. First throws if any of these
        ' codes is missing from ENUMERACIONES, so the whole workbook fails rather than being built
        ' with a missing filter. The TIPONOM.N id is also matched against the payroll type in the
        ' salary lookup below.
        Dim mp_Abierta_indefinida = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPONOM.N").IDENUMERACION
        Dim mp_Eventual = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.EVENTUAL").IDENUMERACION
        Dim mp_Funcionario = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
        Dim mp_Laboral = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.LABORAL").IDENUMERACION
        Dim mp_Interino = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.INTERINO").IDENUMERACION

        ' Keeps only posts of persons whose type is one of the five ids above. Any other type
        ' never reaches sheet 1.
        ArrayPuestos = ArrayPuestos.Where(Function(l) l.PERSONAS.IDTIPO = mp_Abierta_indefinida Or l.PERSONAS.IDTIPO = mp_Eventual Or l.PERSONAS.IDTIPO = mp_Funcionario Or l.PERSONAS.IDTIPO = mp_Laboral Or l.PERSONAS.IDTIPO = mp_Interino).ToList

        Dim workbook As New Workbook()
        Dim format1 As String = "#,##0.00 ""€"""
        ' ARGB fill colours for the day and total cells. Each sheet below applies its own colour
        ' to its day cells.
        Dim color1 As Color = color.FromArgb(255, 255, 0, 0)
        Dim color_Perece As Color = color.FromArgb(255, 146, 208, 80)
        Dim color_Perece_Maternidad As Color = color.FromArgb(255, 255, 255, 0)
        Dim color_Perece_Rpro As Color = color.FromArgb(255, 0, 176, 80)
        Dim color_Perece_Reduc As Color = color.FromArgb(255, 255, 192, 0)
        Dim color_Perp_Alta As Color = color.FromArgb(255, 0, 176, 240)
        Dim color_Perp_Baja As Color = color.FromArgb(255, 209, 177, 233)
        Dim color_Total_Maternidad As Color = color.FromArgb(255, 255, 242, 204)
        Dim color_Total_Reduc As Color = color.FromArgb(255, 198, 224, 180)
        Dim color_Siempre_a_Descontar As Color = color.FromArgb(255, 244, 176, 132)
        Dim color_Cabeceras As Color = color.FromArgb(255, 192, 192, 192)
        Dim color_Cabeceras_Totales As Color = color.FromArgb(255, 231, 230, 230)
        Dim color_Huelga As Color = color.FromArgb(255, 192, 80, 77)

        'Cargar las fuentes de datos
        workbook.LoadDocument(bd.PLANTILLAS.First(Function(x) x.CODIGO = "DATPAGAS").FICHEROS.FICHERO, DocumentFormat.Xls)


        Dim Linea_Pues = 14
        Dim i As Integer
        Dim Totales_pue As Double
        Dim Cont_puestos As Integer

        Linea_Pues = Linea_Pues + 1

        Linea_Pues = Linea_Pues + 1

        Linea_Pues = Linea_Pues + 1


        If ArrayPuestos IsNot Nothing Then
            i = 4
            ' Rows are grouped by person, so each person gets one block on sheet 1, and blocks are
            ' ordered by the name of the group's first row. Layout from row 4: a bold header row
            ' with NIF and name, a titles row, one row per post, and a total row. Example with two
            ' posts: header 4, titles 5, posts 6 and 7, total 8, and the next person starts at 10.
            For Each linea In (From l In ArrayPuestos Order By l.IDPERSONA & l.FECHAINICIO Group By pi = l.IDPERSONA Into lineasagrupadas = Group, Count() Order By pi).OrderBy(Function(x) x.lineasagrupadas(0).PERSONAS.APELLIDOSNOMBRE)

                'Formato de cabecera
                workbook.Worksheets(1).Range("B" & i.ToString & ":" & "I" & i.ToString).Font.Bold = True
                workbook.Worksheets(1).Cells("B" & i.ToString).Value = linea.lineasagrupadas(0).PERSONAS.NIF
                workbook.Worksheets(1).Cells("C" & i.ToString).Value = linea.lineasagrupadas(0).PERSONAS.APELLIDOSNOMBRE

                'Formato de titulares
                i = i + 1

                'Formato fecha de Inicio
                workbook.Worksheets(1).Cells("D" & i.ToString).Value = "FECHA INICIO"

                'Formato fecha de Fin
                workbook.Worksheets(1).Cells("E" & i.ToString).Value = "FECHA FIN"

                'Formato fecha de Inicio
                workbook.Worksheets(1).Cells("F" & i.ToString).Value = "FECHA INICIO"

                'Formato fecha de Fin
                workbook.Worksheets(1).Cells("G" & i.ToString).Value = "FECHA FIN"

                'Formato de dias puestos
                workbook.Worksheets(1).Cells("H" & i.ToString).Value = "DIAS PUESTO "

                ' Per-person accumulators. Cont_puestos is later used to find the first post row
                ' for the SUMA range.
                Totales_pue = 0
                Cont_puestos = 0

                ' A person's posts are written in start-date order.
                For Each linea_hija In linea.lineasagrupadas.OrderBy(Function(x) x.FECHAINICIO).ToList

                    Dim Año As Integer = 0
                    Dim mes As Integer = 0
                    Dim ini = linea_hija.FECHAINICIO
                    Dim fi = linea_hija.FECHAFIN

                    ' Monthly salary shown in column J. It stays 0 unless the March search below
                    ' finds a payroll.
                    Dim Total_puesto_sal As Double = 0


                    Cont_puestos = Cont_puestos + 1
                    i = i + 1
                    ' The salary search runs only when the period starts in March, and never for
                    ' the person's last post in date order. Every other post row gets 0 in J.
                    If finicio.Month = 3 Then
                        If Cont_puestos = linea.lineasagrupadas.Count Then
                        Else
                            Dim mesesRecorridos = 0
                            ' Steps one month at a time, backwards from the post's end date, or
                            ' forwards from its start date when the post has no end. It stops at
                            ' the first month with a matching payroll whose TOTALDEVENGADO is
                            ' non-zero. Example: FECHAFIN 15 May checks April, skips March, then
                            ' tries February.
                            While Total_puesto_sal = 0
                                mesesRecorridos = mesesRecorridos + 1
                                If linea_hija.FECHAFIN IsNot Nothing Then
                                    Año = CDate(linea_hija.FECHAFIN).AddMonths(-mesesRecorridos).Year
                                    mes = CDate(linea_hija.FECHAFIN).AddMonths(-mesesRecorridos).Month
                                Else
                                    Año = CDate(linea_hija.FECHAINICIO).AddMonths(mesesRecorridos).Year
                                    mes = CDate(linea_hija.FECHAINICIO).AddMonths(mesesRecorridos).Month
                                End If


                                ' Payrolls of months 3, 6, 9 and 12 are never used as the source.
                                ' Those months are skipped, and the loop moves on to the next one.
                                If mes = 6 Or mes = 3 Or mes = 9 Or mes = 12 Then
                                Else
                                    ' Only a payroll header for this person and month whose
                                    ' payroll type is the TIPONOM.N id counts. Any then First runs
                                    ' the same filter twice: first to test, then to read the
                                    ' amount.
                                    If bd.NOMINATRABAJADORCABECERA.Any(Function(x) x.IDPERSONA = linea_hija.IDPERSONA And x.AÑONOMINA = Año And x.MESNOMINA = mes And x.NOMINAS.IDTIPO = mp_Abierta_indefinida) Then
                                        Total_puesto_sal = CDbl(bd.NOMINATRABAJADORCABECERA.First(Function(x) x.IDPERSONA = linea_hija.IDPERSONA And x.AÑONOMINA = Año And x.MESNOMINA = mes And x.NOMINAS.IDTIPO = mp_Abierta_indefinida).TOTALDEVENGADO)

                                    End If
                                End If

                            End While
                        End If
                    End If

                    'Formato datos titulares

                    'Tipo de puesto 
                    workbook.Worksheets(1).Cells("C" & i.ToString).Value = linea_hija.TIPOSPUESTOSTRABAJO.DESCRIPCION

                    'Formato fecha de Inicio
                    workbook.Worksheets(1).Cells("D" & i.ToString).Value = CDate(linea_hija.FECHAINICIO)

                    'Formato fecha de Fin
                    If linea_hija.FECHAFIN IsNot Nothing Then
                        ' An open-ended post leaves the end-date cell empty, while column G below
                        ' still gets a date.
                        workbook.Worksheets(1).Cells("E" & i.ToString).Value = CDate(linea_hija.FECHAFIN)
                    End If

                    'Formato fecha de Inicio a contar
                    If linea_hija.FECHAINICIO >= finicio Then
                        ' Columns F and G hold the post interval clipped to the period. F gets the
                        ' later of the post start and finicio.
                        workbook.Worksheets(1).Cells("F" & i.ToString).Value = CDate(linea_hija.FECHAINICIO)
                    Else
                        workbook.Worksheets(1).Cells("F" & i.ToString).Value = finicio
                        ini = finicio
                    End If

                    'Formato fecha de Fin
                    If linea_hija.FECHAFIN <= ffin Then
                        workbook.Worksheets(1).Cells("G" & i.ToString).Value = CDate(linea_hija.FECHAFIN)
                    Else
                        workbook.Worksheets(1).Cells("G" & i.ToString).Value = ffin
                        fi = ffin
                    End If


                    'Formato dias
                    workbook.Worksheets(1).Cells("H" & i.ToString).Formula = "=DIAS(G" & i.ToString & ";F" & i.ToString & ")+1"
                    ' H counts the clipped days, ends included, through the sheet formula. For
                    ' example, 10 March to 19 March gives 9 + 1 = 10.
                    workbook.Worksheets(1).Cells("H" & i.ToString).Fill.BackgroundColor = color1

                    'Formato importe mensual
                    workbook.Worksheets(1).Cells("J" & i.ToString).Value = Total_puesto_sal
                    ' Column J shows the salary found above, or 0.
                    workbook.Worksheets(1).Cells("J" & i.ToString).NumberFormat = format1

                    'Formato importe diario
                    workbook.Worksheets(1).Cells("K" & i.ToString).Formula = "=REDONDEAR(J" & i.ToString & "/" & Dias_mes.ToString & "*H" & i.ToString & ";2)"
                    workbook.Worksheets(1).Cells("K" & i.ToString).NumberFormat = format1
                    Totales_pue += ObjectToDoubleConverter.TryConvertToDouble(workbook.Worksheets(1).Cells("K" & i.ToString))
                Next

                ' Total row directly after the last post row. With two posts ending at row 7, i is
                ' 8 and the sum covers K(8 − 2) to K7, that is K6:K7.
                i = i + 1
                'Formarto total
                workbook.Worksheets(1).Cells("K" & i.ToString).Formula = "=SUMA(K" & (i - Cont_puestos).ToString & ":" & "K" & (i - 1).ToString & ")"
                workbook.Worksheets(1).Cells("K" & i.ToString).NumberFormat = format1
                workbook.Worksheets(1).Cells("K" & i.ToString).Borders.SetAllBorders(color.Black, BorderLineStyle.Thin)
                ' Skips one empty row, so the next person's header is two rows below the total.
                i = i + 2

            Next
        End If


        If arraymatred IsNot Nothing Then
            ' Sheets 2, 3 and 4 keep separate row counters. The same person can appear on any of
            ' them, and each sheet only grows when that person has data for it.
            Dim i_Reduc_riesg_maternidad As Integer = 4
            Dim i_permiso_sin_retribucion As Integer = 4
            Dim i_maternidad As Integer = 4
            ' Persons are processed in name order, so all three sheets list them alphabetically.
            For Each lin_per_mat As PersonaMatRedPer In (From l As PersonaMatRedPer In arraymatred Order By l.PERSONA.APELLIDOSNOMBRE).ToList
                'Formato Reducciones de riesgo por maternidad Por efectividad
                If lin_per_mat.REDUCCIONJORNADA.Count > 0 Then
                    'Formato Reducciones de riesgo por maternidad 
                    workbook.Worksheets(2).Range("B" & i_Reduc_riesg_maternidad.ToString & ":" & "I" & i_Reduc_riesg_maternidad.ToString).Font.Bold = True
                    workbook.Worksheets(2).Cells("B" & i_Reduc_riesg_maternidad.ToString).Value = lin_per_mat.PERSONA.NIF
                    workbook.Worksheets(2).Cells("C" & i_Reduc_riesg_maternidad.ToString).Value = lin_per_mat.PERSONA.APELLIDOSNOMBRE

                    i_Reduc_riesg_maternidad = i_Reduc_riesg_maternidad + 1

                    workbook.Worksheets(2).Cells("F" & i_Reduc_riesg_maternidad.ToString).Value = "FECHA INICIO REDUCCION"
                    workbook.Worksheets(2).Cells("G" & i_Reduc_riesg_maternidad.ToString).Value = "FECHA FIN REDUCCION"
                    workbook.Worksheets(2).Cells("H" & i_Reduc_riesg_maternidad.ToString).Value = "DIAS REDUCCION PRODUCTIVIDAD"
                    workbook.Worksheets(2).Cells("I" & i_Reduc_riesg_maternidad.ToString).Value = "% REDUCCION PRODUCTIVIDAD"

                    Dim dias As Integer = 0
                    Dim porcentaje As Double = 0
                    ' Each reduction becomes one row, in start-date order, with its interval
                    ' clipped to finicio and ffin. fechainiciop and fechafinp hold the same
                    ' clipped dates for the computation in code.
                    For Each red As REDUCCIONDEJORNADA In (From l As REDUCCIONDEJORNADA In lin_per_mat.REDUCCIONJORNADA Order By l.FECHAINICIO).ToList
                        Dim fechainiciop = finicio
                        Dim fechafinp = ffin

                        i_Reduc_riesg_maternidad = i_Reduc_riesg_maternidad + 1
                        'Formato fecha de Inicio
                        If red.FECHAINICIO >= finicio Then
                            ' The clipped start is kept in code as well as written to the cell,
                            ' because the weighted average below is computed here and not by
                            ' formula.
                            fechainiciop = red.FECHAINICIO
                            workbook.Worksheets(2).Cells("F" & i_Reduc_riesg_maternidad.ToString).Value = red.FECHAINICIO
                        Else
                            workbook.Worksheets(2).Cells("F" & i_Reduc_riesg_maternidad.ToString).Value = finicio
                        End If

                        'Formato fecha de Fin
                        If red.FECHAFIN <= ffin Then
                            fechafinp = red.FECHAFIN
                            workbook.Worksheets(2).Cells("G" & i_Reduc_riesg_maternidad.ToString).Value = red.FECHAFIN
                        Else
                            workbook.Worksheets(2).Cells("G" & i_Reduc_riesg_maternidad.ToString).Value = ffin
                        End If

                        'Formato dias
                        workbook.Worksheets(2).Cells("H" & i_Reduc_riesg_maternidad.ToString).Formula = "=DIAS(G" & i_Reduc_riesg_maternidad.ToString & ";F" & i_Reduc_riesg_maternidad.ToString & ")+1"
                        workbook.Worksheets(2).Cells("H" & i_Reduc_riesg_maternidad.ToString).Fill.BackgroundColor = color_Perece

                        'Formatop porcentaje
                        workbook.Worksheets(2).Cells("I" & i_Reduc_riesg_maternidad.ToString).Value = red.PORCENTAJEDEREDUCCION

                        'recalculo porcentaje
                        dias = dias + ((fechafinp.Subtract(fechainiciop).TotalDays) + 1)
                        ' Day-weighted sum of the reduction percentages, which is divided by the
                        ' total days after the loop.
                        porcentaje = porcentaje + (((fechafinp.Subtract(fechainiciop).TotalDays) + 1) * red.PORCENTAJEDEREDUCCION)


                    Next

                    ' Day-weighted average. Example: 10 days at 0.5 and 20 days at 0.2 give (5 +
                    ' 4) / 30 = 0.3, and the total row then shows 30 in K.
                    porcentaje = porcentaje / dias

                    'Formato Total
                    i_Reduc_riesg_maternidad = i_Reduc_riesg_maternidad + 2
                    workbook.Worksheets(2).Cells("I" & i_Reduc_riesg_maternidad.ToString).Value = "TOTAL"
                    workbook.Worksheets(2).Cells("J" & i_Reduc_riesg_maternidad.ToString).Value = dias
                    workbook.Worksheets(2).Cells("J" & i_Reduc_riesg_maternidad.ToString).Fill.BackgroundColor = color_Perece

                    'Formato porcentaje medio
                    workbook.Worksheets(2).Cells("K" & i_Reduc_riesg_maternidad.ToString).Value = porcentaje * 100
                    ' Borders frame only the three total cells: label, days and average.
                    workbook.Worksheets(2).Range("I" & i_Reduc_riesg_maternidad.ToString & ":" & "K" & i_Reduc_riesg_maternidad.ToString).Borders.SetAllBorders(color.Black, BorderLineStyle.Thin)
                End If

                'Formato permiso si retribución Por efectividad
                If lin_per_mat.PERMISOSSINRETRIBUCION.Count > 0 Then
                    ' Unpaid-leave block on sheet 3. It has the same layout as sheet 2, but only
                    ' the clipped days are totalled, with no percentage column.
                    workbook.Worksheets(3).Range("B" & i_permiso_sin_retribucion.ToString & ":" & "I" & i_permiso_sin_retribucion.ToString).Font.Bold = True
                    workbook.Worksheets(3).Cells("B" & i_permiso_sin_retribucion.ToString).Value = lin_per_mat.PERSONA.NIF
                    workbook.Worksheets(3).Cells("C" & i_permiso_sin_retribucion.ToString).Value = lin_per_mat.PERSONA.APELLIDOSNOMBRE

                    i_permiso_sin_retribucion = i_permiso_sin_retribucion + 1

                    workbook.Worksheets(3).Cells("F" & i_permiso_sin_retribucion.ToString).Value = "FECHA INICIO PERMISO"
                    workbook.Worksheets(3).Cells("G" & i_permiso_sin_retribucion.ToString).Value = "FECHA FIN PERMISO"
                    workbook.Worksheets(3).Cells("H" & i_permiso_sin_retribucion.ToString).Value = "DIAS PERMISO"


                    Dim dias As Integer = 0
                    Dim porcentaje As Double = 0


                    For Each red As PERMISOSSINRETRIBUCION In (From l As PERMISOSSINRETRIBUCION In lin_per_mat.PERMISOSSINRETRIBUCION Order By l.FECHAINICIO).ToList
                        Dim fechainiciop = finicio
                        Dim fechafinp = ffin

                        i_permiso_sin_retribucion = i_permiso_sin_retribucion + 1
                        'Formato fecha de Inicio
                        If red.FECHAINICIO >= finicio Then
                            fechainiciop = red.FECHAINICIO
                            workbook.Worksheets(3).Cells("F" & i_permiso_sin_retribucion.ToString).Value = red.FECHAINICIO
                        Else
                            workbook.Worksheets(3).Cells("F" & i_permiso_sin_retribucion.ToString).Value = finicio
                        End If

                        'Formato fecha de Fin
                        If red.FECHAFIN <= ffin Then
                            fechafinp = red.FECHAFIN
                            workbook.Worksheets(3).Cells("G" & i_permiso_sin_retribucion.ToString).Value = red.FECHAFIN
                        Else
                            workbook.Worksheets(3).Cells("G" & i_permiso_sin_retribucion.ToString).Value = ffin
                        End If

                        'Formato dias
                        workbook.Worksheets(3).Cells("H" & i_permiso_sin_retribucion.ToString).Formula = "=DIAS(G" & i_permiso_sin_retribucion.ToString & ";F" & i_permiso_sin_retribucion.ToString & ")+1"
                        workbook.Worksheets(3).Cells("H" & i_permiso_sin_retribucion.ToString).Fill.BackgroundColor = color_Perece_Maternidad

                        'recalculo dias
                        dias = dias + ((fechafinp.Subtract(fechainiciop).TotalDays) + 1)
                    Next

                    porcentaje = porcentaje / dias

                    'Formato Total
                    i_permiso_sin_retribucion = i_permiso_sin_retribucion + 2
                    ' The TOTAL row is placed two rows below the last leave row.
                    workbook.Worksheets(3).Cells("I" & i_permiso_sin_retribucion.ToString).Value = "TOTAL"
                    workbook.Worksheets(3).Cells("J" & i_permiso_sin_retribucion.ToString).Value = dias
                    workbook.Worksheets(3).Cells("J" & i_permiso_sin_retribucion.ToString).Fill.BackgroundColor = color_Perece_Maternidad

                    workbook.Worksheets(3).Range("I" & i_permiso_sin_retribucion.ToString & ":" & "J" & i_permiso_sin_retribucion.ToString).Borders.SetAllBorders(color.Black, BorderLineStyle.Thin)


                End If

                'Formato Maternidad
                If lin_per_mat.MATERNIDADES.Count > 0 AndAlso ((lin_per_mat.PERSONA.IDTIPO = mp_Eventual) OrElse (lin_per_mat.PERSONA.IDTIPO = mp_Funcionario) OrElse (lin_per_mat.PERSONA.IDTIPO = mp_Laboral) OrElse (lin_per_mat.PERSONA.IDTIPO = mp_Interino)) Then
                    workbook.Worksheets(4).Range("B" & i_maternidad.ToString & ":" & "I" & i_maternidad.ToString).Font.Bold = True
                    workbook.Worksheets(4).Cells("B" & i_maternidad.ToString).Value = lin_per_mat.PERSONA.NIF
                    workbook.Worksheets(4).Cells("C" & i_maternidad.ToString).Value = lin_per_mat.PERSONA.APELLIDOSNOMBRE

                    i_maternidad = i_maternidad + 1

                    workbook.Worksheets(4).Cells("F" & i_maternidad.ToString).Value = "FECHA INICIO PERMISO"
                    workbook.Worksheets(4).Cells("G" & i_maternidad.ToString).Value = "FECHA FIN PERMISO"
                    workbook.Worksheets(4).Cells("H" & i_maternidad.ToString).Value = "DIAS PERMISO"


                    Dim dias As Integer = 0
                    Dim porcentaje As Double = 0

                    ' Keeps only maternities whose start date or end date falls within finicio to
                    ' ffin, in start-date order.
                    For Each mat As bdParlamento.MATERNIDADES In lin_per_mat.MATERNIDADES.Where(Function(x) (x.FECHAINICIO >= finicio AndAlso x.FECHAINICIO <= ffin) OrElse (x.FECHAFIN >= finicio AndAlso x.FECHAFIN <= ffin)).OrderBy(Function(x) x.FECHAINICIO).ToList

                        Dim fechainiciop = finicio
                        Dim fechafinp = ffin

                        i_maternidad = i_maternidad + 1
                        'Formato fecha de Inicio
                        If mat.FECHAINICIO >= finicio Then
                            fechainiciop = mat.FECHAINICIO
                            workbook.Worksheets(4).Cells("F" & i_maternidad.ToString).Value = CDate(mat.FECHAINICIO)
                        Else
                            workbook.Worksheets(4).Cells("F" & i_maternidad.ToString).Value = finicio
                        End If

                        'Formato fecha de Fin
                        If mat.FECHAFIN <= ffin Then
                            ' The clipped end is kept for the day count below, which is computed
                            ' in code, apart from the H formula.
                            fechafinp = CDate(mat.FECHAFIN)
                            workbook.Worksheets(4).Cells("G" & i_maternidad.ToString).Value = CDate(mat.FECHAFIN)
                        Else
                            workbook.Worksheets(4).Cells("G" & i_maternidad.ToString).Value = ffin
                        End If

                        'Formato dias
                        workbook.Worksheets(4).Cells("H" & i_maternidad.ToString).Formula = "=DIAS(G" & i_maternidad.ToString & ";F" & i_maternidad.ToString & ")+1"
                        workbook.Worksheets(4).Cells("H" & i_maternidad.ToString).Fill.BackgroundColor = color_Perece_Rpro

                        'recalculo dias
                        dias = dias + ((fechafinp.Subtract(fechainiciop).TotalDays) + 1)

                    Next

                    porcentaje = porcentaje / dias

                    'Formato Total
                    i_maternidad = i_maternidad + 2
                    ' The TOTAL row two rows below the last maternity row carries the summed days
                    ' in J.
                    workbook.Worksheets(4).Cells("I" & i_maternidad.ToString).Value = "TOTAL"
                    workbook.Worksheets(4).Cells("J" & i_maternidad.ToString).Value = dias
                    workbook.Worksheets(4).Cells("J" & i_maternidad.ToString).Fill.BackgroundColor = color_Perece_Rpro

                    workbook.Worksheets(4).Range("I" & i_maternidad.ToString & ":" & "J" & i_maternidad.ToString).Borders.SetAllBorders(color.Black, BorderLineStyle.Thin)

                End If
            Next
        End If


        ' Joiners sheet. The counter is incremented before the first write, so the first header
        ' row is 5, not 4 as on sheets 1 to 4. Each person takes two rows.
        Dim linea_a_poner_dia_Alta As Integer = 4
        ' The Any guard only skips the block when no one of the four types joined in the period.
        ' The For Each re-runs the same filter and orders by name.
        If bd.PERSONAS.Any(Function(x) x.FECHAALTA >= finicio And x.FECHAALTA <= ffin And (x.IDTIPO = mp_Eventual Or x.IDTIPO = mp_Funcionario Or x.IDTIPO = mp_Laboral Or x.IDTIPO = mp_Interino)) Then
            For Each pers As PERSONAS In bd.PERSONAS.Where(Function(x) x.FECHAALTA >= finicio And x.FECHAALTA <= ffin And (x.IDTIPO = mp_Eventual Or x.IDTIPO = mp_Funcionario Or x.IDTIPO = mp_Laboral Or x.IDTIPO = mp_Interino)).OrderBy(Function(x) x.APELLIDOSNOMBRE).ToList

                linea_a_poner_dia_Alta = linea_a_poner_dia_Alta + 1

                'Formato de titulares
                workbook.Worksheets(5).Range("B" & linea_a_poner_dia_Alta.ToString & ":" & "I" & linea_a_poner_dia_Alta.ToString).Font.Bold = True
                workbook.Worksheets(5).Cells("B" & linea_a_poner_dia_Alta.ToString).Value = pers.NIF
                workbook.Worksheets(5).Cells("C" & linea_a_poner_dia_Alta.ToString).Value = pers.APELLIDOSNOMBRE

                'Formato fecha de alta
                workbook.Worksheets(5).Cells("F" & linea_a_poner_dia_Alta.ToString).Value = "FECHA ALTA"

                'Formato días a restar
                workbook.Worksheets(5).Cells("J" & linea_a_poner_dia_Alta.ToString).Value = "DIAS A RESTAR"

                linea_a_poner_dia_Alta = linea_a_poner_dia_Alta + 1

                'Formato fecha de alta
                workbook.Worksheets(5).Cells("F" & linea_a_poner_dia_Alta.ToString).Value = CDate(pers.FECHAALTA)

                'Formato días a restar
                workbook.Worksheets(5).Cells("J" & linea_a_poner_dia_Alta.ToString).Value = CDate(pers.FECHAALTA).Subtract(finicio).TotalDays
                workbook.Worksheets(5).Cells("J" & linea_a_poner_dia_Alta.ToString).Fill.BackgroundColor = color_Perece_Reduc

            Next

        End If

        ' Leavers sheet. It uses the same two-row layout as the joiners sheet, starting at row 5.
        Dim linea_a_poner_dia_Baja As Integer = 4
        If bd.PERSONAS.Any(Function(x) x.FECHABAJA >= finicio And x.FECHABAJA <= ffin And (x.IDTIPO = mp_Eventual Or x.IDTIPO = mp_Funcionario Or x.IDTIPO = mp_Laboral Or x.IDTIPO = mp_Interino)) Then
            ' Only persons of the four types whose leave date falls within the period, ordered by
            ' name. The range filter excludes rows with no FECHABAJA, which is why the Value read
            ' below holds a date.
            For Each pers As PERSONAS In bd.PERSONAS.Where(Function(x) x.FECHABAJA >= finicio And x.FECHABAJA <= ffin And (x.IDTIPO = mp_Eventual Or x.IDTIPO = mp_Funcionario Or x.IDTIPO = mp_Laboral Or x.IDTIPO = mp_Interino)).OrderBy(Function(x) x.APELLIDOSNOMBRE).ToList

                linea_a_poner_dia_Baja = linea_a_poner_dia_Baja + 1

                'Formato de titulares
                workbook.Worksheets(6).Range("B" & linea_a_poner_dia_Baja.ToString & ":" & "I" & linea_a_poner_dia_Baja.ToString).Font.Bold = True
                workbook.Worksheets(6).Cells("B" & linea_a_poner_dia_Baja.ToString).Value = pers.NIF
                workbook.Worksheets(6).Cells("C" & linea_a_poner_dia_Baja.ToString).Value = pers.APELLIDOSNOMBRE

                'Formato fecha de baja
                workbook.Worksheets(6).Cells("F" & linea_a_poner_dia_Baja.ToString).Value = "FECHA BAJA"


                'Formato días a restar
                workbook.Worksheets(6).Cells("J" & linea_a_poner_dia_Baja.ToString).Value = "DIAS A RESTAR"

                linea_a_poner_dia_Baja = linea_a_poner_dia_Baja + 1

                'Formato fecha de baja
                workbook.Worksheets(6).Cells("F" & linea_a_poner_dia_Baja.ToString).Value = CDate(pers.FECHABAJA)

                'Formato días a restar
                workbook.Worksheets(6).Cells("J" & linea_a_poner_dia_Baja.ToString).Value = (ffin.Subtract(pers.FECHABAJA.Value).TotalDays)
                workbook.Worksheets(6).Cells("J" & linea_a_poner_dia_Baja.ToString).Fill.BackgroundColor = color_Perp_Alta

            Next

        End If

        Dim linea_a_poner_dia_enf_sin_just As Integer = 4
        ' Incidence ids for unjustified sickness: one matched by description, two by code. Trim
        ' lets a stored MED7 code with padding still match. First throws if any of them is
        ' missing.
        Dim enf_sin_just = bd.INCIDENCIASCONTROLHORARIO.First(Function(x) x.DESCRIPCION = "ENFERMEDAD SIN JUSTIFICAR.").IDINCIDENCIA
        Dim medi = bd.INCIDENCIASCONTROLHORARIO.First(Function(x) x.CODIGO = "MEDI").IDINCIDENCIA
        Dim med7 = bd.INCIDENCIASCONTROLHORARIO.First(Function(x) x.CODIGO.Trim = "MED7").IDINCIDENCIA

        ' Sheet 7 is filled only if some person of the four types has one of these incidences in
        ' the period.
        If bd.ASISTENCIAS.Any(Function(x) x.FECHAOCURRENCIA >= finicio And x.FECHAOCURRENCIA <= ffin And (x.PERSONAS.IDTIPO = mp_Eventual Or x.PERSONAS.IDTIPO = mp_Funcionario Or x.PERSONAS.IDTIPO = mp_Laboral Or x.PERSONAS.IDTIPO = mp_Interino) And (x.IDINCIDENCIACONTROLHORARIO = enf_sin_just Or x.IDINCIDENCIACONTROLHORARIO = medi Or x.IDINCIDENCIACONTROLHORARIO = med7)) Then
            ' One row per person, not two as on the joiners and leavers sheets. Rows are ordered
            ' by person id, not by name, and the first row is 5.
            For Each grupo In (From l As ASISTENCIAS In bd.ASISTENCIAS Where (l.FECHAOCURRENCIA >= finicio And l.FECHAOCURRENCIA <= ffin And (l.PERSONAS.IDTIPO = mp_Eventual Or l.PERSONAS.IDTIPO = mp_Funcionario Or l.PERSONAS.IDTIPO = mp_Laboral Or l.PERSONAS.IDTIPO = mp_Interino) And (l.IDINCIDENCIACONTROLHORARIO = enf_sin_just Or l.IDINCIDENCIACONTROLHORARIO = medi Or l.IDINCIDENCIACONTROLHORARIO = med7)) Order By l.IDPERSONA Group By pi = l.IDPERSONA Into lineasagrupadas = Group, Count() Order By pi).ToList
                ' Re-reads the person's matching records in the period. Its count is the number of
                ' days written to J.
                Dim asistencias_persona = bd.ASISTENCIAS.Where(Function(x) x.FECHAOCURRENCIA >= finicio And x.FECHAOCURRENCIA <= ffin And x.IDPERSONA = grupo.pi And (x.IDINCIDENCIACONTROLHORARIO = enf_sin_just Or x.IDINCIDENCIACONTROLHORARIO = medi Or x.IDINCIDENCIACONTROLHORARIO = med7))
                Dim pers As PERSONAS = bd.PERSONAS.First(Function(x) x.IDPERSONA = grupo.pi)

                linea_a_poner_dia_enf_sin_just = linea_a_poner_dia_enf_sin_just + 1

                'Formato de titulares
                workbook.Worksheets(7).Range("B" & linea_a_poner_dia_enf_sin_just.ToString & ":" & "I" & linea_a_poner_dia_enf_sin_just.ToString).Font.Bold = True
                workbook.Worksheets(7).Cells("B" & linea_a_poner_dia_enf_sin_just.ToString).Value = pers.NIF
                workbook.Worksheets(7).Cells("C" & linea_a_poner_dia_enf_sin_just.ToString).Value = pers.APELLIDOSNOMBRE

                'Formato días a restar
                workbook.Worksheets(7).Cells("J" & linea_a_poner_dia_enf_sin_just.ToString).Value = asistencias_persona.Count
                workbook.Worksheets(7).Cells("J" & linea_a_poner_dia_enf_sin_just.ToString).Fill.BackgroundColor = color_Perp_Baja


            Next

        End If

        Dim linea_a_poner_dia_huelga As Integer = 4
        ' Matches strikes whose start or end date lies in the period, for persons of the four
        ' types.
        If bd.HUELGAS.Any(Function(x) ((x.FECHAINICIO >= finicio And x.FECHAINICIO <= ffin) Or (x.FECHAFIN >= finicio And x.FECHAFIN <= ffin)) And (x.PERSONAS.IDTIPO = mp_Eventual Or x.PERSONAS.IDTIPO = mp_Funcionario Or x.PERSONAS.IDTIPO = mp_Laboral Or x.PERSONAS.IDTIPO = mp_Interino)) Then
            ' One two-row block per strike record, ordered by the person's name. A person with two
            ' strikes appears twice.
            For Each pers As HUELGAS In bd.HUELGAS.Where(Function(x) ((x.FECHAINICIO >= finicio And x.FECHAINICIO <= ffin) Or (x.FECHAFIN >= finicio And x.FECHAFIN <= ffin)) And (x.PERSONAS.IDTIPO = mp_Eventual Or x.PERSONAS.IDTIPO = mp_Funcionario Or x.PERSONAS.IDTIPO = mp_Laboral Or x.PERSONAS.IDTIPO = mp_Interino)).OrderBy(Function(x) x.PERSONAS.APELLIDOSNOMBRE).ToList

                linea_a_poner_dia_huelga = linea_a_poner_dia_huelga + 1

                'Formato de titulares
                workbook.Worksheets(8).Range("B" & linea_a_poner_dia_huelga.ToString & ":" & "I" & linea_a_poner_dia_huelga.ToString).Font.Bold = True
                workbook.Worksheets(8).Cells("B" & linea_a_poner_dia_huelga.ToString).Value = pers.PERSONAS.NIF
                workbook.Worksheets(8).Cells("C" & linea_a_poner_dia_huelga.ToString).Value = pers.PERSONAS.APELLIDOSNOMBRE


                'Formato días a restar
                workbook.Worksheets(8).Cells("J" & linea_a_poner_dia_huelga.ToString).Value = "DIAS A RESTAR"

                linea_a_poner_dia_huelga = linea_a_poner_dia_huelga + 1

                'Formato días a restar
                workbook.Worksheets(8).Cells("J" & linea_a_poner_dia_huelga.ToString).Value = 1
                If pers.HORAS > 0 Then
                    workbook.Worksheets(8).Cells("J" & linea_a_poner_dia_huelga.ToString).Value = (2 / 7)
                End If


                workbook.Worksheets(8).Cells("J" & linea_a_poner_dia_huelga.ToString).Fill.BackgroundColor = color_Huelga

            Next

        End If


        ' The caller saves and opens the workbook. Nothing is written to disk here.
        Return workbook
    End Function

    ''' <summary>
    ''' Persons whose join date falls in fi to ff, both ends included, with no filter on person
    ''' type. The return type is undeclared, so callers receive Object.
    ''' </summary>
    Public Function Peralta(fi As Date, ff As Date, bd As parlamentoEntities)

        'Filtramos altas en el rango de fechas
        Dim personasAlta = (From x In bd.PERSONAS Where x.FECHAALTA >= fi And x.FECHAALTA <= ff).ToList

        Return personasAlta
    End Function

    ''' <summary>
    ''' Persons whose leave date falls in fi to ff, both ends included, with no type filter. Rows
    ''' without a leave date do not match the range.
    ''' </summary>
    Public Function Perbaja(fi As Date, ff As Date, bd As parlamentoEntities)

        'Filtramos bajas en el rango de fechas
        Dim personasBaja = (From x In bd.PERSONAS Where x.FECHABAJA >= fi And x.FECHABAJA <= ff).ToList

        Return personasBaja
    End Function

End Module
