' Holds the state of the partial Nominas class, which implements zendaVex.IVentanaProgreso.
Imports norbeno.Datos
Imports zendaVex
Imports bdParlamento

Namespace Calculos
Partial Public Class Nominas
    Implements zendaVex.IVentanaProgreso
    Private Property idNomina As Integer
    Private Property bbdd As BBDD
    Private Property VentanaProgreso As zendaVex.VentanaProgreso
    ''' <summary>
    ''' Friend rather than Private, so other code in this assembly can read the stored exception.
    ''' </summary>
    Friend Property ex As System.Exception
    Private Property GuardarEnBD As Boolean
End Class
End Namespace
