' Maps a two-digit month element, written "01" to "12", to a typed value so XmlSerializer can read
' and write it for the namespace named on the enum. Callers work with the members, and the
' attributes carry the exact text.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"),
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)>
    Public Enum Mes5

        ''' <summary>
        ''' Members run from twelve down to one, so Item12 has underlying value 0 and Item01 has 11.
        ''' Casting to Integer therefore does not give the month number, and an unset field holds
        ''' Item12.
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
        ''' Only the exact text "01" matches here. "1", or any text outside the twelve mapped
        ''' strings, makes XmlSerializer fail on reading.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("01")>
        Item01
    End Enum
End Namespace
