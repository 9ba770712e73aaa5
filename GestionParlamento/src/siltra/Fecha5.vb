' Represents a DCL-namespace date as separate Dia, Mes and Anho parts under the XML type name
' Fecha; FechaHoraRecaudacion uses it for FechaRecaudacion, which is also its root name.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute("FechaRecaudacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class Fecha5

    ''' <summary>
    ''' Day and year are free text, so nothing here rejects a day of 31 in a 30-day month; any check
    ''' is left to the caller.
    ''' </summary>
    Private diaField As String

    Private mesField As Mes5

    Private anhoField As String

    Public Property Dia() As String
        Get
            Return Me.diaField
        End Get
        Set(value As String)
            Me.diaField = Value
        End Set
    End Property

    Public Property Mes() As Mes5
        Get
            Return Me.mesField
        End Get
        Set(value As Mes5)
            Me.mesField = Value
        End Set
    End Property

    Public Property Anho() As String
        Get
            Return Me.anhoField
        End Get
        Set(value As String)
            Me.anhoField = Value
        End Set
    End Property
End Class
End Namespace
