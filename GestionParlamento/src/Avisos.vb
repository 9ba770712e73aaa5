Imports DevExpress.Xpf.Core

''' <summary>Messages of the moved builders (Firmadoc, Model 190), kept apart so that the builders themselves run without WPF.</summary>
Friend Module Avisos
    Friend Sub Muestra(Texto As String, Titulo As String)
        DXMessageBox.Show(Texto, Titulo)
    End Sub
    Friend Sub Estado(Texto As String)
        DXSplashScreen.SetState(Texto)
    End Sub
End Module
