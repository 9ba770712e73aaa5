Imports bdParlamento
Imports DevExpress.Spreadsheet

' The handler apCL_Cargado wires to the "Calcular" button; no other file has it.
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
            Dim wb = AccionesNominas.HojaProductividad(bd, idNomina, CDbl(If(teImporteSemestreProductividad.EditValue, 0)), fi, ff)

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
