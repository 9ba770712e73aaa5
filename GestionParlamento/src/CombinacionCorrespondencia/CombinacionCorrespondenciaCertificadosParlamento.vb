' Holds a certificate's body text and date as two unvalidated string properties.
Imports System.Data.Entity.Core.Common.CommandTrees.ExpressionBuilder

Namespace CombinacionCorrespondencia
Public Class CombinacionCorrespondenciaCertificadosParlamento

    Public Property Cuerpo As String
    Public Property Fecha As String

End Class
End Namespace
