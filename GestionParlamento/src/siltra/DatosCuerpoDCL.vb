' Holds the body of a DCL document as an array of LineaDCL rows.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class DatosCuerpoDCL

    Private lineasDCLField() As LineaDCL

    ''' <summary>
    ''' XmlArrayItem writes a LineasDCL wrapper element with one LineaDCL child per entry, which is
    ''' the same shape the LineasDCL class produces with XmlElement. The setter stores the array
    ''' reference itself without copying it.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("LineaDCL", IsNullable:=False)> _
    Public Property LineasDCL() As LineaDCL()
        Get
            Return Me.lineasDCLField
        End Get
        Set(value As LineaDCL())
            Me.lineasDCLField = value
        End Set
    End Property
End Class
End Namespace
