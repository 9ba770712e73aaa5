Imports System.Runtime.CompilerServices
Imports System.Text

Namespace Extensiones

    Public Module StringExtensions

        ''' <summary>
        ''' Replaces each character of Origen with the one at the same place in Destino, then turns every
        ''' character that is not in Permitidos (nor a space) into a space.
        ''' </summary>
        <Extension()>
        Public Function ConvierteAAlfanumerico(ByVal Texto As String, ByVal Origen As String, ByVal Destino As String, ByVal Permitidos As String) As String
            If Texto Is Nothing Then Return Nothing
            Dim Resultado As New StringBuilder(Texto.Length)
            For Each c As Char In Texto
                Dim i = Origen.IndexOf(c)
                If i >= 0 AndAlso i < Destino.Length Then c = Destino(i)
                Resultado.Append(If(c = " "c OrElse Permitidos.IndexOf(c) >= 0, c, " "c))
            Next
            Return Resultado.ToString
        End Function

    End Module

End Namespace
