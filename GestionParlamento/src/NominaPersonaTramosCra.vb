Namespace Calculos
    ''' <summary>
    ''' A person's CRA check (ucGenerarFicheroSILTRA.FicheroCRA fills it, Informes.ListadotramosCRA prints it): contribution
    ''' base of the payslip, sum of the CRA amounts sent, their difference, the difference up to the ceiling and a message.
    ''' </summary>
    Public Class NominaPersonaTramosCra
        Public Property NombreCompleto As String
        Public Property NumeroAfiliacion As String
        Public Property BaseCot As Double
        Public Property SumTraInc As Double
        Public Property Diferencia As Double
        Public Property DiferenciaAlTope As Double
        Public Property Mensaje As String
        Public Property TramosCra As New List(Of DatosFicherosCra)
    End Class
End Namespace
