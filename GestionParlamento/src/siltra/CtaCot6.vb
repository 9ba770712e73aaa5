' Maps a Ccc element in the DCL namespace, read under the XML type name CtaCot, to three string
' parts used by DatosLiquidacion1.Ccc. Its children are matched in this class's namespace, so it
' does not stand in for CtaCot7.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class CtaCot6

    Private regimenField As String

    ''' <summary>
    ''' Kept as text, so a value such as 08 round-trips as 08, where an Integer would have lost the
    ''' leading zero.
    ''' </summary>
    Private provinciaField As String

    Private numeroField As String

    Public Property Regimen() As String
        Get
            Return Me.regimenField
        End Get
        Set(value As String)
            Me.regimenField = value
        End Set
    End Property

    Public Property Provincia() As String
        Get
            Return Me.provinciaField
        End Get
        Set(value As String)
            Me.provinciaField = value
        End Set
    End Property

    Public Property Numero() As String
        Get
            Return Me.numeroField
        End Get
        Set(value As String)
            Me.numeroField = value
        End Set
    End Property
End Class
End Namespace
