Imports bdParlamento
Imports norbeno

Namespace Calculos
    Partial Public Class IRPF
        Implements zendaVex.IVentanaProgreso
        ' Backing field typed Object: the class then loads where WPF is absent (engine tests under Mono).
        Private _VentanaProgreso As Object
        Private Property VentanaProgreso As zendaVex.VentanaProgreso Implements zendaVex.IVentanaProgreso.VentanaProgreso
            Get
                ' The cast always succeeds, since the setter accepts only VentanaProgreso values;
                ' an unset field gives Nothing rather than an error.
                Return CType(_VentanaProgreso, zendaVex.VentanaProgreso)
            End Get
            Set(value As zendaVex.VentanaProgreso)
                _VentanaProgreso = value
            End Set
        End Property
        Friend Property ex As Exception Implements zendaVex.IVentanaProgreso.ex
        Private Property bdp As Datos.BBDD
        Private Property ListaPersonas As List(Of Integer)
        Private Property FicheroXML As String
        ''' <summary>
        ''' Friend rather than Private, so other code in the assembly can read these records
        ''' directly, unlike the private properties above.
        ''' </summary>
        Friend IRPFSGenerados As List(Of HISTORICOIRPF)
    End Class
End Namespace
