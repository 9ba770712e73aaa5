' Enum for the TipoMovimiento element in its namespace. The root is named explicitly, and the XML
' text is the member name C, S or A.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"),
     System.Xml.Serialization.XmlRootAttribute("TipoMovimiento", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)>
    Public Enum TipoMovimiento1

        ''' <summary>
        ''' C is 0, S is 1 and A is 2, so C is what a field never assigned holds.
        ''' </summary>
        C

        S

        A
    End Enum
End Namespace
