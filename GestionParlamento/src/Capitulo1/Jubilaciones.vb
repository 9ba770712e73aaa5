' Links a person's DNI and name to a single Date value.
Namespace Capitulo1
Public Class Jubilaciones
    Public Property DNI As String
    Public Property NombreApellidos As String
    Public Property FechaNacimiento As Date
End Class
End Namespace
