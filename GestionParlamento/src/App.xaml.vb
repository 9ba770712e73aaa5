' Sets up the WPF application: at startup it picks a DevExpress theme from the first command-line
' argument, applies it, and switches the current thread to Spanish (Spain) culture. A dispatcher
' exception handler shows the error's message and stack trace and marks it handled.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Threading
Partial Public Class Application
    Inherits System.Windows.Application

    Private Sub App_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs)
        ' Setting Handled keeps the dispatcher running, so the app continues after the message
        ' instead of terminating.
        MsgBox("error :" & e.Exception.Message & vbCrLf & e.Exception.StackTrace)
        e.Handled = True
    End Sub

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Try
            ' Element 0 is the executable path, so the first user argument is args(1).
            Dim args As String() = Environment.GetCommandLineArgs()
            'si estamos en desarrollo no se aplica el tema dark
            If args.Length > 1 AndAlso args(1) <> "desarrollo" Then
                DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = "MetropolisDark"
                ' The result is: no argument or "desarrollo" gives Office2007Blue, "historico"
                ' replaces MetropolisDark with Office 2016 White Touch, and any other argument
                ' keeps MetropolisDark.
                If args(1) = "historico" Then
                    DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = "Office 2016 White Touch"
                End If
            Else
                DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = "Office2007Blue"
            End If
            DevExpress.Xpf.Core.ApplicationThemeHelper.UpdateApplicationThemeName()

            ' This affects only the thread running startup, for example formatting 1.5 as "1,5".
            System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("es-ES")
            System.Threading.Thread.CurrentThread.CurrentUICulture = CultureInfo.CreateSpecificCulture("es-ES")

        Catch ex As Exception
            ' Errors are only reported, so startup still continues.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error Applicaction_Startup")

        End Try
    End Sub

    Private Sub OnAppStartup_UpdateThemeName(sender As Object, e As StartupEventArgs)
        Try
            DevExpress.Xpf.Core.ApplicationThemeHelper.UpdateApplicationThemeName()
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error")
        End Try
    End Sub
End Class
