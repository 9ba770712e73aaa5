''' <summary>
''' Carries one record's DNI, name, year, month, amount, and counts of months and days.
''' </summary>
Public Class Censantia


    Public Property DNI As String

    Public Property Nombre As String

    Public Property Año As Integer

    Public Property Mes As Integer

    Public Property Importe As Double

    Public Property Meses As Integer

    Public Property Dias As Integer

End Class
