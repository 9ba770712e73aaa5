' Enum for the SolicitudRecepcionRNT element in its namespace. XmlSerializer writes the member
' name S or N as the element text and rejects any other text when reading.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion"),
     System.Xml.Serialization.XmlRootAttribute("SolicitudRecepcionRNT", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion", IsNullable:=False)>
    Public Enum SolicitudRecepcionRNT2

        ''' <summary>
        ''' S is value 0 and N is 1, so S is the default.
        ''' </summary>
        S

        N
    End Enum
End Namespace
