' Builds a workbook of pay data for the chosen start and end dates, writes it as an XLS file to a
' fixed path and opens that file, reporting any failure in a message box.
Imports System.Runtime.CompilerServices
Imports zendaVex
Imports bdParlamento
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports System.Linq.Expressions
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Helpers
Imports DevExpress.Spreadsheet
Imports System.IO
Imports Color = System.Drawing.Color

Partial Public Class ucCalculoparapagas
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApCabLin


    Private Sub Calcular_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            Dim ffin, finicio As Date
            ' CDate throws if an editor is empty or holds no date, and the Catch reports it.
            finicio = CDate(deFechaInicio.EditValue)
            ffin = CDate(deFechaFin.EditValue)

            Dim workbook As Workbook = DatosPagas.GeneraLibro(bd, finicio, ffin)
            Dim fechainicio = Me.deFechaInicio
            Dim fechafin = Me.deFechaFin

            Dim tem = "c:\tmp\datosparalapaga.xls"
            ' WriteAllBytes overwrites any earlier file at this path, and the folder must already
            ' exist.
            File.WriteAllBytes(tem, workbook.SaveDocument(DocumentFormat.Xls))
            Process.Start(tem)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

End Class
