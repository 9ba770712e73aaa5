Imports norbeno.Datos
Imports zendaVex

Namespace Calculos
Partial Public Class liquidaciones
    Implements zendaVex.IVentanaProgreso
    Private Property idNomina As Integer
    Private ListaPersonas As List(Of Integer)
    Private Property bbdd As BBDD
    Private Property VentanaProgreso As VentanaProgreso
    Friend Property ex As Exception
    Private Property GuardarEnBD As Boolean
    ''' <summary>
    ''' Public field holding the computed payslip header entities, readable directly by callers.
    ''' </summary>
    Public ResultadoCalculo As List(Of bdParlamento.NOMINATRABAJADORCABECERA)

End Class
End Namespace
