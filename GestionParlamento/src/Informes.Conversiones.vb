Partial Public Class Informes

    ''' <summary>A value of the summaries as Double (Informes.ResumenNomina calls CDouble): an empty value (Nothing) is 0.</summary>
    Private Shared Function CDouble(ByVal Valor As Object) As Double
        If Valor Is Nothing Then Return 0
        Return CDbl(Valor)
    End Function

End Class
