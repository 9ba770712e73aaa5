' Has the same Regimen, Provincia and Numero layout as CtaCot6 and the same CtaCot type name, but
' is bound to the ResolucionDatosBancarios namespace and is held by ResolucionDatosBancarios.Ccc.
' Its property elements are resolved in this class's namespace, so reading a DCL Ccc with it would
' leave all three Nothing.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class CtaCot7

    Private regimenField As String

    Private provinciaField As String

    Private numeroField As String

    Public Property Regimen() As String
        Get
            Return Me.regimenField
        End Get
        Set(value As String)
            ' Setters store whatever they get, including Nothing or empty text; no length or digit
            ' check happens here.
            Me.regimenField = Value
        End Set
    End Property

    Public Property Provincia() As String
        Get
            Return Me.provinciaField
        End Get
        Set(value As String)
            Me.provinciaField = Value
        End Set
    End Property

    Public Property Numero() As String
        Get
            Return Me.numeroField
        End Get
        Set(value As String)
            Me.numeroField = Value
        End Set
    End Property
End Class
End Namespace
