Imports System.Xml.Serialization

Namespace siltra

    ''' <summary>
    ''' No element name is given, so XmlSerializer names the root element after the type, TipoDato,
    ''' in the V130 Bases namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases"),
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases", IsNullable:=False)>
    Public Enum TipoDato

        ''' <summary>
        ''' Reordering the members changes their numeric values but not their XML text.
        ''' </summary>
        C

        H

        I
    End Enum
End Namespace
