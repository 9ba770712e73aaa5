' Builds the seniority workbook from the ANTIGUEDAD template stored in the database, loaded as an
' XLS file. The people are read in surname-and-name order. For each one, the start of seniority is
' moved back from the trienio date by the previous trienios on record, split into whole years and
' months up to fechaBase, and written to columns A to G of the first sheet.
Imports bdParlamento
Imports DevExpress.Spreadsheet

''' <summary>The seniority sheet of ucAntiguedad.Calcular_ItemClick, moved there unchanged, WPF-free.</summary>
Public Module HojaAntiguedad

    ''' <summary>The ANTIGUEDAD workbook: from row 11, active civil servants and interims with a trienio date, seniority at fechaBase.</summary>
    Public Function GeneraHoja(bd As parlamentoEntities, fechaBase As Date) As Workbook
        Dim fich As Byte() = bd.PLANTILLAS.First(Function(x) x.CODIGO = "ANTIGUEDAD").FICHEROS.FICHERO
        Dim Excel As New Workbook

        Excel.LoadDocument(fich, DocumentFormat.Xls)
        Excel.Worksheets(0).Name = "ANTIGUEDAD"

        Dim tipoFuncionario = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.FUNCIONARIO").IDENUMERACION
        Dim tipoInterino = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.INTERINO").IDENUMERACION
        ' And binds tighter than Or, so the four fixed NIFs are listed whatever their type,
        ' trienio date or leave date.
        Dim lp = bd.PERSONAS.Where(Function(x) (x.IDTIPO = tipoFuncionario Or x.IDTIPO = tipoInterino) And x.FECHACUMPLIMIENTOTRIENIO.HasValue And Not x.FECHABAJA.HasValue Or x.NIF = "00000001R" Or x.NIF = "00000002W" Or x.NIF = "00000003A" Or x.NIF = "00000004G").OrderBy(Function(x) x.APELLIDOS + x.NOMBRE).ToList

        ' Starts at 10 and is raised once before the loop, so the first person lands on row 11 and
        ' rows 1 to 10 keep the template's contents.
        Dim i As Integer = 10
        i += 1
        For Each it In lp
            ' Three years before the next trienio date, which is when the current trienio began.
            Dim fechaTrienio = it.FECHACUMPLIMIENTOTRIENIO.Value.AddYears(-3)
            Dim migNumTrienios As Integer
            migNumTrienios = it.TRIENIOSADMINISTRACIONA1 + it.TRIENIOSADMINISTRACIONA2 + it.TRIENIOSADMINISTRACIONB + it.TRIENIOSADMINISTRACIONC1 + it.TRIENIOSADMINISTRACIONC2 + it.TRIENIOSADMINISTRACIONE + it.TRIENIOSPARLAMENTOA1 + it.TRIENIOSPARLAMENTOA2 + it.TRIENIOSPARLAMENTOB + it.TRIENIOSPARLAMENTOC1 + it.TRIENIOSPARLAMENTOC2 + it.TRIENIOSPARLAMENTOE
            ' Each previous trienio on record, from administration or parliament and in any group,
            ' counts as three years.
            migNumTrienios = migNumTrienios * 3


            Dim FechaTrienioIncluyendoServiciosPrevios = fechaTrienio.AddYears(-migNumTrienios)

            ' Days are ignored and only years and months are compared. Example: a start of
            ' 2012-05-10 and a fechaBase of 2024-03-01 give month -2 and year 12, which the borrow
            ' below turns into 11 years and 10 months.
            Dim mesAntiguedad As Integer = fechaBase.Month - FechaTrienioIncluyendoServiciosPrevios.Month
            Dim anoAntiguedad As Integer = fechaBase.Year - FechaTrienioIncluyendoServiciosPrevios.Year

            If mesAntiguedad < 0 Then
                anoAntiguedad = anoAntiguedad - 1
                mesAntiguedad = 12 + mesAntiguedad
            End If

            Excel.Worksheets(0).Cells("A" + i.ToString).Value = it.NIF
            Excel.Worksheets(0).Cells("B" + i.ToString).Value = it.APELLIDOSNOMBRE
            Excel.Worksheets(0).Cells("C" + i.ToString).Value = it.SEXO.DESCRIPCION
            Excel.Worksheets(0).Cells("D" + i.ToString).Value = it.FECHANACIMIENTO.Value
            Excel.Worksheets(0).Cells("E" + i.ToString).Value = FechaTrienioIncluyendoServiciosPrevios
            Excel.Worksheets(0).Cells("F" + i.ToString).Value = anoAntiguedad
            Excel.Worksheets(0).Cells("G" + i.ToString).Value = mesAntiguedad

            i += 1

        Next
        Return Excel
    End Function

End Module
