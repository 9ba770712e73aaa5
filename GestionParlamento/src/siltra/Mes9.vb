' Maps the Mes element of its namespace to an enum. XmlSerializer writes each member as its
' two-digit XmlEnum string, "01" to "12", and accepts only those strings when reading.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),
     System.Xml.Serialization.XmlRootAttribute("Mes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>
    Public Enum Mes9

        ''' <summary>
        ''' Descending declaration gives Item12 the value 0, so a field never assigned serializes as
        ''' "12" rather than being left out.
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
        ''' Item01 holds integer 11. Code that needs the month number should read the XmlEnum text
        ''' or map members explicitly, not cast.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("01")>
        Item01
    End Enum
End Namespace
