' Maps an element whose text is S or N to this enum. The root attribute names no element, so the
' root name falls back to the type name.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases"),
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Bases", IsNullable:=False)>
    Public Enum SolicitudRecepcionRNT

        ''' <summary>
        ''' Value 0, so an unassigned field writes S.
        ''' </summary>
        S

        N
    End Enum
End Namespace
