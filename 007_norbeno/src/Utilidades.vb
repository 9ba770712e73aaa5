Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Partial Public Class Utilidades

    ''' <summary>Writes an object as XML (UTF-8) to a file, replacing it.</summary>
    Public Shared Sub serializar(ByVal Objeto As Object, ByVal Fichero As String)
        Dim Serializador As New XmlSerializer(Objeto.GetType)
        Using Escritor = XmlWriter.Create(Fichero, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False), .Indent = True})
            Serializador.Serialize(Escritor, Objeto)
        End Using
    End Sub

End Class
