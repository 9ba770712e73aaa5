' Builds a spreadsheet from the payslip lines of the chosen payrolls and staff types, with one row
' per person and payroll and one column per pay concept, and saves it as a timestamped xlsx file.
' A template workbook supplies the formats. The concept columns are created first from the grouped
' lines, and each description's column is recorded in Conceptos. The line loop then looks up each
' line's column there. The row counter moves on whenever the person or the payroll id changes, so
' the lines must be sorted so that each person's lines for one payroll are contiguous.
Imports bdParlamento

''' <summary>The persons x concepts workbook of ucExcelNomPerConc.generaexcelnom, moved there unchanged, WPF-free.</summary>
Public Module ExcelNomPerConc

    ''' <summary>Writes the workbook of the payrolls ns and staff types tp into sDirectorio (ending in a separator); returns its path.</summary>
    Public Function GeneraExcel(bd As parlamentoEntities, ns As List(Of Integer), sDirectorio As String, tp As List(Of Integer)) As String
        Dim Documento As New DevExpress.Spreadsheet.Workbook

        ' The template with code PLREAT must exist, or First throws. It is read as legacy xls, and
        ' column D of its first sheet supplies the formats that are copied to the headers and the
        ' concept columns.
        Documento.LoadDocument(bd.PLANTILLAS.First(Function(x) x.CODIGO = "PLREAT").FICHEROS.FICHERO, DevExpress.Spreadsheet.DocumentFormat.Xls)

        ' Only ordinary payslips are taken: payslips flagged ESLIQUIDACIONDIPUTADO are left out.
        Dim nominastri As List(Of NOMINATRABAJADORLINEA) = ((From n As NOMINATRABAJADORLINEA In bd.NOMINATRABAJADORLINEA Where (ns.Contains(n.NOMINATRABAJADORCABECERA.IDNOMINA) AndAlso tp.Contains(n.NOMINATRABAJADORCABECERA.IDTIPOPERSONA) AndAlso n.NOMINATRABAJADORCABECERA.ESLIQUIDACIONDIPUTADO = False)).OrderBy(Function(x) x.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOS).ThenBy(Function(x) x.NOMINATRABAJADORCABECERA.PERSONAS.NOMBRE).ThenBy(Function(x) x.NOMINATRABAJADORCABECERA.NOMINAS.AÑO).ThenBy(Function(x) x.NOMINATRABAJADORCABECERA.NOMINAS.MES)).ToList
        ' Column indexes are zero-based, so 3 is column D, the first concept column after NIF,
        ' name and payroll in columns A to C.
        Dim col As Integer = 3

        Dim Conceptos As New List(Of Conposi)
        ' There is one column per distinct concept description, in ORDEN and then description
        ' order. GroupBy keeps the order of first appearance, so a description found under several
        ' ORDEN values is placed by its lowest one.
        For Each concept In nominastri.OrderBy(Function(x) x.CONCEPTOSGENERALES.ORDEN).ThenBy(Function(x) x.CONCEPTOSGENERALES.DESCRIPCION).GroupBy(Function(x) x.CONCEPTOSGENERALES.DESCRIPCION)
            Documento.Worksheets(0).Cells(0, col).Value = concept.Key
            Dim c As New Conposi
            c.Concepto = concept(0).CONCEPTOSGENERALES.DESCRIPCION
            c.Indice = col
            Conceptos.Add(c)

            Documento.Worksheets(0).Columns(col).WidthInCharacters = 20
            ' Each concept column takes column D's formats, so every concept column looks like the
            ' template's first data column.
            Documento.Worksheets(0).Columns(col).CopyFrom(Documento.Worksheets(0).Columns("D"), DevExpress.Spreadsheet.PasteSpecial.Formats)
            ' Deduction concepts get a red header, and their values are also written in red below.
            If concept(0).CONCEPTOSGENERALES.DEDUCCIONES Then Documento.Worksheets(0).Cells(0, col).Font.Color = Drawing.Color.Red

            col += 1
        Next

        ' IDNOMINAS is added as the last key so that one person's lines for one payroll stay
        ' together even when two payrolls share a year and month. The row logic below depends on
        ' that.
        nominastri = nominastri.OrderBy(Function(x) x.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOS).ThenBy(Function(x) x.NOMINATRABAJADORCABECERA.PERSONAS.NOMBRE).ThenBy(Function(x) x.NOMINATRABAJADORCABECERA.NOMINAS.AÑO).ThenBy(Function(x) x.NOMINATRABAJADORCABECERA.NOMINAS.MES).ThenBy(Function(x) x.NOMINATRABAJADORCABECERA.NOMINAS.IDNOMINAS).ToList

        ' At least one line must have matched, or element 0 does not exist. año holds the payroll
        ' id of the current row, and Trabajador holds its person.
        Dim año As Integer = nominastri(0).NOMINATRABAJADORCABECERA.NOMINAS.IDNOMINAS
        Dim Trabajador As String = nominastri(0).NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
        'sobrescribimos la cabecera
        Documento.Worksheets(0).Cells("A1").Value = "NIF"
        Documento.Worksheets(0).Columns("A").WidthInCharacters = 10
        ' Header cells A1 to C1 take the format of D1, the first concept header.
        Documento.Worksheets(0).Cells("A1").CopyFrom(Documento.Worksheets(0).Cells("D1"), DevExpress.Spreadsheet.PasteSpecial.Formats)
        Documento.Worksheets(0).Cells("B1").Value = "APELLIDOS"
        Documento.Worksheets(0).Columns("B").WidthInCharacters = 30
        Documento.Worksheets(0).Cells("B1").CopyFrom(Documento.Worksheets(0).Cells("D1"), DevExpress.Spreadsheet.PasteSpecial.Formats)
        Documento.Worksheets(0).Cells("C1").Value = "NOMINA"
        Documento.Worksheets(0).Columns("C").WidthInCharacters = 40
        Documento.Worksheets(0).Cells("C1").CopyFrom(Documento.Worksheets(0).Cells("D1"), DevExpress.Spreadsheet.PasteSpecial.Formats)

        ' Row 1 holds the headers, so data starts in row 2.
        Dim fila As Integer = 2
        For Each it In nominastri
            ' Rows alternate in colour: when fila is even, (fila + 1) Mod 2 is 1 and the row turns
            ' LightCyan, while odd rows stay LightBlue. The fill always reaches column AZ,
            ' whatever the number of concepts.
            Documento.Worksheets(0).Range("A" & fila.ToString & ":" & "AZ" & fila.ToString).FillColor = System.Drawing.Color.LightBlue
            If (fila + 1) Mod 2 <> 0 Then Documento.Worksheets(0).Range("A" & fila.ToString & ":" & "AZ" & fila.ToString).FillColor = System.Drawing.Color.LightCyan

            ' A new person or a new payroll id moves output to the next row, and if both change at
            ' once the row advances by two. Example: one person's lines for payrolls 10 and 11
            ' fill rows 2 and 3.
            If Trabajador <> it.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE Then
                fila += 1
                Trabajador = it.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
            End If

            If Not año = it.NOMINATRABAJADORCABECERA.NOMINAS.IDNOMINAS Then
                fila += 1
                año = it.NOMINATRABAJADORCABECERA.NOMINAS.IDNOMINAS
            End If
            Documento.Worksheets(0).Cells("A" & fila.ToString).Value = it.NOMINATRABAJADORCABECERA.PERSONAS.NIF
            Documento.Worksheets(0).Cells("B" & fila.ToString).Value = it.NOMINATRABAJADORCABECERA.PERSONAS.APELLIDOSNOMBRE
            Documento.Worksheets(0).Cells("C" & fila.ToString).Value = it.NOMINATRABAJADORCABECERA.NOMINAS.DESCRIPCION

            ' First always finds a match, because the columns were built from these same lines.
            Dim IndCol As String = Conceptos.First(Function(x) x.Concepto = it.CONCEPTOSGENERALES.DESCRIPCION).Indice
            If it.CONCEPTOSGENERALES.RETRIBUCIONES Then
                ' Cells(row, column) is zero-based, so fila - 1 is the same sheet row as the
                ' address "A" & fila. Concepts that are not retributions show their deduction
                ' total, in red.
                Documento.Worksheets(0).Cells(fila - 1, CInt(IndCol)).Value = it.TOTALRETRIBUCIONES
            Else
                Documento.Worksheets(0).Cells(fila - 1, CInt(IndCol)).Value = it.TOTALDEDUCCIONES
                Documento.Worksheets(0).Cells(fila - 1, CInt(IndCol)).Font.Color = Drawing.Color.Red
            End If
        Next

        ' The file name ends with the current date and time as yyyyMMdd_HHmmss, each part padded
        ' with zeros. Two calls in the same second give the same path.
        sDirectorio &= "resumenpersonaapersona_conceptoaconcepto_ " & Now.Date.Year.ToString & Now.Date.Month.ToString.PadLeft(2, "0"c) & Now.Date.Day.ToString.PadLeft(2, "0"c) & "_" & Now.Hour.ToString.PadLeft(2, "0"c) & Now.Minute.ToString.PadLeft(2, "0"c) & Now.Second.ToString.PadLeft(2, "0"c) & ".xlsx"

        ' WriteAllBytes replaces any existing file, and the full path is returned to the caller.
        System.IO.File.WriteAllBytes(sDirectorio, Documento.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsx))
        Return sDirectorio
    End Function

End Module
