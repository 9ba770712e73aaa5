' Builds the loan-balance spreadsheet for one payroll and returns the path of the .xls it writes.
' It takes the payroll's payslip lines whose description contains PRESTAMO and looks up each
' person's loan amortization for the payroll month. It then fills a template: every loan goes in
' columns A–C, and loans begun in the payroll year after January also go in E–F with a highlighted
' fill. Total, closed-year and current-year formula rows close the sheet.
Imports bdParlamento
Imports norbeno.Extensiones
Imports DevExpress.Spreadsheet
Imports System.Drawing

''' <summary>
''' The loan balances sheet of ucSaldoDePrestamos.SaldoDePrestamos_ItemClick, moved here unchanged up to the
''' file written to c:\tmp, so that it runs where WPF is absent; the screen opens the file whose path this returns.
''' </summary>
Public Module SaldoPrestamos

    ''' <summary>
    ''' Header, month, year and file name all come from mia(0), so a payroll with no matching
    ''' payslip lines throws at the first mia(0) access.
    ''' </summary>
    Public Function GeneraSaldoPrestamos(bd As parlamentoEntities, idNomina As Integer) As String
        Dim mesNomina As Integer
        Dim añoNomina As Integer

        Dim color1 As Color = Color.FromArgb(255, 217, 217, 212)

#Disable Warning BC42105 ' La función en la que se usa la expresión lambda no devuelve un valor en todas las rutas de código
#Disable Warning BC42106 ' Se ha usado una expresión Function en el lugar de un nombre de tipo. ¿Quería usar Group Join?
        ' Filters in the database, then sorts in memory by the person's name; a person with
        ' several PRESTAMO lines gets one row per line.
        Dim mia = (From x In bd.NOMINATRABAJADORPAGOESPECIE
                   Where x.DESCRIPCION.Contains("PRESTAMO") = True And x.NOMINATRABAJADORCABECERA.IDNOMINA = idNomina).ToList.OrderBy(Function(x) x.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE)
#Enable Warning BC42106 ' Se ha usado una expresión Function en el lugar de un nombre de tipo. ¿Quería usar Group Join?
#Enable Warning BC42105 ' La función en la que se usa la expresión lambda no devuelve un valor en todas las rutas de código

        ' First throws when no template has code LISAPR; the bytes are loaded as Xls and only the
        ' first sheet is filled.
        Dim datosPlantilla As [Byte]() = bd.PLANTILLAS.First(Function(x) x.CODIGO = "LISAPR").FICHEROS.FICHERO
        Dim workbook As New DevExpress.Spreadsheet.Workbook
        workbook.LoadDocument(datosPlantilla, DevExpress.Spreadsheet.DocumentFormat.Xls)
        workbook.Worksheets(0).Name = "LISTADO SALDO DE PRESTAMO"
        ' The title appends the first ten characters of the payroll end date's default string
        ' form.
        workbook.Worksheets(0).Cells("B3").Value = "SALDO DE PRESTAMOS A " & mia(0).NOMINATRABAJADORCABECERA.NOMINAS.FECHAFIN.ToString.Substring(0, 10)

        ' Both lists start at template row 7 and advance independently: rowIndex for every loan
        ' (A–C), filaPrestamosAcr only for highlighted ones (E–F).
        Dim rowIndex As Integer = 7
        Dim filaPrestamosAcr As Integer = 7

        Dim sumaPrestamos As Double = 0
        Dim sumaPrestamosAcr As Double = 0

        ' The month and year of the first payslip drive every person's amortization lookup.
        mesNomina = mia(0).NOMINATRABAJADORCABECERA.MESNOMINA
        añoNomina = mia(0).NOMINATRABAJADORCABECERA.AÑONOMINA

        For Each item In mia
            workbook.Worksheets(0).Cells("A" & rowIndex.ToString).Value = item.NOMINATRABAJADORCABECERA.PERSONAS.NIF
            workbook.Worksheets(0).Cells("B" & rowIndex.ToString).Value = item.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE

            Dim idPersona As Integer = item.NOMINATRABAJADORCABECERA.IDPERSONA

            ' Picks this person's amortization for the payroll month from the loan that started
            ' latest; First throws if the person has none that month, and .Value throws when
            ' SALDORESTANTE is empty.
            Dim soa As Double = CDbl((From x In bd.AMORTIZACIONESPRESTAMOS
                                      Where x.PRESTAMOS.IDPERSONA = idPersona _
                                          And x.MES = mesNomina _
                                          And x.AÑO = añoNomina).OrderByDescending(Function(x) x.PRESTAMOS.FECHAINICIO).First.SALDORESTANTE.Value)

            ' The same query again, read for the start date of that same loan.
            Dim soap As DateTime = (From x In bd.AMORTIZACIONESPRESTAMOS
                              Where x.PRESTAMOS.IDPERSONA = idPersona _
                                  And x.MES = mesNomina _
                                  And x.AÑO = añoNomina).OrderByDescending(Function(x) x.PRESTAMOS.FECHAINICIO).First.PRESTAMOS.FECHAINICIO

            ' A loan counts as current-year when it started in the payroll's start year in
            ' February or later; e.g. for a payroll starting in June of year Y, a loan from March
            ' of Y is highlighted and listed in E–F, while one from January of Y or from Y−1 is
            ' not.
            If soap.Year = mia(0).NOMINATRABAJADORCABECERA.NOMINAS.FECHAINICIO.Value.Year And soap.Month > 1 Then

                workbook.Worksheets(0).Cells("B" & rowIndex.ToString).Fill.BackgroundColor = color1
                workbook.Worksheets(0).Cells("C" & rowIndex.ToString).Fill.BackgroundColor = color1

                workbook.Worksheets(0).Cells("E" & filaPrestamosAcr.ToString).Value = item.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
                workbook.Worksheets(0).Cells("F" & filaPrestamosAcr.ToString).Value = soa
                workbook.Worksheets(0).Cells("F" & filaPrestamosAcr.ToString).NumberFormat = "#,##0.00 ""€"""
                workbook.Worksheets(0).Range("E" & filaPrestamosAcr.ToString & ":" & "F" & filaPrestamosAcr.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)
                workbook.Worksheets(0).Cells("E" & filaPrestamosAcr.ToString).Fill.BackgroundColor = color1
                workbook.Worksheets(0).Cells("F" & filaPrestamosAcr.ToString).Fill.BackgroundColor = color1

                filaPrestamosAcr += 1
            End If
            ' Column AA keeps the loan's start date for every row.
            workbook.Worksheets(0).Cells("AA" & rowIndex.ToString).Value = soap

            workbook.Worksheets(0).Cells("C" & rowIndex.ToString).Value = soa
            workbook.Worksheets(0).Cells("C" & rowIndex.ToString).NumberFormat = "#,##0.00 ""€"""

            workbook.Worksheets(0).Range("A" & rowIndex.ToString & ":" & "C" & rowIndex.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

            rowIndex += 1
        Next

        ' Only in a December payroll, loans whose start date is exactly 1 January of the next year
        ' are appended after the amortized ones, with their SALDO as balance.
        Dim fechaPrestamosIncluidos As New DateTime(añoNomina + 1, 1, 1)

        If mesNomina = 12 And bd.PRESTAMOS.Any(Function(x) x.FECHAINICIO = fechaPrestamosIncluidos) Then
            For Each regPre In (From x In bd.PRESTAMOS
                       Where x.FECHAINICIO = fechaPrestamosIncluidos).ToList

                workbook.Worksheets(0).Cells("A" & rowIndex.ToString).Value = regPre.PERSONAS.NIF
                workbook.Worksheets(0).Cells("B" & rowIndex.ToString).Value = regPre.PERSONAS.APELLIDOSNOMBRE

                Dim sum As Double = regPre.SALDO

                Dim fei As Date = regPre.FECHAINICIO
                ' Same current-year test as above, against the payroll start year.
                If fei.Year = mia(0).NOMINATRABAJADORCABECERA.NOMINAS.FECHAINICIO.Value.Year And fei.Month > 1 Then
                    workbook.Worksheets(0).Cells("B" & rowIndex.ToString).Fill.BackgroundColor = color1
                    workbook.Worksheets(0).Cells("C" & rowIndex.ToString).Fill.BackgroundColor = color1

                    workbook.Worksheets(0).Cells("E" & filaPrestamosAcr.ToString).Value = regPre.PERSONAS.APELLIDOSNOMBRE
                    workbook.Worksheets(0).Cells("F" & filaPrestamosAcr.ToString).Value = sum
                    workbook.Worksheets(0).Cells("F" & filaPrestamosAcr.ToString).NumberFormat = "#,##0.00 ""€"""
                    workbook.Worksheets(0).Range("E" & filaPrestamosAcr.ToString & ":" & "F" & rowIndex.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)
                    workbook.Worksheets(0).Cells("E" & filaPrestamosAcr.ToString).Fill.BackgroundColor = color1
                    workbook.Worksheets(0).Cells("F" & filaPrestamosAcr.ToString).Fill.BackgroundColor = color1
                    filaPrestamosAcr += 1
                End If
                workbook.Worksheets(0).Cells("AA" & rowIndex.ToString).Value = fei
                workbook.Worksheets(0).Cells("C" & rowIndex.ToString).Value = sum
                workbook.Worksheets(0).Cells("C" & rowIndex.ToString).NumberFormat = "#,##0.00 ""€"""

                workbook.Worksheets(0).Range("A" & rowIndex.ToString & ":" & "C" & rowIndex.ToString).Borders.SetAllBorders(Color.Black, BorderLineStyle.Thin)

                rowIndex += 1
            Next
        End If
        ' A blank row separates each list from its total; e.g. ten loans fill rows 7–16, rowIndex
        ' ends at 17, and TOTAL goes to row 18 summing C7:C17.
        rowIndex += 1
        filaPrestamosAcr += 1

        workbook.Worksheets(0).Cells("B" & rowIndex.ToString).Value = "TOTAL"
        workbook.Worksheets(0).Cells("C" & rowIndex.ToString).Formula = "=SUMA(C" & (rowIndex - 1).ToString & ":C7)"
        workbook.Worksheets(0).Cells("C" & rowIndex.ToString).NumberFormat = "#,##0.00 ""€"""

        workbook.Worksheets(0).Cells("E" & filaPrestamosAcr.ToString).Value = "CORRIENTE"
        workbook.Worksheets(0).Cells("F" & filaPrestamosAcr.ToString).Formula = "=SUMA(F" & (filaPrestamosAcr - 1).ToString & ":F7)"
        workbook.Worksheets(0).Cells("F" & filaPrestamosAcr.ToString).NumberFormat = "#,##0.00 ""€"""

        rowIndex += 1
        workbook.Worksheets(0).Cells("B" & rowIndex.ToString).Value = "EJ.CERRADO"
        ' EJ.CERRADO is the overall total minus the current-year total from column F.
        workbook.Worksheets(0).Cells("C" & rowIndex.ToString).Formula = "=C" & (rowIndex - 1).ToString & "-F" & filaPrestamosAcr.ToString
        workbook.Worksheets(0).Cells("C" & rowIndex.ToString).NumberFormat = "#,##0.00 ""€"""

        rowIndex += 1
        workbook.Worksheets(0).Cells("B" & rowIndex.ToString).Value = "EJ.CORRIENTE"
        workbook.Worksheets(0).Cells("C" & rowIndex.ToString).Formula = "=F" & filaPrestamosAcr.ToString
        workbook.Worksheets(0).Cells("C" & rowIndex.ToString).NumberFormat = "#,##0.00 ""€"""

        ' The name is built from the payroll end date's month name and year, and the same
        ' expression is returned so the caller opens the file just written; WriteAllBytes replaces
        ' an existing file of that name.
        IO.File.WriteAllBytes("c:\tmp\SaldoPrestamosA" & mia(0).NOMINATRABAJADORCABECERA.NOMINAS.FECHAFIN.Value.MesCastellano.ToString & mia(0).NOMINATRABAJADORCABECERA.NOMINAS.FECHAFIN.Value.Year.ToString & ".xls", workbook.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xls))
        Return "c:\tmp\SaldoPrestamosA" & mia(0).NOMINATRABAJADORCABECERA.NOMINAS.FECHAFIN.Value.MesCastellano.ToString & mia(0).NOMINATRABAJADORCABECERA.NOMINAS.FECHAFIN.Value.Year.ToString & ".xls"
    End Function

End Module
