' Types the SolicitudRecepcionRNT element of its namespace as two members. With no XmlEnum
' attribute, the names S and N are the exact XML text.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador"),
     System.Xml.Serialization.XmlRootAttribute("SolicitudRecepcionRNT", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador", IsNullable:=False)>
    Public Enum SolicitudRecepcionRNT1

        ''' <summary>
        ''' Declared first, S has value 0 and is what an unset field writes.
        ''' </summary>
        S

        N
    End Enum
End Namespace
