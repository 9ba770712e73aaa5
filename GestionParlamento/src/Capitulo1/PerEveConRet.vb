' An integer count and post name with three Double amounts: Sueldo, ComEsp and ComDes.
Namespace Capitulo1
Public Class PerEveConRet
    Public Property NumPer() As Integer
    Public Property PuestoTrabajo() As String
    Public Property Sueldo() As Double
    Public Property ComEsp() As Double
    Public Property ComDes() As Double
End Class
End Namespace
