' Stores a month and year pair in the DCL namespace, typed as Periodo, which the PeriodoDesde,
' PeriodoHasta and MesIngresoCuotasDiferidas members of DatosLiquidacion1 all share.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class Periodo4

    Private mesField As Mes5

    ''' <summary>
    ''' The year is text, so comparing two periods needs parsing; plain string comparison only
    ''' orders them if years keep the same digit count.
    ''' </summary>
    Private anhoField As String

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
