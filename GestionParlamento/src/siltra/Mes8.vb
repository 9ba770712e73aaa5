' Turns the two-digit Mes text of its namespace, "01" to "12", into an enum member for
' XmlSerializer and back. The member itself is never written, only the string in its XmlEnum
' attribute.
Imports System.Xml.Serialization

Namespace siltra

    ''' <summary>
    ''' The same element name Mes is used in other namespaces, so the separate enum type keeps each
    ''' mapping tied to its own namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>
    Public Enum Mes8

        ''' <summary>
        ''' Declared first, so Item12 is 0 and Item01 ends at 11. The integer order is the reverse
        ''' of the month text.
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
        ''' Text that is not one of the twelve padded strings, such as "1" or "13", causes
        ''' deserialization to fail.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("01")>
        Item01
    End Enum
End Namespace
