Namespace Global.zendaVex
    ''' <summary>
    ''' Named by ucPerceptores.xaml (`{x:Static Barras:WPFConClases.Barras}`, xmlns:Barras="clr-namespace:zendaVex"
    ''' without assembly, so the class is looked up in this assembly) as the content shown above its grid. Nothing
    ''' else says what it holds: the list's bars are the container's (ApLineas.ContenedorL), so it shows nothing.
    ''' </summary>
    Public Class WPFConClases
        Public Shared ReadOnly Barras As Object = Nothing
    End Class
End Namespace
