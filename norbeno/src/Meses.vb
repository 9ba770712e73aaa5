''' <summary>The months of the year for month pickers (norbeno.Utilidades.Meses, Mes) and a month's name by number.</summary>
Partial Public Class Utilidades

    ''' <summary>A month: its number (1-12) and its Spanish name.</summary>
    Public Class Mes
        Public Property Numero As Integer
        Public Property Nombre As String
        Public Overrides Function ToString() As String
            Return Nombre
        End Function
    End Class

    ''' <summary>The twelve months, January first.</summary>
    Public Shared ReadOnly Property Meses As List(Of Mes)
        Get
            Return Enumerable.Range(1, 12).Select(Function(m) New Mes With {.Numero = m, .Nombre = MesCastellano(m)}).ToList
        End Get
    End Property

    ''' <summary>The Spanish name of month Mes (1 = "Enero" ... 12 = "Diciembre").</summary>
    Public Shared Function MesCastellano(ByVal Mes As Integer) As String
        Return Extensiones.DateTimeExtensions.MesCastellano(New Date(2000, Mes, 1))
    End Function

End Class
