' Types the TipoMovimiento element as C, S or A. No XmlEnum text is set, so the member names are
' the XML text.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),
     System.Xml.Serialization.XmlRootAttribute("TipoMovimiento", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=False)>
    Public Enum TipoMovimiento2

        ''' <summary>
        ''' Order fixes the values at C=0, S=1 and A=2. An unset field holds C.
        ''' </summary>
        C

        S

        A
    End Enum
End Namespace
