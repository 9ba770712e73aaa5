' Exports the 2017 pay sheet for the given year and then opens the resulting file with its
' associated program. Any failure is shown in a message box and then rethrown, and an active
' splash screen is closed on every exit path.
Imports GestionParlamento.tsFunciones
Imports System.Data
Imports System.Data.Objects

Imports DevExpress.Xpf
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Dialogs
Imports DevExpress.XtraPrinting
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.XtraRichEdit
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.Frames
Imports System.IO


Imports bd = bdParlamento

Partial Public Class ucRetribucionesCobradasEnUnAño
    Inherits System.Windows.Controls.UserControl


#Region "Retribuciones recibidas en 2017"

    Private Shared Sub RetribucionesTotales2017(bd As bdParlamento.parlamentoEntities, año As Integer)
        ' The sheet is built and written by RetribucionesCobradas.RetribucionesTotales2017 (this routine's code, moved
        ' there unchanged); the file is opened here.
        Try
            RetribucionesCobradas.RetribucionesTotales2017(bd, año)
            ' The path is fixed and must match the file written by the call above, or the start
            ' fails.
            System.Diagnostics.Process.Start("c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls")

        Catch ex As Exception
            ' Closed before the message box is shown. The IsActive checks here and in Finally keep
            ' it from being closed twice.
            If (DXSplashScreen.IsActive) Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
            ' The original exception is kept as the inner exception, so callers still receive the
            ' failure after the user has seen it.
            Throw New Exception(ex.Message, ex)
        Finally
            If (DXSplashScreen.IsActive) Then
                DXSplashScreen.Close()
            End If

        End Try

    End Sub

#End Region


End Class
