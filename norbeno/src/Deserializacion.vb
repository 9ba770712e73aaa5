Imports System.IO
Imports System.Xml.Serialization

Partial Public Class Utilidades

    ''' <summary>Reads an object of type Tipo from its XML text (the inverse of serializar).</summary>
    Public Shared Function deserializar(ByVal Xml As String, ByVal Tipo As Type) As Object
        Dim Serializador As New XmlSerializer(Tipo)
        Using Lector As New StringReader(Xml)
            Return Serializador.Deserialize(Lector)
        End Using
    End Function

End Class
