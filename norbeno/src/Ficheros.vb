Imports System.IO

Partial Public Class Utilidades

    ''' <summary>A new, unused file name in the temporary folder with the given extension ("pdf", "xls"...).</summary>
    Public Shared Function ObtieneFicheroAleatorio(ByVal Extension As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & "." & Extension.TrimStart("."c))
    End Function

End Class
