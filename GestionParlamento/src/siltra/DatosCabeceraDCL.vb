' Maps the header of a DCL document. DatosCabeceraDCL holds two scalar codes, the sender block
' DatosEnvio and the settlement block DatosLiquidacion1, which pulls in CtaCot6, Periodo4 and Ipf3
' from the same namespace. XmlSerializer reads and writes each class's children as elements in the
' order the properties are declared, and a missing element leaves its property Nothing. Every
' value is a string, amounts and counts included, so callers do any numeric parsing themselves.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class DatosCabeceraDCL

    Private alcanceCalculoField As String

    ''' <summary>
    ''' Kept as text rather than a number, so a value is never rounded or reformatted between
    ''' reading and writing.
    ''' </summary>
    Private cuotaALiquidarField As String

    Private datosEnvioField As DatosEnvio

    ''' <summary>
    ''' DatosLiquidacion1 declares the root name DatosLiquidacion; as a member it is written under
    ''' this property name, which is the same.
    ''' </summary>
    Private datosLiquidacionField As DatosLiquidacion1

    Public Property AlcanceCalculo() As String
        Get
            Return Me.alcanceCalculoField
        End Get
        Set(value As String)
            Me.alcanceCalculoField = value
        End Set
    End Property

    Public Property CuotaALiquidar() As String
        Get
            Return Me.cuotaALiquidarField
        End Get
        Set(value As String)
            Me.cuotaALiquidarField = value
        End Set
    End Property

    Public Property DatosEnvio() As DatosEnvio
        Get
            Return Me.datosEnvioField
        End Get
        Set(value As DatosEnvio)
            Me.datosEnvioField = value
        End Set
    End Property

    Public Property DatosLiquidacion() As DatosLiquidacion1
        Get
            Return Me.datosLiquidacionField
        End Get
        Set(value As DatosLiquidacion1)
            Me.datosLiquidacionField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class DatosEnvio

    ''' <summary>
    ''' DatosEnvio is declared anonymous, so it has no named schema type of its own and is written
    ''' under whatever property holds it.
    ''' </summary>
    Private autorizadoField As String

    Private envioField As String

    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set(value As String)
            Me.autorizadoField = value
        End Set
    End Property

    Public Property Envio() As String
        Get
            Return Me.envioField
        End Get
        Set(value As String)
            Me.envioField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL"), _
 System.Xml.Serialization.XmlRootAttribute("DatosLiquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)> _
Partial Public Class DatosLiquidacion1

    ''' <summary>
    ''' Uses CtaCot6, the DCL-namespace account type; CtaCot7 would look for Regimen, Provincia and
    ''' Numero in the other namespace.
    ''' </summary>
    Private cccField As CtaCot6

    ''' <summary>
    ''' PeriodoDesde, PeriodoHasta and MesIngresoCuotasDiferidas all share Periodo4, whose root name
    ''' is PeriodoDesde; each is still written under its own property name, so the three stay
    ''' distinct in the XML.
    ''' </summary>
    Private periodoDesdeField As Periodo4

    Private periodoHastaField As Periodo4

    Private descripcionTipoLiquidacionField As String

    Private razonSocialField As String

    ''' <summary>
    ''' Typed Ipf3, whose root name Empresario matches this property and whose XML type name Ipf is
    ''' shared with Ipf4 in the other namespace.
    ''' </summary>
    Private empresarioField As Ipf3

    Private entidadAtEpField As String

    ''' <summary>
    ''' Counts and numbers are strings; a caller that totals workers must parse them and decide what
    ''' an empty or missing value means.
    ''' </summary>
    Private numeroTrabajadoresField As String

    Private numeroLiquidacionField As String

    ''' <summary>
    ''' This member is declared last, so it is the final child written, and it is omitted when
    ''' Nothing.
    ''' </summary>
    Private mesIngresoCuotasDiferidasField As Periodo4

    Public Property Ccc() As CtaCot6
        Get
            Return Me.cccField
        End Get
        Set(value As CtaCot6)
            Me.cccField = value
        End Set
    End Property

    Public Property PeriodoDesde() As Periodo4
        Get
            Return Me.periodoDesdeField
        End Get
        Set(value As Periodo4)
            Me.periodoDesdeField = value
        End Set
    End Property

    Public Property PeriodoHasta() As Periodo4
        Get
            Return Me.periodoHastaField
        End Get
        Set(value As Periodo4)
            Me.periodoHastaField = value
        End Set
    End Property

    Public Property DescripcionTipoLiquidacion() As String
        Get
            Return Me.descripcionTipoLiquidacionField
        End Get
        Set(value As String)
            Me.descripcionTipoLiquidacionField = value
        End Set
    End Property

    Public Property RazonSocial() As String
        Get
            Return Me.razonSocialField
        End Get
        Set(value As String)
            Me.razonSocialField = value
        End Set
    End Property

    Public Property Empresario() As Ipf3
        Get
            Return Me.empresarioField
        End Get
        Set(value As Ipf3)
            Me.empresarioField = value
        End Set
    End Property

    Public Property EntidadAtEp() As String
        Get
            Return Me.entidadAtEpField
        End Get
        Set(value As String)
            Me.entidadAtEpField = value
        End Set
    End Property

    Public Property NumeroTrabajadores() As String
        Get
            Return Me.numeroTrabajadoresField
        End Get
        Set(value As String)
            Me.numeroTrabajadoresField = value
        End Set
    End Property

    Public Property NumeroLiquidacion() As String
        Get
            Return Me.numeroLiquidacionField
        End Get
        Set(value As String)
            Me.numeroLiquidacionField = value
        End Set
    End Property

    Public Property MesIngresoCuotasDiferidas() As Periodo4
        Get
            Return Me.mesIngresoCuotasDiferidasField
        End Get
        Set(value As Periodo4)
            Me.mesIngresoCuotasDiferidasField = value
        End Set
    End Property
End Class
End Namespace
