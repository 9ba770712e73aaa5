''' <summary>
''' A description and its value, for lookup lists (GestionParlamento's ucPersona.Acciones, ucPersonaControlHorario: List(Of DescripcionValor)).
''' </summary>
Public Class DescripcionValor
    Public Property Descripcion As String
    Public Property Valor As Object
End Class
