Imports DevExpress.Spreadsheet
Imports System.Windows.Threading

Partial Public Class ucRetribuciones100x100fondo
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas
#Region "100x100 Interfaces"

#End Region

#Region "RETRIBUCIONES TOTALES CORRESPONDIENTE A 2.017"

    ''' <summary>
    ''' Builds the yearly pay sheet for the social fund. It writes one row per selected person,
    ''' ordered by surname and name, saves the workbook and opens it.
    ''' </summary>
    Private Shared Sub RetribucionesTotales2017(bd As bdParlamento.parlamentoEntities, año As Integer)
        ' The sheet is built and written by RetribucionesFondo.RetribucionesTotales2017 (this routine's code, moved
        ' there unchanged); the file is opened here.
        Try
            RetribucionesFondo.RetribucionesTotales2017(bd, año)
            Process.Start("c:\tmp\RETRIBUCIONESPARAELFONDO2017.xls")
        Catch ex As Exception
            ' The splash screen is closed so the caller's message is not hidden behind it. The
            ' exception is then wrapped and rethrown, and the action handler shows it.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            Throw New Exception(ex.Message, ex)
        Finally
            ' Also runs on success, so the splash screen is closed on every path.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try

    End Sub

#End Region

End Class
