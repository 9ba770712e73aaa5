''' <summary>The payer (debtor) of a SEPA 34.14 transfer file.</summary>
Public Class Ordenante
    Public Property NOMBRE As String
    Public Property DOMICILIO As String
    Public Property NUMERO As String
    Public Property CPO As String
    Public Property CIUDAD As String
    Public Property PAIS As String
    Public Property CIF As String
    Public Property SUFIJO As String
    Public Property IBAN As String
    Public Property BIC As String
    Public Property EnElMismoDia As Boolean
End Class

''' <summary>A payee (creditor) of a SEPA 34.14 transfer file: one transfer.</summary>
Public Class Beneficiario
    Public Property NOMBRE As String
    Public Property CIF As String
    Public Property IBAN As String
    Public Property BIC As String
    Public Property ImporteTransferencia As Decimal
    Public Property IdentificacionPago As String
    Public Property IdentificacionPagoFichero As String
    Public Property Proposito As String
End Class
