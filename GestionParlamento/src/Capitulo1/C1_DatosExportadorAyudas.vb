' Plain data holders with no behaviour of their own. PerGraConDisPue pairs a person's DNI and name
' with two grade strings. CuadroTrienios holds, for one person, integer counts in two parallel
' series plus two amounts and a date.
Namespace Capitulo1
Public Class PerGraConDisPue
    Public Property DNI As String
    Public Property NombreApellidos As String
    Public Property GradoConsolidado As String
    Public Property GradoPuesto As String
End Class

Public Class CuadroTrienios
    Public Property DNI As String
    Public Property NombreApellidos As String
    Public Property Grupo As String
    Public Property TipoPersona As String
    ''' <summary>
    ''' TriPar and TriAdm each hold one count per group A1, A2, B, C1, C2 and E, in the same order.
    ''' </summary>
    Public Property TriParA1 As Integer
    Public Property TriParA2 As Integer
    Public Property TriParB As Integer
    Public Property TriParC1 As Integer
    Public Property TriParC2 As Integer
    Public Property TriParE As Integer
    Public Property TriAdmA1 As Integer
    Public Property TriAdmA2 As Integer
    Public Property TriAdmB As Integer
    Public Property TriAdmC1 As Integer
    Public Property TriAdmC2 As Integer
    Public Property TriAdmE As Integer
    ''' <summary>
    ''' Amounts are Double values, not Decimal.
    ''' </summary>
    Public Property ImpTriAdm As Double
    Public Property ImpTriAdmExt As Double
    Public Property FecCumTri As Date
End Class
End Namespace
