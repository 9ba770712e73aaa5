' Wraps LineaDCL rows as the LineasDCL element when that list is serialized as a root.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class LineasDCL

    Private lineaDCLField() As LineaDCL

    ''' <summary>
    ''' XmlElement flattens the array, so each entry becomes a direct LineaDCL child with no extra
    ''' wrapper, matching what DatosCuerpoDCL.LineasDCL writes inside its own wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("LineaDCL")> _
    Public Property LineaDCL() As LineaDCL()
        Get
            Return Me.lineaDCLField
        End Get
        Set(value As LineaDCL())
            Me.lineaDCLField = value
        End Set
    End Property
End Class
End Namespace
