' Holds an identifier type and number, both strings, in the DCL namespace under the XML type name
' Ipf, with the root name Empresario as used by DatosLiquidacion1.Empresario. Ipf4 has the same
' members in the ResolucionDatosBancarios namespace.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Ipf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute("Empresario", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class Ipf3

    Private tipoIpfField As String

    ''' <summary>
    ''' No length or check digit is verified here.
    ''' </summary>
    Private numeroIpfField As String

    Public Property TipoIpf() As String
        Get
            Return Me.tipoIpfField
        End Get
        Set(value As String)
            Me.tipoIpfField = Value
        End Set
    End Property

    Public Property NumeroIpf() As String
        Get
            Return Me.numeroIpfField
        End Get
        Set(value As String)
            Me.numeroIpfField = Value
        End Set
    End Property
End Class
End Namespace
