' Part of a WPF user control that supplies two shared helpers, Peralta and Perbaja, which each
' pass a start date, end date and database context straight to the matching DatosPagas function
' and return its result unchanged. It also holds a routine that sets up a euro number format and a
' set of colours for a spreadsheet workbook.
Imports DevExpress.Spreadsheet
Imports System.Windows.Threading
Imports DevExpress.Office.Utils
Imports bdParlamento
Imports DevExpress.Office.DrawingML
Imports DevExpress.Spreadsheet.Functions
Imports DevExpress.XtraRichEdit.Fields.Expression
Imports DevExpress.Drawing.Printing
Imports System.Drawing

Partial Public Class ucCalculoparapagas
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApCabLin

    'Funcion para rellenar los 4 tramos
    Private Sub RellenaTramo(ByVal Lisper As List(Of NOMINATRABAJADORCABECERA), ByVal Linea As Integer, wb As Workbook, ByVal LinTotDevFun As Integer, DiasProd As Integer, LineaIniSum As Integer)

        'Formato euros
        Dim FormatoEuros As String = "#,##0.00 ""€"""

        'Colores
        Dim RojoMas As Color = Color.FromArgb(255, 255, 0, 0)
        ' Each colour is fully opaque (alpha 255) and given as red, green and blue components.
        Dim Verdeclaro As Color = Color.FromArgb(255, 146, 208, 80)
        Dim Amarillo As Color = Color.FromArgb(255, 255, 255, 0)
        Dim VerdeOsc As Color = Color.FromArgb(255, 0, 176, 80)
        Dim NaranjaOsc As Color = Color.FromArgb(255, 255, 192, 0)
        Dim AzulClaro As Color = Color.FromArgb(255, 0, 176, 240)
        Dim MorOsc As Color = Color.FromArgb(255, 112, 45, 160)
        Dim NaranjaClaroCab As Color = Color.FromArgb(255, 255, 242, 204)
        Dim VerdeClaroCab As Color = Color.FromArgb(255, 198, 224, 180)
        ' Same components as RojoMas (255, 0, 0), so both give identical pure red.
        Dim RojoMasCabSuma As Color = Color.FromArgb(255, 255, 0, 0)
        Dim GrisSuma As Color = Color.FromArgb(255, 192, 192, 192)
        Dim GrisNeutro As Color = Color.FromArgb(255, 231, 230, 230)

    End Sub

    ''' <summary>
    ''' With no As clause the result is typed Object, so callers must cast whatever
    ''' DatosPagas.Peralta returns.
    ''' </summary>
    Public Shared Function Peralta(fi As Date, ff As Date, bd As parlamentoEntities)
        Return DatosPagas.Peralta(fi, ff, bd)
    End Function

    ''' <summary>
    ''' Like Peralta, this returns Object and adds no logic around DatosPagas.Perbaja.
    ''' </summary>
    Public Shared Function Perbaja(fi As Date, ff As Date, bd As parlamentoEntities)
        Return DatosPagas.Perbaja(fi, ff, bd)
    End Function
End Class
