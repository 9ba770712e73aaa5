' Holds the reference, date, time and fingerprint block that ResolucionDatosBancarios carries as
' its CodificacionesInformaticas element. XmlSerializer maps it to four child elements in
' declaration order. Each property is a plain field wrapper with no checks, so a Nothing value is
' left out when written and a missing element stays Nothing when read.
Imports System.Xml.Serialization

Namespace siltra

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class CodificacionesInformaticas

    Private referenciaCIField As String

    Private fechaCIField As Fecha6

    ''' <summary>
    ''' Time is kept as raw text, so whatever format the document uses round-trips unchanged;
    ''' nothing here parses or validates it.
    ''' </summary>
    Private horaCIField As String

    Private huellaCIField As String

    Public Property ReferenciaCI() As String
        Get
            Return Me.referenciaCIField
        End Get
        Set(value As String)
            Me.referenciaCIField = Value
        End Set
    End Property

    Public Property FechaCI() As Fecha6
        Get
            Return Me.fechaCIField
        End Get
        Set(value As Fecha6)
            Me.fechaCIField = Value
        End Set
    End Property

    Public Property HoraCI() As String
        Get
            Return Me.horaCIField
        End Get
        Set(value As String)
            Me.horaCIField = Value
        End Set
    End Property

    Public Property HuellaCI() As String
        Get
            Return Me.huellaCIField
        End Get
        Set(value As String)
            Me.huellaCIField = Value
        End Set
    End Property
End Class

End Namespace
