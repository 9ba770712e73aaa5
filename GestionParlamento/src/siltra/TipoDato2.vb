Imports System.Xml.Serialization

Namespace siltra

    ''' <summary>
    ''' XmlSerializer maps this enum to a TipoDato root element in the V110 TrabajadoresTramos
    ''' namespace; only the namespace tells it apart from the same-named elements of the other
    ''' enums.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),
     System.Xml.Serialization.XmlRootAttribute("TipoDato", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>
    Public Enum TipoDato2

        C

        H

        ''' <summary>
        ''' Written in XML as I; its numeric value is 2.
        ''' </summary>
        I
    End Enum
End Namespace
