' Maps the TipoAccion element of its namespace, text "1" or "2", to Item1 or Item2. The root
' element name comes from the type name because the root attribute gives none.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios"),
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios", IsNullable:=False)>
    Public Enum TipoAccion

        ''' <summary>
        ''' Item1 is value 0 and Item2 is 1, so casting gives one less than the written text.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1

        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2
    End Enum
End Namespace
