' Gives the Mes element of its own namespace a separate enum. Each two-digit text from "01" to
' "12" becomes a member when XmlSerializer reads and goes back to the same text when it writes.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"),
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)>
    Public Enum Mes6

        ''' <summary>
        ''' Declaration order sets the integer values: Item12 is 0, Item09 is 3 and Item01 is 11.
        ''' Arithmetic on the cast value counts down from the "12" member rather than up to it.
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
        ''' XmlSerializer compares the text exactly, so "1" without its leading zero does not map to
        ''' this member and reading it fails.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("01")>
        Item01
    End Enum
End Namespace
