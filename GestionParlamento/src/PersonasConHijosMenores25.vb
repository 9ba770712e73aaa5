''' <summary>
''' Carries a person's DNI, name and a count of children.
''' </summary>
Public Class PersonasConHijosMenores25

    Public Property DNI As String

    Public Property Nombre As String

    Public Property NumeroHijos As Integer

End Class
