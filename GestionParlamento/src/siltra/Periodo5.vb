' Stores a month and year pair for the ResolucionDatosBancarios namespace, with the same XML type
' name Periodo as Periodo4 but a Mes6 month. Its root name is PeriodoEfectoSaldoAcreedor, yet
' DatosBancariosActualesCargoCuenta also uses it under PeriodoEfectoCargoCuenta.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute("PeriodoEfectoSaldoAcreedor", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class Periodo5

    Private mesField As Mes6

    ''' <summary>
    ''' Month and year are stored independently and are never validated together.
    ''' </summary>
    Private anhoField As String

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
