Imports DevExpress.Xpf.Core

Partial Public Class GeneraXHTMLPicadasEF

    ''' <summary>
    ''' Shows the splash screen of interactive runs. Kept apart from Generar (whose line 19 called it
    ''' directly) so that Generar's body names no WPF type and can be compiled where WPF is absent.
    ''' </summary>
    Private Sub MuestraSplash()
        DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)(startupLocation:=System.Windows.WindowStartupLocation.CenterScreen)
    End Sub

End Class
