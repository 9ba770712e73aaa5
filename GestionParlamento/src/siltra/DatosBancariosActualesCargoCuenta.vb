' Groups the current charge-account block of ResolucionDatosBancarios: bank details
' (DatosBancarios3, with IBAN and holder), the mandate reference (RefOrdenDomiciliacion) and the
' effect period (Periodo5). The properties serialize as child elements in the order declared, so
' moving a property changes the element order written.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class DatosBancariosActualesCargoCuenta

    Private datosBancariosField As DatosBancarios3

    Private refOrdenDomiciliacionField As RefOrdenDomiciliacion

    ''' <summary>
    ''' Periodo5 declares the root name PeriodoEfectoSaldoAcreedor, but as a member it is written
    ''' under the property name PeriodoEfectoCargoCuenta; the root name applies only when a Periodo5
    ''' is serialized on its own.
    ''' </summary>
    Private periodoEfectoCargoCuentaField As Periodo5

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

    Public Property PeriodoEfectoCargoCuenta() As Periodo5
        Get
            Return Me.periodoEfectoCargoCuentaField
        End Get
        Set(value As Periodo5)
            Me.periodoEfectoCargoCuentaField = Value
        End Set
    End Property
End Class
End Namespace
