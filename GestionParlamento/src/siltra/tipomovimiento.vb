' Maps the TipoMovimiento element of its namespace to C, S or A, written as the member names. The
' unnamed root attribute makes the type name the root element name.
Imports System.Xml.Serialization

Namespace siltra

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios"),
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios", IsNullable:=False)>
    Public Enum TipoMovimiento

        ''' <summary>
        ''' Declaration order gives C=0, S=1 and A=2, so an unset field writes C.
        ''' </summary>
        C

        S

        A
    End Enum
End Namespace
