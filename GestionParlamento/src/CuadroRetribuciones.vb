''' <summary>
''' The retribution table (100x100) for selected persons of ucPersonas.CuadroRetribuciones100x100, moved here
''' unchanged up to the xlsx file written, so that it runs where WPF is absent; the screen opens the file.
''' </summary>
Public Module CuadroRetribuciones

    ''' <summary>
    ''' Fills the template sheet (CUARET) with one row per id in pers, starting at row 3, then writes an xlsx file.
    ''' </summary>
    Public Sub CuadroRetribuciones100x100(bd As bdParlamento.parlamentoEntities, pers As List(Of Integer), NombreFichero As String)

        ' Only the pay-value record with no end date is used. First throws if there is none,
        ' and the error ends in the screen's message box.
        Dim reg = bd.VALORESNOMINA.First(Function(x) x.FECHAFIN Is Nothing)

        ' ENUMERACIONES is loaded once into a list, so the NOM.TMXSS lookup here and the MUT.SS
        ' lookup for each person run in memory. First throws if either code is missing.
        Dim tabla = bd.ENUMERACIONES.ToList
        Dim repartoanuat As Decimal?
        ' repartoanuat is written into the column P formula as the upper bound of the monthly
        ' base.
        repartoanuat = tabla.First(Function(x) x.CODIGO = "NOM.TMXSS").VALORNUMERICO1

        Dim Workbook As New DevExpress.Spreadsheet.Workbook
        Dim FormData As New Dictionary(Of String, String)
        Dim Formato As String
        ' Every money cell gets this format: thousands separator, two decimals and a euro sign.
        Formato = "#,##0.00 ""€"""

        Dim fichero = bd.PLANTILLAS.First(Function(x) x.CODIGO = "CUARET").FICHEROS.FICHERO
        ' The template is read as xls bytes, while the output written at the end is xlsx.
        Workbook.LoadDocument(fichero, DevExpress.Spreadsheet.DocumentFormat.Xls)

        ' A1 receives the generation time as text in the current culture.
        Workbook.Worksheets.Item(0).Cells("A1").Value = Now().ToString

        ' Person rows start at row 3, and cont moves down one row per id; above that only A1 is
        ' touched.
        Dim cont As Integer = 3



        ' Each id must match a PERSONAS row, or First throws and no file is written.
        For Each p In pers

            Dim pe = bd.PERSONAS.First(Function(x) x.IDPERSONA = p)
            ' The person's most recent post by FECHAINICIO is used, and the post is then re-read
            ' by id from bd. First throws if the person has no post.
            Dim IDPUESTO As Integer = pe.PUESTOSTRABAJO.OrderByDescending(Function(x) x.FECHAINICIO).First.IDPUESTOSTRABAJO

            Dim pt = bd.PUESTOSTRABAJO.First(Function(x) x.IDPUESTOSTRABAJO = IDPUESTO)

            Workbook.Worksheets.Item(0).Cells("A" & cont.ToString).Value = pe.DEPARTAMENTO.DESCRIPCION
            Workbook.Worksheets.Item(0).Cells("B" & cont.ToString).Value = pe.APELLIDOSNOMBRE
            Workbook.Worksheets.Item(0).Cells("C" & cont.ToString).Value = pe.TIPOPERSONALDESCRIPCION
            Workbook.Worksheets.Item(0).Cells("D" & cont.ToString).Value = pt.TIPOSPUESTOSTRABAJO.DESCRIPCION
            Workbook.Worksheets.Item(0).Cells("E" & cont.ToString).Value = pe.GRUPOFUNCIONARIODESCRIPCION
            Workbook.Worksheets.Item(0).Cells("F" & cont.ToString).Value = pe.NIVEL


            'G- Sueldo coef
            'H- Sueldo + 2 pagas
            'I- Complemento destino + 2 pagas
            'J- Complemento esp + 2 pagas
            'K- complemento extra
            'L- antig
            'M- paga
            'N- seguro
            'O- total

            'ESTOS NO ME ROMPAN
            For Each c In pt.CONCEPTOSPUESTOSDETRABAJO
                ' Concepts are matched by case-sensitive substrings of DESCRIPCION. A non-extra
                ' SUELDO of 1000 puts 12000 in G, and an extra one of 1000 puts 2000 in H. When
                ' several concepts hit the same column the last one wins, and a description
                ' holding two keywords fills two columns.
                If c.DESCRIPCION.Contains("SUELDO") Then
                    If c.EXTRA = False Then
                        Workbook.Worksheets.Item(0).Cells("G" & cont.ToString).Value = c.IMPORTE * 12
                        Workbook.Worksheets.Item(0).Cells("G" & cont.ToString).NumberFormat = Formato
                    Else
                        Workbook.Worksheets.Item(0).Cells("H" & cont.ToString).Value = c.IMPORTE * 2
                        Workbook.Worksheets.Item(0).Cells("H" & cont.ToString).NumberFormat = Formato
                    End If
                End If
                If (c.DESCRIPCION.Contains("DESTINO") Or c.DESCRIPCION.Contains("CATEGORIA")) And c.EXTRA = False Then
                    Workbook.Worksheets.Item(0).Cells("I" & cont.ToString).Value = c.IMPORTE * 14
                    Workbook.Worksheets.Item(0).Cells("I" & cont.ToString).NumberFormat = Formato
                End If
                If (c.DESCRIPCION.Contains("ESPECIFICO") Or c.DESCRIPCION.Contains("TRABAJO")) And c.EXTRA = False Then
                    Workbook.Worksheets.Item(0).Cells("J" & cont.ToString).Value = c.IMPORTE * 14
                    Workbook.Worksheets.Item(0).Cells("J" & cont.ToString).NumberFormat = Formato
                End If
            Next

            ' K is filled only when some career-complement count is nonzero: each group's count
            ' times its rate from reg, all times 12. For example, 2 in A1 at COMCARRA1 50 gives
            ' 1200. An empty K counts as zero in the O total.
            If pe.COMPLEMENTOCARRERAA1 + pe.COMPLEMENTOCARRERAA2 + pe.COMPLEMENTOCARRERAB + pe.COMPLEMENTOCARRERAC1 + pe.COMPLEMENTOCARRERAC2 + pe.COMPLEMENTOCARRERAE <> 0 Then

                Workbook.Worksheets.Item(0).Cells("K" & cont.ToString).Value = (pe.COMPLEMENTOCARRERAA1 * reg.COMCARRA1 + pe.COMPLEMENTOCARRERAA2 * reg.COMCARRA2 + pe.COMPLEMENTOCARRERAB * reg.COMCARRB + pe.COMPLEMENTOCARRERAC1 * reg.COMCARRC1 + pe.COMPLEMENTOCARRERAC2 * reg.COMCARRC2 + pe.COMPLEMENTOCARRERAE * reg.COMCARRE) * 12
                Workbook.Worksheets.Item(0).Cells("K" & cont.ToString).NumberFormat = Formato
            End If


            ' alertaAntig and importeAntig start fresh for each person and end up in columns R and
            ' L.
            Dim alertaAntig As String = ""
            Dim importeAntig As Double = 0

            ' Administration triennia pay 12 monthly and 2 extra amounts per group: 3 A1 triennia
            ' with TRIADMA1 40 and TRIADMA1X 30 give 3×40×12 + 3×30×2 = 1620.
            If pe.TRIENIOSADMINISTRACIONA1 + pe.TRIENIOSADMINISTRACIONA2 + pe.TRIENIOSADMINISTRACIONB + pe.TRIENIOSADMINISTRACIONC1 + pe.TRIENIOSADMINISTRACIONC2 + pe.TRIENIOSADMINISTRACIONE + pe.IMPORTETRIENIOADMINISTRACION + pe.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA <> 0 Then

                importeAntig = (pe.TRIENIOSADMINISTRACIONA1 * reg.TRIADMA1 * 12 + pe.TRIENIOSADMINISTRACIONA1 * reg.TRIADMA1X * 2) +
                    (pe.TRIENIOSADMINISTRACIONA2 * reg.TRIADMA2 * 12 + pe.TRIENIOSADMINISTRACIONA2 * reg.TRIADMA2X * 2) +
                    (pe.TRIENIOSADMINISTRACIONB * reg.TRIADMB * 12 + pe.TRIENIOSADMINISTRACIONB * reg.TRIADMBX * 2) +
                    (pe.TRIENIOSADMINISTRACIONC1 * reg.TRIADMC1 * 12 + pe.TRIENIOSADMINISTRACIONC1 * reg.TRIADMC1X * 2) +
                    (pe.TRIENIOSADMINISTRACIONC2 * reg.TRIADMC2 * 12 + pe.TRIENIOSADMINISTRACIONC2 * reg.TRIADMC2X * 2) +
                    (pe.TRIENIOSADMINISTRACIONE * reg.TRIADME * 12 + pe.TRIENIOSADMINISTRACIONE * reg.TRIADMEX * 2)

                ' A positive fixed monthly or extra amount on the person replaces the group-based
                ' amount entirely instead of adding to it.
                If pe.IMPORTETRIENIOADMINISTRACION + pe.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA > 0 Then
                    importeAntig = pe.IMPORTETRIENIOADMINISTRACION * 12 + pe.IMPORTETRIENIOADMINISTRACIONPAGAEXTRA * 2
                End If

                'Tratar línea antigüedad
                If pe.TRIENIOSADMINISTRACIONA1 > 0 Then alertaAntig = alertaAntig & "A1-" & pe.TRIENIOSADMINISTRACIONA1.ToString & ","
                If pe.TRIENIOSADMINISTRACIONA2 > 0 Then alertaAntig = alertaAntig & "A2-" & pe.TRIENIOSADMINISTRACIONA2.ToString & ","
                If pe.TRIENIOSADMINISTRACIONB > 0 Then alertaAntig = alertaAntig & "B-" & pe.TRIENIOSADMINISTRACIONB.ToString & ","
                If pe.TRIENIOSADMINISTRACIONC1 > 0 Then alertaAntig = alertaAntig & "C1-" & pe.TRIENIOSADMINISTRACIONC1.ToString & ","
                If pe.TRIENIOSADMINISTRACIONC2 > 0 Then alertaAntig = alertaAntig & "C2-" & pe.TRIENIOSADMINISTRACIONC2.ToString & ","
                If pe.TRIENIOSADMINISTRACIONE > 0 Then alertaAntig = alertaAntig & "E-" & pe.TRIENIOSADMINISTRACIONE.ToString & ","
                ' Once the trailing comma is dropped, the group-count pairs read like A1-3,C1-2 in
                ' column R.
                If alertaAntig.EndsWith(",") Then
                    alertaAntig = alertaAntig.Substring(0, alertaAntig.Length - 1)
                End If

            End If


            ' When any parliament count is nonzero, importeAntig is set to the parliament amount,
            ' replacing the administration amount, while both sets of counts stay in alertaAntig.
            If pe.TRIENIOSPARLAMENTOA1 + pe.TRIENIOSPARLAMENTOA2 + pe.TRIENIOSPARLAMENTOB + pe.TRIENIOSPARLAMENTOC1 + pe.TRIENIOSPARLAMENTOC2 + pe.TRIENIOSPARLAMENTOE <> 0 Then

                importeAntig = (pe.TRIENIOSPARLAMENTOA1 * reg.TRIPARA1 * 12 + pe.TRIENIOSPARLAMENTOA1 * reg.TRIPARA1X * 2) +
                    (pe.TRIENIOSPARLAMENTOA2 * reg.TRIPARA2 * 12 + pe.TRIENIOSPARLAMENTOA2 * reg.TRIPARA2X * 2) +
                    (pe.TRIENIOSPARLAMENTOB * reg.TRIPARB * 12 + pe.TRIENIOSPARLAMENTOB * reg.TRIPARBX * 2) +
                    (pe.TRIENIOSPARLAMENTOC1 * reg.TRIPARC1 * 12 + pe.TRIENIOSPARLAMENTOC1 * reg.TRIPARC1X * 2) +
                    (pe.TRIENIOSPARLAMENTOC2 * reg.TRIPARC2 * 12 + pe.TRIENIOSPARLAMENTOC2 * reg.TRIPARC2X * 2) +
                    (pe.TRIENIOSPARLAMENTOE * reg.TRIPARE * 12 + pe.TRIENIOSPARLAMENTOE * reg.TRIPAREX * 2)

                'Tratar línea antigüedad
                If pe.TRIENIOSPARLAMENTOA1 > 0 Then alertaAntig = alertaAntig & "A1-" & pe.TRIENIOSPARLAMENTOA1.ToString & ","
                If pe.TRIENIOSPARLAMENTOA2 > 0 Then alertaAntig = alertaAntig & "A2-" & pe.TRIENIOSPARLAMENTOA2.ToString & ","
                If pe.TRIENIOSPARLAMENTOB > 0 Then alertaAntig = alertaAntig & "B-" & pe.TRIENIOSPARLAMENTOB.ToString & ","
                If pe.TRIENIOSPARLAMENTOC1 > 0 Then alertaAntig = alertaAntig & "C1-" & pe.TRIENIOSPARLAMENTOC1.ToString & ","
                If pe.TRIENIOSPARLAMENTOC2 > 0 Then alertaAntig = alertaAntig & "C2-" & pe.TRIENIOSPARLAMENTOC2.ToString & ","
                If pe.TRIENIOSPARLAMENTOE > 0 Then alertaAntig = alertaAntig & "E-" & pe.TRIENIOSPARLAMENTOE.ToString & ","
                If alertaAntig IsNot Nothing Then
                    alertaAntig = alertaAntig.Substring(0, alertaAntig.Length - 1)
                End If

            End If

            ' When the next triennium falls in the year reg starts, part of a new triennium is
            ' added, keyed by GRUPOFUNCIONARIODESCRIPCION. The monthly part uses TRIPAR rates and
            ' the extra part uses TRIADM X rates. Group B or any other description adds nothing.
            If pe.FECHACUMPLIMIENTOTRIENIO IsNot Nothing Then

                If pe.FECHACUMPLIMIENTOTRIENIO.Value.Year = reg.FECHAINCIO.Value.Year Then

                    Dim MesCumplimiento As Integer = 0
                    Dim fechaFinAnyo As New Date(reg.FECHAINCIO.Value.Year, 12, 31)
                    Dim fechaInicioAnyo As New Date(reg.FECHAINCIO.Value.Year, 1, 1)
                    ' Both ends count, so DiasAnyo is 365, or 366 in a leap year.
                    Dim DiasAnyo As Double = fechaFinAnyo.Subtract(fechaInicioAnyo).TotalDays + 1
                    Dim MesTrienio As Integer = pe.FECHACUMPLIMIENTOTRIENIO.Value.Month

                    Dim DiasRestantesAnyo As Double = fechaFinAnyo.Subtract(pe.FECHACUMPLIMIENTOTRIENIO.Value).TotalDays + 1
                    ' proporcion is the share of the year from the triennium date to year end,
                    ' both days included. For example, 92 of 365 days with TRIPARA1 40 adds 480 ×
                    ' 92/365, rounded to 120.99.
                    Dim proporcion As Double = DiasRestantesAnyo / DiasAnyo


                    ' Extra payments still due: 2 for a date from January to May, 1 from June to
                    ' November, and none in December, where MesCumplimiento stays 0.
                    If MesTrienio >= 1 And MesTrienio < 6 Then MesCumplimiento = 2

                    If MesTrienio >= 6 And MesTrienio < 12 Then MesCumplimiento = 1

                    Select Case pe.GRUPOFUNCIONARIODESCRIPCION

                        Case "A1", "I"
                            importeAntig = importeAntig + Math.Round(CDec(reg.TRIPARA1 * 12 * proporcion), 2, MidpointRounding.AwayFromZero)
                            importeAntig = importeAntig + reg.TRIADMA1X * MesCumplimiento

                        Case "A2", "II"
                            importeAntig = importeAntig + Math.Round(CDec(reg.TRIPARA2 * 12 * proporcion), 2, MidpointRounding.AwayFromZero)
                            importeAntig = importeAntig + reg.TRIADMA2X * MesCumplimiento

                        Case "C1", "III"
                            importeAntig = importeAntig + Math.Round(CDec(reg.TRIPARC1 * 12 * proporcion), 2, MidpointRounding.AwayFromZero)
                            importeAntig = importeAntig + reg.TRIADMC1X * MesCumplimiento


                        Case "C2", "IV"
                            importeAntig = importeAntig + Math.Round(CDec(reg.TRIPARC2 * 12 * proporcion), 2, MidpointRounding.AwayFromZero)
                            importeAntig = importeAntig + reg.TRIADMC2X * MesCumplimiento

                        Case "E", "V"
                            importeAntig = importeAntig + Math.Round(CDec(reg.TRIPARE * 12 * proporcion), 2, MidpointRounding.AwayFromZero)
                            importeAntig = importeAntig + reg.TRIADMEX * MesCumplimiento

                    End Select

                End If

            End If

            ' Each DIFERENCIATRIENIOS row gives a rate difference between two groups. TIPO A uses
            ' administration rates, TIPO P uses parliament rates, and any other TIPO adds nothing.
            Dim difTriennios = pe.DIFERENCIATRIENIOS.ToList
            Dim difSaldoAdm As Double = 0
            Dim dificComp As Double = 0

            For Each dt In difTriennios
                Dim importeAdm As Double = 0
                Dim enHipoteticoAdm As Double = 0
                Dim importeCompl As Double = 0
                Dim enHipoteticoCompl As Double = 0
                If dt.TIPO = "A" Then

                    ' DESCRIPCION is fixed-width: the first group sits in characters 1-2 and the
                    ' second in 4-5, with B padded by a space. It needs at least five characters
                    ' or Substring throws, and an unknown group gives rate 0.
                    Select Case dt.DESCRIPCION.Substring(0, 2).Trim

                        Case "A1"
                            importeAdm = reg.TRIADMA1
                            enHipoteticoAdm = reg.TRIADMA1X
                        Case "A2"
                            importeAdm = reg.TRIADMA2
                            enHipoteticoAdm = reg.TRIADMA2X
                        Case "B"
                            importeAdm = reg.TRIADMB
                            enHipoteticoAdm = reg.TRIADMBX
                        Case "C1"
                            importeAdm = reg.TRIADMC1
                            enHipoteticoAdm = reg.TRIADMC1X
                        Case "C2"
                            importeAdm = reg.TRIADMC2
                            enHipoteticoAdm = reg.TRIADMC2X
                        Case "E"
                            importeAdm = reg.TRIADME
                            enHipoteticoAdm = reg.TRIADMEX
                    End Select

                    Select Case dt.DESCRIPCION.Substring(3, 2).Trim
                        Case "A1"
                            importeCompl = reg.TRIADMA1
                            enHipoteticoCompl = reg.TRIADMA1X
                        Case "A2"
                            importeCompl = reg.TRIADMA2
                            enHipoteticoCompl = reg.TRIADMA2X
                        Case "B"
                            importeCompl = reg.TRIADMB
                            enHipoteticoCompl = reg.TRIADMBX
                        Case "C1"
                            importeCompl = reg.TRIADMC1
                            enHipoteticoCompl = reg.TRIADMC1X
                        Case "C2"
                            importeCompl = reg.TRIADMC2
                            enHipoteticoCompl = reg.TRIADMC2X
                        Case "E"
                            importeCompl = reg.TRIADME
                            enHipoteticoCompl = reg.TRIADMEX
                    End Select
                End If

                If dt.TIPO = "P" Then

                    Select Case dt.DESCRIPCION.Substring(0, 2).Trim

                        Case "A1"
                            importeAdm = reg.TRIPARA1
                            enHipoteticoAdm = reg.TRIPARA1X
                        Case "A2"
                            importeAdm = reg.TRIPARA2
                            enHipoteticoAdm = reg.TRIPARA2X
                        Case "B"
                            importeAdm = reg.TRIPARB
                            enHipoteticoAdm = reg.TRIPARBX
                        Case "C1"
                            importeAdm = reg.TRIPARC1
                            enHipoteticoAdm = reg.TRIPARC1X
                        Case "C2"
                            importeAdm = reg.TRIPARC2
                            enHipoteticoAdm = reg.TRIPARC2X
                        Case "E"
                            importeAdm = reg.TRIPARE
                            enHipoteticoAdm = reg.TRIPAREX
                    End Select

                    Select Case dt.DESCRIPCION.Substring(3, 2).Trim
                        Case "A1"
                            importeCompl = reg.TRIPARA1
                            enHipoteticoCompl = reg.TRIPARA1X
                        Case "A2"
                            importeCompl = reg.TRIPARA2
                            enHipoteticoCompl = reg.TRIPARA2X
                        Case "B"
                            importeCompl = reg.TRIPARB
                            enHipoteticoCompl = reg.TRIPARBX
                        Case "C1"
                            importeCompl = reg.TRIPARC1
                            enHipoteticoCompl = reg.TRIPARC1X
                        Case "C2"
                            importeCompl = reg.TRIPARC2
                            enHipoteticoCompl = reg.TRIPARC2X
                        Case "E"
                            importeCompl = reg.TRIPARE
                            enHipoteticoCompl = reg.TRIPAREX
                    End Select

                End If

                ' Each row adds NUMEROTRIENIOS times the first group's rate minus the second's,
                ' rounded to cents. Extra-pay rates go to difSaldoAdm and monthly ones to
                ' dificComp, so 2 triennia with monthly rates 40 and 30 grow dificComp by 20.
                ' Column L then counts dificComp 12 times and difSaldoAdm twice.
                difSaldoAdm = difSaldoAdm + Math.Round(CDec((enHipoteticoAdm - enHipoteticoCompl) * dt.NUMEROTRIENIOS), 2, MidpointRounding.AwayFromZero)
                dificComp = dificComp + Math.Round(CDec((importeAdm - importeCompl) * dt.NUMEROTRIENIOS), 2, MidpointRounding.AwayFromZero)
            Next

            'L-Antigüedad = Conceptos pendientes + Diferencias Trienios PARL + Diferencia Trienios ADM
            Workbook.Worksheets.Item(0).Cells("L" & cont.ToString).Value = dificComp * 12 + difSaldoAdm * 2 + importeAntig
            Workbook.Worksheets.Item(0).Cells("L" & cont.ToString).NumberFormat = Formato

            'M-paga
            Workbook.Worksheets.Item(0).Cells("M" & cont.ToString).Value = pe.INCIDENCIAS.Where(Function(x) x.CLASIFICACION = "PAGA").Sum(Function(x) x.CANTIDAD * x.IMPORTE)
            ' Column M, set above, sums CANTIDAD × IMPORTE over the person's PAGA incidences and
            ' is 0 when there are none.
            Workbook.Worksheets.Item(0).Cells("M" & cont.ToString).NumberFormat = Formato

            'N-Seguro
            Workbook.Worksheets.Item(0).Cells("N" & cont.ToString).Value = pe.SEGUROACCIDENTE
            Workbook.Worksheets.Item(0).Cells("N" & cont.ToString).NumberFormat = Formato

            'O-Total
            Workbook.Worksheets.Item(0).Cells("O" & cont.ToString).Formula = "=G" & cont.ToString & "+H" & cont.ToString &
                "+I" & cont.ToString & "+J" & cont.ToString & "+K" & cont.ToString & "+L" & cont.ToString &
                "+M" & cont.ToString & "+N" & cont.ToString
            ' O holds a live formula over G to N of the same row, so blank columns count as zero
            ' and edits in the file update the total.
            Workbook.Worksheets.Item(0).Cells("O" & cont.ToString).NumberFormat = Formato

            'P-S.Social
            Dim idss As Integer = tabla.First(Function(x) x.CODIGO = "MUT.SS").IDENUMERACION
            Dim porenter As Double = 0
            Dim alertaContrato As String = ""

            ' Column P is only for persons whose IDMUTUA is the MUT.SS enumeration; the others get
            ' a warning in column T instead. First throws when the contract id matches no
            ' CONTRATOS row.
            If pe.IDMUTUA = idss Then

                Dim ct = bd.CONTRATOS.First(Function(x) x.IDCONTRATO = pe.IDCONTRATO)

                ' porenter adds the contract's employer percentages to the two values of
                ' ENUMERACIONES8.
                porenter = ct.CONTCOMUNPORCENTEMPR + ct.DESEMPLEOPORCENTAJEEMPRESA + ct.FOGASAPORCENTAJEEMPRESA + ct.FORMACIONPROFPORCENTEMPR + pe.ENUMERACIONES8.VALORNUMERICO1 + pe.ENUMERACIONES8.VALORNUMERICO2

                ' The formula caps the monthly base O/12 at repartoanuat, applies porenter
                ' percent, rounds to cents and multiplies by 12. With O 36000, cap 4000 and 30
                ' percent, that gives 3000 × 0.30 = 900, then 10800.
                Workbook.Worksheets.Item(0).Cells("P" & cont.ToString).Formula = "=REDONDEAR(REDONDEAR(MIN((O" & cont.ToString & "/12);" & repartoanuat & ")*" & porenter & "/100;2)*12;2)"
                Workbook.Worksheets.Item(0).Cells("P" & cont.ToString).NumberFormat = Formato

            Else
                alertaContrato = alertaContrato.Trim & "* No tiene Seguridad Social"
            End If


            'Q-NIF
            Workbook.Worksheets.Item(0).Cells("Q" & cont.ToString).Value = pe.NIF
            'R-Triennios
            Workbook.Worksheets.Item(0).Cells("R" & cont.ToString).Value = alertaAntig

            ' S stays blank when no triennium date is stored.
            If pe.FECHACUMPLIMIENTOTRIENIO IsNot Nothing Then
                'S-Fecha Cumplimiento
                Workbook.Worksheets.Item(0).Cells("S" & cont.ToString).Value = pe.FECHACUMPLIMIENTOTRIENIO.Value
            End If

            'T-Aviso contratos
            Workbook.Worksheets.Item(0).Cells("T" & cont.ToString).Value = alertaContrato
            cont = cont + 1

        Next

        ' WriteAllBytes overwrites any existing file; with an empty pers list the file holds the
        ' template with only A1 set.
        IO.File.WriteAllBytes(NombreFichero, Workbook.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsx))
    End Sub

End Module
