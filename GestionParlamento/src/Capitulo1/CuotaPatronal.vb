' One Double amount per person, identified by DNI, name and person type.
Namespace Capitulo1
Public Class CuotaPatronal
    Public Property DNI As String
    Public Property NombreApellidos As String
    Public Property TipoPersona As String
    Public Property CuotaPatronal As Double
End Class
End Namespace
