' Builds a one-sheet Excel workbook that prices a job post and saves it to disk. The post's
' concepts come first, then the employer contribution rows, which apply a percentage to a capped
' monthly base, and then a column-E total. Data comes from the post and its concepts, the person's
' contract and the enumeration linked to the person's occupation. Totals stay live as spreadsheet
' formulas rather than computed values. The row counter nItem is shared by every block, so each
' block must advance it after writing its row, or the next block overwrites it.
Imports System.IO
Imports bdParlamento
Imports DevExpress.Spreadsheet

''' <summary>The job-post retributions sheet of the person file (ucPersona.RetribucionesPuestoBasico RetribucionesPuestoBasico, moved
''' unchanged so that it runs without WPF; the screen opens the file).</summary>
Public Module RetribucionesPuestos

    ''' <summary>The post's concepts (12 or, extra, 2 payments) and the employer's contributions on the monthly base
    ''' (capped at NOM.TMXSS) with a SUMA total, written to c:\tmp\&lt;categoria&gt;_&lt;fecha&gt;.xlsx; returns that path.</summary>
    Public Function HojaPuestoBasico(bd As parlamentoEntities, cpt As PUESTOSTRABAJO) As String
        Dim oWorkbook1 As New Workbook
        oWorkbook1.CreateNewDocument()
        Dim vCategoria = cpt.TIPOSPUESTOSTRABAJO.DESCRIPCION

        ' First throws if no enumeration has this code. The cap is the numeric value 1 of that row
        ' and limits the monthly base computed after the concept loop.
        Dim vMaximo = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "NOM.TMXSS").VALORNUMERICO1

        oWorkbook1.Worksheets(0).Name = vCategoria
        With oWorkbook1.Worksheets(0)

            ' FECHAINICIO is nullable, so an empty start date gives an empty string here instead
            ' of throwing.
            .Cells("A1").Value = cpt.TIPOSPUESTOSTRABAJO.DESCRIPCION & " " & cpt.FECHAINICIO.ToString
            .Cells("A4").Value = "CONCEPTO"
            .Cells("B4").Value = "NUMERO MENSUALIDADES"
            .Cells("C4").Value = "UNIDADES"
            .Cells("D4").Value = "IMPORTE"
            .Cells("E4").Value = "TOTAL"


            .Cells("A4").Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
            .Cells("B4").Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
            .Cells("C4").Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
            .Cells("D4").Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
            .Cells("E4").Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)

            ' Data rows start at row 5, directly under the header row 4. The final SUMA range
            ' begins at E5 and relies on this.
            Dim nItem = 5
            Dim vTotal As Double = 0
            Dim vTotalExtra As Double = 0
            Dim vTotalOrdinario As Double = 0

            ' Each concept fills B with payments per year (12, or 2 when EXTRA), C with 1 unit and
            ' D with the amount. Ordinary and extra amounts are summed separately for the
            ' contribution base.
            For Each unConc In cpt.CONCEPTOSPUESTOSDETRABAJO.ToList
                .Cells("A" & nItem.ToString).Value = unConc.DESCRIPCION
                .Cells("B" & nItem.ToString).Value = 12
                If unConc.EXTRA Then
                    .Cells("B" & nItem.ToString).Value = 2
                    vTotalExtra += unConc.IMPORTE
                Else
                    vTotalOrdinario += unConc.IMPORTE
                End If
                .Cells("C" & nItem.ToString).Value = 1
                .Cells("D" & nItem.ToString).Value = unConc.IMPORTE
                .Cells("D" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                ' Column E is B times C×D rounded to 2 decimals. For example, an extra concept of
                ' 1234.567 gives 2 × 1234.57 = 2469.14.
                .Cells("E" & nItem.ToString).Formula = "=B" & nItem.ToString & "*REDONDEAR(C" & nItem.ToString & "*D" & nItem.ToString & ";2)"
                .Cells("E" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                nItem += 1
            Next
            ' The two extra payments a year spread over 12 months add extra×2/12 = extra/6 to each
            ' month. With ordinary 2000 and extra 1200, the base is 2000 + 200 = 2200, which is
            ' then capped by vMaximo and rounded to 2 decimals.
            vTotal = Math.Round(Math.Min(Double.Parse(vMaximo), Double.Parse(vTotalOrdinario + vTotalExtra / 6)), 2)

            ' First throws if the person's contract is missing. Its employer percentages decide
            ' which contribution rows appear, and each row is written only when its percentage is
            ' above zero, so the row count varies.
            Dim perCont = bd.CONTRATOS.First(Function(x) x.IDCONTRATO = cpt.PERSONAS.IDCONTRATO)
            If perCont.CONTCOMUNPORCENTEMPR > 0 Then
                .Cells("A" & nItem.ToString).Value = "COTIZACION CONTINGENCIAS COMUNES EMPRESA"
                .Cells("B" & nItem.ToString).Value = 12
                .Cells("C" & nItem.ToString).Value = Double.Parse(perCont.CONTCOMUNPORCENTEMPR)
                .Cells("D" & nItem.ToString).Value = vTotal
                .Cells("D" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                ' Contribution rows keep the percentage in C and the base in D, and E is 12 ×
                ' ROUND(C/100 × D; 2). For example, 23.6 on a base of 2200 gives 519.20 a month
                ' and 6230.40 a year.
                .Cells("E" & nItem.ToString).Formula = "=B" & nItem.ToString & "*REDONDEAR(C" & nItem.ToString & "/100*D" & nItem.ToString & ";2)"
                .Cells("E" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                nItem += 1
            End If

            ' The enumeration matched by the person's occupation id supplies two rates: value 1
            ' drives the IT row and value 2 drives the IMS row below.
            Dim perIT = bd.ENUMERACIONES.First(Function(x) x.IDENUMERACION = cpt.PERSONAS.IDOCUPACION)
            If perIT.VALORNUMERICO1 > 0 Then
                .Cells("A" & nItem.ToString).Value = "IT " & ""
                .Cells("B" & nItem.ToString).Value = 12
                .Cells("C" & nItem.ToString).Value = Double.Parse(perIT.VALORNUMERICO1)
                .Cells("D" & nItem.ToString).Value = vTotal
                .Cells("D" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                .Cells("E" & nItem.ToString).Formula = "=B" & nItem.ToString & "*REDONDEAR(C" & nItem.ToString & "/100*D" & nItem.ToString & ";2)"
                .Cells("E" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                nItem += 1
            End If

            If perIT.VALORNUMERICO2 > 0 Then
                .Cells("A" & nItem.ToString).Value = "IMS " & ""
                .Cells("B" & nItem.ToString).Value = 12
                .Cells("C" & nItem.ToString).Value = Double.Parse(perIT.VALORNUMERICO2)
                .Cells("D" & nItem.ToString).Value = vTotal
                .Cells("D" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                .Cells("E" & nItem.ToString).Formula = "=B" & nItem.ToString & "*REDONDEAR(C" & nItem.ToString & "/100*D" & nItem.ToString & ";2)"
                .Cells("E" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                nItem += 1
            End If

            If perCont.DESEMPLEOPORCENTAJEEMPRESA > 0 Then
                .Cells("A" & nItem.ToString).Value = "COTIZACION DESEMPLEO"
                .Cells("B" & nItem.ToString).Value = 12
                .Cells("C" & nItem.ToString).Value = Double.Parse(perCont.DESEMPLEOPORCENTAJEEMPRESA)
                .Cells("D" & nItem.ToString).Value = vTotal
                .Cells("D" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                .Cells("E" & nItem.ToString).Formula = "=B" & nItem.ToString & "*REDONDEAR(C" & nItem.ToString & "/100*D" & nItem.ToString & ";2)"
                .Cells("E" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                nItem += 1
            End If

            If perCont.FORMACIONPROFESIONALPORCENTAJEEMPRESA > 0 Then
                .Cells("A" & nItem.ToString).Value = "COTIZACION FORMACION PROFESIONAL"
                .Cells("B" & nItem.ToString).Value = 12
                .Cells("C" & nItem.ToString).Value = Double.Parse(perCont.FORMACIONPROFESIONALPORCENTAJEEMPRESA)
                .Cells("D" & nItem.ToString).Value = vTotal
                .Cells("D" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                .Cells("E" & nItem.ToString).Formula = "=B" & nItem.ToString & "*REDONDEAR(C" & nItem.ToString & "/100*D" & nItem.ToString & ";2)"
                .Cells("E" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                nItem += 1
            End If

            If perCont.FOGASAPORCENTAJEEMPRESA > 0 Then
                .Cells("A" & nItem.ToString).Value = "COTIZACION FOGASA"
                .Cells("B" & nItem.ToString).Value = 12
                .Cells("C" & nItem.ToString).Value = Double.Parse(perCont.FOGASAPORCENTAJEEMPRESA)
                .Cells("D" & nItem.ToString).Value = vTotal
                .Cells("D" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                .Cells("E" & nItem.ToString).Formula = "=B" & nItem.ToString & "*REDONDEAR(C" & nItem.ToString & "/100*D" & nItem.ToString & ";2)"
                .Cells("E" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""

                nItem += 1
            End If

            ' The total goes in the first free row. Its range ends at the last row written, so it
            ' covers every concept and contribution row emitted above.
            .Cells("E" & nItem.ToString).Formula = "=SUMA(E5:E" & (nItem - 1).ToString & ")"
            .Cells("E" & nItem.ToString).NumberFormat = "#,##0.00 ""€"""
            .Cells("E" & nItem.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)

        End With

        ' Year, month and day are concatenated without zero padding, so month 3 and day 5 give
        ' "35" after the year. FECHAINICIO.Value throws when the start date is empty.
        Dim Fichero = "c:\tmp\" & vCategoria & "_" & cpt.FECHAINICIO.Value.Year & cpt.FECHAINICIO.Value.Month & cpt.FECHAINICIO.Value.Day & ".xlsx"
        ' WriteAllBytes replaces any existing file with the same name, and it throws if the c:\tmp
        ' folder does not exist.
        File.WriteAllBytes(Fichero, oWorkbook1.SaveDocument(DocumentFormat.Xlsx))
        Return Fichero

    End Function

End Module
