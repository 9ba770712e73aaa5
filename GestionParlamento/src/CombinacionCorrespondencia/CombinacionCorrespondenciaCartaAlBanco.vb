' Carries one bank letter's values as auto-implemented string properties, with no validation or
' logic.
Imports System.Data.Entity.Core.Common.CommandTrees.ExpressionBuilder

Namespace CombinacionCorrespondencia
Public Class CombinacionCorrespondenciaCartaAlBanco

    Public Property TipoPersonal As String
    ''' <summary>
    ''' The amount in figures and the amount in words are separate strings, and nothing here keeps
    ''' them consistent.
    ''' </summary>
    Public Property ImporteNumero As String
    Public Property ImporteLetra As String
    Public Property Iban As String
    Public Property FechaEmision As String
    Public Property FechaEjecucion As String
    Public Property FirmaIzquierda As String
    Public Property FirmaDerecha As String
    Public Property MesNomina As String

End Class
End Namespace
