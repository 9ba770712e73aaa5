' Holds one month's figures as string properties with no logic, grouped into Perceptores, Base and
' Cuota values for each key.
Namespace CombinacionCorrespondencia
Public Class CombinacionCorrespondenciaModelo111

    Public Property Mes As String
    Public Property PerceptoresClaveA As String
    Public Property PerceptoresClaveF As String
    Public Property PerceptoresClaveAF As String
    Public Property PerceptoresRendimientosEspecie As String
    Public Property PerceptoresClaveG As String
    Public Property PerceptoresClaveL As String
    Public Property BaseClaveA As String
    Public Property BaseClaveF As String
    Public Property BaseClaveAF As String
    Public Property BaseRendimientosEspecie As String
    Public Property BaseClaveG As String
    Public Property BaseClaveL As String
    ''' <summary>
    ''' The Cuota group has no ClaveL counterpart, unlike the Perceptores and Base groups, so it has
    ''' only five values.
    ''' </summary>
    Public Property CuotaClaveA As String
    Public Property CuotaClaveF As String
    Public Property CuotaClaveAF As String
    Public Property CuotaRendimientosEspecie As String
    Public Property CuotaClaveG As String
    ''' <summary>
    ''' TotalParlamento is a separate string, and nothing here computes it from the other values.
    ''' </summary>
    Public Property TotalParlamento As String

End Class
End Namespace
