' Pairs a DatosBancarios3 with the Periodo5 from which it applies, for the current
' creditor-balance side of ResolucionDatosBancarios; unlike the charge-account counterpart it has
' no mandate reference.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class DatosBancariosActualesSaldoAcreedor

    Private datosBancariosField As DatosBancarios3

    ''' <summary>
    ''' Written as PeriodoEfectoSaldoAcreedor, which here matches the root name Periodo5 declares;
    ''' when Nothing the element is left out.
    ''' </summary>
    Private periodoEfectoSaldoAcreedorField As Periodo5

    Public Property DatosBancarios() As DatosBancarios3
        Get
            Return Me.datosBancariosField
        End Get
        Set(value As DatosBancarios3)
            Me.datosBancariosField = Value
        End Set
    End Property

    Public Property PeriodoEfectoSaldoAcreedor() As Periodo5
        Get
            Return Me.periodoEfectoSaldoAcreedorField
        End Get
        Set(value As Periodo5)
            Me.periodoEfectoSaldoAcreedorField = Value
        End Set
    End Property
End Class
End Namespace
