''' <summary>General helpers called as clFuncionesGenericas.X (ucDocumentosFirmadoc).</summary>
Public Class clFuncionesGenericas

    ''' <summary>The Spanish name of the month of a date (the same text as the MesCastellano extension).</summary>
    Public Shared Function MesEnCastellano(ByVal Fecha As Date) As String
        Return Extensiones.DateTimeExtensions.MesCastellano(Fecha)
    End Function

End Class
