' Holds the state shared by the parts of a partial class that implements IVentanaProgreso,
' exposing its progress window and exception through that interface.
Imports norbeno.Datos
Imports zendaVex

Namespace Calculos
Partial Public Class liquidaciones
    Implements zendaVex.IVentanaProgreso
    Private Property idNomina As Integer
    Private ListaPersonas As List(Of Integer)
    Private Property bbdd As BBDD
    ' Backing field typed Object: the class then loads where WPF is absent (engine tests under Mono).
    Private _VentanaProgreso As Object
    Private Property VentanaProgreso As VentanaProgreso Implements IVentanaProgreso.VentanaProgreso
        Get
            ' CType of an unset field returns Nothing, so reading before any assignment yields no
            ' window rather than failing.
            Return CType(_VentanaProgreso, VentanaProgreso)
        End Get
        Set(value As VentanaProgreso)
            _VentanaProgreso = value
        End Set
    End Property
    ''' <summary>
    ''' Satisfies the interface member while staying visible only inside this assembly.
    ''' </summary>
    Friend Property ex As Exception Implements IVentanaProgreso.ex
    Private Property GuardarEnBD As Boolean
    Public ResultadoCalculo As List(Of bdParlamento.NOMINATRABAJADORCABECERA)

End Class
End Namespace
