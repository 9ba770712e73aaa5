Imports bdParlamento
Imports DevExpress.Spreadsheet

' Issue 11 (J17): the handler apCL_Cargado wires to the "Calcular" button; no file of the first commit has it.
Partial Public Class ucCalculoProductividad

    ''' <summary>
    ''' Productivity sheet of the chosen productivity payroll: J12 = the semester amount, the civil servants' payslips from
    ''' row 14 and their total, then the labour staff's and their total (RellenaTramo writes rows, formulas and totals;
    ''' DiasProd = days from deFechaInicio to deFechaFin). Saved where the user says and opened.
    ''' Inferred: civil servants = TIPPER.FUNCIONARIO and TIPPER.INTERINO, labour staff = every other type.
    ''' </summary>
    Private Sub Calcular_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            If cbNominaProductividad.EditValue Is Nothing Then Throw New Exception("Elija primero la nómina de productividad")
            Dim idNomina As Integer = CInt(cbNominaProductividad.EditValue)
            Dim fi As Date = CDate(deFechaInicio.EditValue), ff As Date = CDate(deFechaFin.EditValue)
            Dim DiasProd As Integer = CInt((ff - fi).TotalDays) + 1
            Dim cabeceras = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina And x.ESLIQUIDACIONDIPUTADO = False).ToList
            If cabeceras.Count = 0 Then Throw New Exception("La nómina no tiene nóminas de personas")
            Dim EsFuncionario = Function(c As NOMINATRABAJADORCABECERA) c.TIPOPERSONA IsNot Nothing AndAlso (c.TIPOPERSONA.CODIGO = "TIPPER.FUNCIONARIO" Or c.TIPOPERSONA.CODIGO = "TIPPER.INTERINO")
            Dim funcionarios = cabeceras.Where(EsFuncionario).ToList
            Dim laborales = cabeceras.Where(Function(c) Not EsFuncionario(c)).ToList

            Dim wb As New Workbook()
            Dim hoja = wb.Worksheets(0)
            hoja.Cells("I12").Value = "IMPORTE SEMESTRE"
            hoja.Cells("J12").Value = CDbl(If(teImporteSemestreProductividad.EditValue, 0))
            Dim titulos = {"I13", "NOMBRE", "J13", "NIF", "K13", "TOTAL DEVENGADO", "L13", "PRORRATEO", "M13", "% PRODUCTIVIDAD", "N13", "DIAS A DEDUCIR",
                           "O13", "DIAS", "P13", "% A PERCIBIR", "Q13", "IMPORTE", "R13", "DIAS COMPLEMENTOS", "S13", "PRODUCTIVIDAD", "T13", "A PERCIBIR"}
            For i = 0 To titulos.Length - 1 Step 2
                hoja.Cells(titulos(i)).Value = titulos(i + 1)
            Next
            Dim iniFun As Integer = 14
            Dim totFun As Integer = iniFun + funcionarios.Count
            Dim iniLab As Integer = totFun + 2
            Dim totLab As Integer = iniLab + laborales.Count
            RellenaTramo(funcionarios, iniFun, wb, totFun, totLab - 1, DiasProd, iniFun)
            RellenaTramo(laborales, iniLab, wb, totFun, totLab - 1, DiasProd, iniLab)

            Dim dlg As New Microsoft.Win32.SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx", .FileName = "PRODUCTIVIDAD_" & fi.ToString("yyyyMMdd") & "_" & ff.ToString("yyyyMMdd") & ".xlsx"}
            If dlg.ShowDialog = True Then
                wb.SaveDocument(dlg.FileName, DocumentFormat.Xlsx)
                Process.Start(dlg.FileName)
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub
End Class
