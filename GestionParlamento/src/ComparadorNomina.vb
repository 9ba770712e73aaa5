''' <summary>
''' Result of comparing two payroll runs (ucComparaNominas.ObtieneDiferencias): the two payroll
''' descriptions, the kind of listing, one Cabecera per person with differences, and the totals per
''' budget line. Printed through the "COMPARADOR DE NOMINAS" / COMNOM templates.
''' </summary>
Public Class ComparadorNomina
    Public Property NominaOringen As String
    Public Property NominaDestino As String
    Public Property TipoDeListado As String
    Public Property Cabeceras As New List(Of Cabecera)
    Public Property TotalesAplicacion As New List(Of DiferenciaConceptos)
End Class

''' <summary>A person of the comparison and the concepts that differ.</summary>
Public Class Cabecera
    Public Property Nif As String
    Public Property Nombre As String
    Public Property Conceptos As New List(Of DiferenciaConceptos)
End Class

''' <summary>One differing concept (or a budget-line total): origin and destination amounts and their difference.</summary>
Public Class DiferenciaConceptos
    Public Property ApellidosNombre As String
    Public Property IdPersona As Integer
    Public Property IdNominaTrabajadorCabeceraOrigen As Integer
    Public Property IdNominaTrabajadorCabeceraDestino As Integer
    Public Property AplicacionPresupuestaria As String
    Public Property NombreConcepto As String
    Public Property ImporteOrigen As Double
    Public Property ImporteDestino As Double
    Public Property DiferenciaConcepto As Double
    Public Property Causa As String
    Public Property idconceptogeneral As Integer?
    Public Property CausasDesglose As New List(Of DesgloseConceptos)
End Class

''' <summary>A breakdown line explaining a difference (payroll name and "concept(quantity x amount=total)").</summary>
Public Class DesgloseConceptos
    Public Property NombreNomina As String
    Public Property CausaDesglose As String
End Class
