Partial Public Class Utilidades

    ''' <summary>Writes an object as XML (UTF-8) to a file, replacing it.</summary>
    Public Shared Sub serializar(ByVal Objeto As Object, ByVal Fichero As String)
        serializar(Objeto, Fichero, True)
    End Sub

End Class
