' Types the TipoLineaPieIRNT element as B or C. With no XmlEnum attribute, the member names are
' the XML text, and the root name defaults to the type name.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>
    Public Enum TipoLineaPieIRNT

        ''' <summary>
        ''' B is 0 and C is 1, so B is the default.
        ''' </summary>
        B

        C
    End Enum
End Namespace
