' Stores one row of a DCL body: a description, a base and an amount, all kept as text and written
' as three child elements in that order. Because amounts are strings, they keep their exact
' decimal text; for example, 1234,56 stays 1234,56 rather than passing through a culture-dependent
' number parse.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class LineaDCL

    Private descripcionLDCLField As String

    Private baseLDCLField As String

    ''' <summary>
    ''' Nothing here relates ImporteLDCL to BaseLDCL; any product or rate check belongs to the
    ''' caller.
    ''' </summary>
    Private importeLDCLField As String

    Public Property DescripcionLDCL() As String
        Get
            Return Me.descripcionLDCLField
        End Get
        Set(value As String)
            Me.descripcionLDCLField = value
        End Set
    End Property

    Public Property BaseLDCL() As String
        Get
            Return Me.baseLDCLField
        End Get
        Set(value As String)
            Me.baseLDCLField = value
        End Set
    End Property

    Public Property ImporteLDCL() As String
        Get
            Return Me.importeLDCLField
        End Get
        Set(value As String)
            Me.importeLDCLField = value
        End Set
    End Property
End Class
End Namespace
