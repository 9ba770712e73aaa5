' Wraps the header title lines as the TituloCabecera element when that element is serialized on
' its own.
Imports System.Xml.Serialization

Namespace siltra

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class TituloCabecera

    Private lineaField() As String

    ''' <summary>
    ''' XmlElement puts each string directly under TituloCabecera as a Linea element, so the output
    ''' matches ResolucionDatosBancarios.TituloCabecera; a Nothing array writes no Linea at all.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Linea")> _
    Public Property Linea() As String()
        Get
            Return Me.lineaField
        End Get
        Set(value As String())
            Me.lineaField = Value
        End Set
    End Property
End Class
End Namespace
