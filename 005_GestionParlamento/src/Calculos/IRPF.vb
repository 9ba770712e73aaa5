Imports bdParlamento
Imports norbeno

Namespace Calculos
    Partial Public Class IRPF
        Implements zendaVex.IVentanaProgreso
        Private Property VentanaProgreso As zendaVex.VentanaProgreso Implements zendaVex.IVentanaProgreso.VentanaProgreso
        ''' <summary>
        ''' Required by IVentanaProgreso; holds the last error for the progress window.
        ''' </summary>
        Friend Property ex As Exception Implements zendaVex.IVentanaProgreso.ex
        Private Property bdp As Datos.BBDD
        Private Property ListaPersonas As List(Of Integer)
        Private Property FicheroXML As String
        Friend IRPFSGenerados As List(Of HISTORICOIRPF)
    End Class
End Namespace
