Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>One value of a block: Codigo (e.g. "$001") is replaced by Valor in the block's text.</summary>
Public Class ParametroXHTML
    Public Property Codigo As String
    Public Property Valor As String
End Class

''' <summary>One copy of the template block NombreBloque, with its values (empty slots are allowed).</summary>
Public Class BloquesXHTML
    Public Property NombreBloque As String
    Public Property Parametros As ParametroXHTML()
End Class

''' <summary>
''' Fills an XHTML template (UTF-8 text) made of a head, named blocks and a tail. A block is written
''' in the template between the comments &lt;!--BLOQUE NAME--&gt; and &lt;!--FIN NAME--&gt;. The result is
''' the head (text before the first block), then one copy of the named block for each entry of Bloques,
''' in their order, with each parameter code replaced by its value, then the tail (text after the last block).
''' </summary>
Public Class xhtml

    Private Shared ReadOnly Bloque As New Regex("<!--BLOQUE (\w+)-->(.*?)<!--FIN \1-->", RegexOptions.Singleline)

    Public Shared Sub CrearXHTML(ByVal Plantilla As Byte(), ByVal FicheroDestino As String, ByVal Bloques As BloquesXHTML())
        Dim texto = New UTF8Encoding(False).GetString(Plantilla).TrimStart(ChrW(&HFEFF))
        Dim encontrados = Bloque.Matches(texto)
        If encontrados.Count = 0 Then Throw New ArgumentException("La plantilla no tiene bloques")
        Dim definiciones As New Dictionary(Of String, String)
        For Each m As Match In encontrados
            definiciones(m.Groups(1).Value) = m.Groups(2).Value
        Next
        Dim primero = encontrados(0)
        Dim ultimo = encontrados(encontrados.Count - 1)
        Dim salida As New StringBuilder(texto.Substring(0, primero.Index))
        For Each b In Bloques
            If Not definiciones.ContainsKey(b.NombreBloque) Then Throw New ArgumentException("La plantilla no tiene el bloque " & b.NombreBloque)
            Dim parte As New StringBuilder(definiciones(b.NombreBloque))
            If b.Parametros IsNot Nothing Then
                For Each p In b.Parametros
                    If p IsNot Nothing Then parte.Replace(p.Codigo, If(p.Valor, ""))
                Next
            End If
            salida.Append(parte.ToString())
        Next
        salida.Append(texto.Substring(ultimo.Index + ultimo.Length))
        File.WriteAllText(FicheroDestino, salida.ToString(), New UTF8Encoding(False))
    End Sub

End Class
