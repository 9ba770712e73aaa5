Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Partial Public Class Utilidades

    ''' <summary>
    ''' Writes an object as XML (UTF-8) to a file, replacing it. Inferred meaning of the third argument
    ''' (the SILTRA files pass False): whether the root carries the xsi/xsd namespace declarations.
    ''' </summary>
    Public Shared Sub serializar(ByVal Objeto As Object, ByVal Fichero As String, ByVal EspaciosNombres As Boolean)
        Dim ns As XmlSerializerNamespaces = Nothing
        If Not EspaciosNombres Then
            ns = New XmlSerializerNamespaces
            ns.Add("", "")
        End If
        Dim Serializador As New XmlSerializer(Objeto.GetType)
        Using Escritor = XmlWriter.Create(Fichero, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False), .Indent = True})
            Serializador.Serialize(Escritor, Objeto, ns)
        End Using
    End Sub

    ''' <summary>Reads an object of type Tipo from an XML file (the inverse of serializar).</summary>
    Public Shared Function DeserializaFichero(ByVal Fichero As String, ByVal Tipo As Type) As Object
        Dim Serializador As New XmlSerializer(Tipo)
        Using Lector As Stream = File.OpenRead(Fichero)
            Return Serializador.Deserialize(Lector)
        End Using
    End Function

End Class
