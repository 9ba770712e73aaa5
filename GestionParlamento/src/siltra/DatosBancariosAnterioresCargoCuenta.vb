' Declares two types for the ResolucionDatosBancarios document. The first is the previous
' charge-account block, which pairs a DatosBancarios3 with a RefOrdenDomiciliacion. The second is
' RefOrdenDomiciliacion itself: the mandate code, payment type and request date that both the
' previous and the current charge-account blocks reference. Unlike
' DatosBancariosActualesCargoCuenta, the previous block has no effect period.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class DatosBancariosAnterioresCargoCuenta

    Private datosBancariosField As DatosBancarios3

    ''' <summary>
    ''' This is the same RefOrdenDomiciliacion type the current charge block uses, so a change to
    ''' its members alters both blocks.
    ''' </summary>
    Private refOrdenDomiciliacionField As RefOrdenDomiciliacion

    Public Property DatosBancarios() As DatosBancarios3
        Get
            Return Me.datosBancariosField
        End Get
        Set(value As DatosBancarios3)
            Me.datosBancariosField = Value
        End Set
    End Property

    Public Property RefOrdenDomiciliacion() As RefOrdenDomiciliacion
        Get
            Return Me.refOrdenDomiciliacionField
        End Get
        Set(value As RefOrdenDomiciliacion)
            Me.refOrdenDomiciliacionField = Value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class RefOrdenDomiciliacion

    ''' <summary>
    ''' RefOrdenDomiciliacion is declared anonymous, so it has no named schema type and is written
    ''' under the name of the property that holds it, with its three members in declaration order.
    ''' </summary>
    Private codigoMandatoField As String

    Private tipoPagoField As String

    ''' <summary>
    ''' Uses Fecha6, the ResolucionDatosBancarios date type, so Dia, Mes and Anho bind in this
    ''' namespace; the DCL Fecha5 would not match these elements.
    ''' </summary>
    Private fechaSolicitudField As Fecha6

    Public Property CodigoMandato() As String
        Get
            Return Me.codigoMandatoField
        End Get
        Set(value As String)
            Me.codigoMandatoField = Value
        End Set
    End Property

    Public Property TipoPago() As String
        Get
            Return Me.tipoPagoField
        End Get
        Set(value As String)
            Me.tipoPagoField = Value
        End Set
    End Property

    Public Property FechaSolicitud() As Fecha6
        Get
            Return Me.fechaSolicitudField
        End Get
        Set(value As Fecha6)
            Me.fechaSolicitudField = Value
        End Set
    End Property
End Class
End Namespace
