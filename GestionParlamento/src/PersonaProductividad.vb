''' <summary>
''' Plain data record with no behaviour, holding a person's identity, two dates and two productivity
''' figures.
''' </summary>
Public Class PersonaProductividad
    Public Property NIF As String
    Public Property Nombre As String
    Public Property Tipo As String
    Public Property FechaAlta As Date
    ''' <summary>
    ''' Nullable, unlike FechaAlta, so a record may have no value for this date.
    ''' </summary>
    Public Property FechaBaja As Date?
    Public Property ProductividadMes3 As Double
    Public Property ProductividadMes9 As Double
End Class
