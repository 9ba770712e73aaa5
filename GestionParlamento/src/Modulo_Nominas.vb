' Plain property holders with no logic: a letter record with recipient, address and account text,
' plus a list of contribution-account entries.
Option Explicit On
#Region "Carta SS"
Public Class CartaSS
    Property Destinatario1 As String
    Property Destinatario2 As String
    Property DireccionDestinatario As String
    Property CodigoPostalMunicipio As String
    Property CuentaCorriente As String
    Property DescripcionNomina As String
    ''' <summary>
    ''' Not created here, so it stays Nothing until a caller assigns a list.
    ''' </summary>
    Property Cuentas As List(Of CuentaCotizacionCartaSS)
End Class
Public Class CuentaCotizacionCartaSS
    Property Nomina As String
    Property CuentaCotizacion As String
    ''' <summary>
    ''' Stored as text, so callers do any parsing or formatting.
    ''' </summary>
    Property Importe As String
    Property Tipo As String
End Class
#End Region
