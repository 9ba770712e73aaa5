' Types the Mes element of its namespace as twelve members whose XML text is the two-digit strings
' "01" through "12". XmlSerializer uses this mapping both ways, so the wire text never appears in
' calling code.
Imports System.Xml.Serialization

Namespace siltra

    ''' <summary>
    ''' AnonymousType marks the schema type as declared inline in its element. The root attribute
    ''' lets the enum serialize on its own as an element named Mes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=False)>
    Public Enum Mes7

        ''' <summary>
        ''' Item12 comes first and so has value 0. That makes it the default for an unset field,
        ''' which then writes "12".
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("12")>
        Item12

        <System.Xml.Serialization.XmlEnumAttribute("11")>
        Item11

        <System.Xml.Serialization.XmlEnumAttribute("10")>
        Item10

        <System.Xml.Serialization.XmlEnumAttribute("09")>
        Item09

        <System.Xml.Serialization.XmlEnumAttribute("08")>
        Item08

        <System.Xml.Serialization.XmlEnumAttribute("07")>
        Item07

        <System.Xml.Serialization.XmlEnumAttribute("06")>
        Item06

        <System.Xml.Serialization.XmlEnumAttribute("05")>
        Item05

        <System.Xml.Serialization.XmlEnumAttribute("04")>
        Item04

        <System.Xml.Serialization.XmlEnumAttribute("03")>
        Item03

        <System.Xml.Serialization.XmlEnumAttribute("02")>
        Item02

        ''' <summary>
        ''' Last in order, so its underlying value is 11 even though its text is "01".
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("01")>
        Item01
    End Enum
End Namespace
