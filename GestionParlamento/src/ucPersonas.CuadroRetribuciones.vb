' Part of the ucPersonas control: one private routine hands an entity context, a list of integers
' and a file name to CuadroRetribuciones.CuadroRetribuciones100x100, then opens the resulting
' file. The two steps must run in that order, because the file is opened only after the call that
' writes it returns. Any exception from either step is shown to the user instead of being passed
' on.
Imports bd = bdParlamento
Imports bdP = bdParlamento
Imports zendaVex.MessageBoxWindow
Imports DevExpress.Xpf.Grid
Imports System.Data.Entity
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraRichEdit
Imports DevExpress.Xpf.Printing
Imports GestionParlamento.cMant
Imports DevExpress.Xpf.Grid.Native
Imports System.IO
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Spreadsheet.Drawings
Imports System.Drawing
Imports System.Data.Objects.DataClasses
Imports DevExpress.XtraPrinting
Imports ListadosParlamento
Imports System.Data.Objects
Imports ejBasesDatos
Imports DevExpress.XtraReports.UI
Imports DevExpress.Office.Services
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.Spreadsheet.Model
Imports System.Runtime.CompilerServices
Imports DevExpress.Xpf.LayoutControl

Partial Public Class ucPersonas
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas

    ''' <summary>
    ''' The bd and pers arguments go unchanged to the shared routine, and NombreFichero serves as
    ''' both the output path and the path that gets opened.
    ''' </summary>
    Private Sub CuadroRetribuciones100x100(bd As bdParlamento.parlamentoEntities, pers As List(Of Integer), NombreFichero As String)

        Try

            ' The table is built and written by CuadroRetribuciones.CuadroRetribuciones100x100 (this routine's lines, moved
            ' there unchanged); these five colours, WPF types that nothing uses, stay here.
            Dim color1 = System.Windows.Media.Color.FromArgb(255, 191, 191, 191)
            Dim color2 = System.Windows.Media.Color.FromArgb(255, 255, 255, 0)
            Dim color3 = System.Windows.Media.Color.FromArgb(255, 252, 228, 214)
            Dim color4 = System.Windows.Media.Color.FromArgb(255, 180, 198, 231)
            Dim color5 = System.Windows.Media.Color.FromArgb(255, 255, 255, 0)
            CuadroRetribuciones.CuadroRetribuciones100x100(bd, pers, NombreFichero)

            ' Opens the path with whatever program the shell associates with it. If the file was
            ' not produced, this throws and the Catch handles it.
            System.Diagnostics.Process.Start(NombreFichero)


        Catch ex As Exception

            ' The message and stack trace are joined with no separator. The Sub then returns
            ' normally, so the caller cannot tell that it failed.
            DXMessageBox.Show(ex.Message + ex.StackTrace, "Error")

        End Try


    End Sub


End Class
