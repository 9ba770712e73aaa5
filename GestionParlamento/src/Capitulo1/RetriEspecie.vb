' Keyed by DNI, name and person type, it holds three Double amounts: Seguro, Prestamo and
' IngresoAcuenta.
Namespace Capitulo1
Public Class RetriEspecie
    Public Property DNI As String
    Public Property NombreApellidos As String
    Public Property TipoPersona As String
    Public Property Seguro As Double
    Public Property Prestamo As Double
    Public Property IngresoAcuenta As Double
End Class
End Namespace
