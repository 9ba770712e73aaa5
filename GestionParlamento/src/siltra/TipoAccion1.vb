' Maps the TipoAccion element text "1" or "2" to Item1 or Item2 when XmlSerializer reads, and back
' when it writes.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),
     System.Xml.Serialization.XmlRootAttribute("TipoAccion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=False)>
    Public Enum TipoAccion1

        ''' <summary>
        ''' Item1 has underlying value 0 and Item2 has 1, each one below the text it writes.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1

        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2
    End Enum
End Namespace
