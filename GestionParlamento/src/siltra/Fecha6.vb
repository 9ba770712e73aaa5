' Has the same day, month and year layout as Fecha5 and the same type name Fecha, but is bound to
' the ResolucionDatosBancarios namespace and uses a Mes6 month. It serves FechaModificacion,
' FechaSolicitud and FechaCI.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute("FechaModificacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class Fecha6

    Private diaField As String

    ''' <summary>
    ''' Mes6 also types Periodo5.Mes, so dates and periods in this namespace share one month type,
    ''' while Fecha5 uses Mes5.
    ''' </summary>
    Private mesField As Mes6

    Private anhoField As String

    Public Property Dia() As String
        Get
            Return Me.diaField
        End Get
        Set(value As String)
            Me.diaField = Value
        End Set
    End Property

    Public Property Mes() As Mes6
        Get
            Return Me.mesField
        End Get
        Set(value As Mes6)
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
