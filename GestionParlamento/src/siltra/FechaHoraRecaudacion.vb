' Pairs a Fecha5 date with a separate time string in the DCL namespace. The two are never combined
' into a DateTime here, so callers that need one must join and parse the parts themselves.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class FechaHoraRecaudacion

    Private fechaRecaudacionField As Fecha5

    ''' <summary>
    ''' Time stays raw text; no format is imposed on reading or writing.
    ''' </summary>
    Private horaRecaudacionField As String

    Public Property FechaRecaudacion() As Fecha5
        Get
            Return Me.fechaRecaudacionField
        End Get
        Set(value As Fecha5)
            Me.fechaRecaudacionField = Value
        End Set
    End Property

    Public Property HoraRecaudacion() As String
        Get
            Return Me.horaRecaudacionField
        End Get
        Set(value As String)
            Me.horaRecaudacionField = Value
        End Set
    End Property
End Class
End Namespace
