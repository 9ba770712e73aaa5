' Same shape as PerEveConRet, but with a single OtroComp amount beside Sueldo.
Namespace Capitulo1
Public Class RetDip
    Public Property NumPer() As Integer
    Public Property PuestoTrabajo() As String
    Public Property Sueldo() As Double
    Public Property OtroComp() As Double
End Class
End Namespace
