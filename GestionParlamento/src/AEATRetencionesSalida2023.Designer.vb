Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoEntrada2023Regularizacion
    
    Private causaField() As Integer
    
    Private retribSatisfechasField As Decimal
    
    Private retencionPracticadaField As Decimal
    
    Private retencionPracticadaFieldSpecified As Boolean
    
    Private retribAnualesInicialesField As Decimal
    
    Private retribAnualesInicialesFieldSpecified As Boolean
    
    Private retencionAnualInicialField As Decimal
    
    Private retencionAnualInicialFieldSpecified As Boolean
    
    Private baseRetencionField As Decimal
    
    Private baseRetencionFieldSpecified As Boolean
    
    Private tipoRetencionField As Decimal
    
    Private residenciaInicialCeutaMelillaField As tipo_RetenidoEntrada2023RegularizacionResidenciaInicialCeutaMelilla
    
    Private minimoPersonalFamiliarInicialField As Decimal
    
    Private minimoPersonalFamiliarInicialFieldSpecified As Boolean
    
    Private minoracionPrestamosViviendaField As Decimal
    
    Private minoracionPrestamosViviendaFieldSpecified As Boolean
    
    <System.Xml.Serialization.XmlElementAttribute("Causa")>  _
    Public Property Causa() As Integer()
        Get
            Return Me.causaField
        End Get
        Set
            Me.causaField = value
        End Set
    End Property
    
    Public Property RetribSatisfechas() As Decimal
        Get
            Return Me.retribSatisfechasField
        End Get
        Set
            Me.retribSatisfechasField = value
        End Set
    End Property
    
    Public Property RetencionPracticada() As Decimal
        Get
            Return Me.retencionPracticadaField
        End Get
        Set
            Me.retencionPracticadaField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property RetencionPracticadaSpecified() As Boolean
        Get
            Return Me.retencionPracticadaFieldSpecified
        End Get
        Set
            Me.retencionPracticadaFieldSpecified = value
        End Set
    End Property
    
    Public Property RetribAnualesIniciales() As Decimal
        Get
            Return Me.retribAnualesInicialesField
        End Get
        Set
            Me.retribAnualesInicialesField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property RetribAnualesInicialesSpecified() As Boolean
        Get
            Return Me.retribAnualesInicialesFieldSpecified
        End Get
        Set
            Me.retribAnualesInicialesFieldSpecified = value
        End Set
    End Property
    
    Public Property RetencionAnualInicial() As Decimal
        Get
            Return Me.retencionAnualInicialField
        End Get
        Set
            Me.retencionAnualInicialField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property RetencionAnualInicialSpecified() As Boolean
        Get
            Return Me.retencionAnualInicialFieldSpecified
        End Get
        Set
            Me.retencionAnualInicialFieldSpecified = value
        End Set
    End Property
    
    Public Property BaseRetencion() As Decimal
        Get
            Return Me.baseRetencionField
        End Get
        Set
            Me.baseRetencionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BaseRetencionSpecified() As Boolean
        Get
            Return Me.baseRetencionFieldSpecified
        End Get
        Set
            Me.baseRetencionFieldSpecified = value
        End Set
    End Property
    
    Public Property TipoRetencion() As Decimal
        Get
            Return Me.tipoRetencionField
        End Get
        Set
            Me.tipoRetencionField = value
        End Set
    End Property
    
    Public Property ResidenciaInicialCeutaMelilla() As tipo_RetenidoEntrada2023RegularizacionResidenciaInicialCeutaMelilla
        Get
            Return Me.residenciaInicialCeutaMelillaField
        End Get
        Set
            Me.residenciaInicialCeutaMelillaField = value
        End Set
    End Property
    
    Public Property MinimoPersonalFamiliarInicial() As Decimal
        Get
            Return Me.minimoPersonalFamiliarInicialField
        End Get
        Set
            Me.minimoPersonalFamiliarInicialField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MinimoPersonalFamiliarInicialSpecified() As Boolean
        Get
            Return Me.minimoPersonalFamiliarInicialFieldSpecified
        End Get
        Set
            Me.minimoPersonalFamiliarInicialFieldSpecified = value
        End Set
    End Property
    
    Public Property MinoracionPrestamosVivienda() As Decimal
        Get
            Return Me.minoracionPrestamosViviendaField
        End Get
        Set
            Me.minoracionPrestamosViviendaField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MinoracionPrestamosViviendaSpecified() As Boolean
        Get
            Return Me.minoracionPrestamosViviendaFieldSpecified
        End Get
        Set
            Me.minoracionPrestamosViviendaFieldSpecified = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoEntrada2023RegularizacionResidenciaInicialCeutaMelilla
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class tipo_RetenedorEntrada2023
    
    Private nifField As String
    
    Private apellidosNombreField As String
    
    Private retenidoField() As tipo_RetenidoEntrada2023
    
    Public Property Nif() As String
        Get
            Return Me.nifField
        End Get
        Set
            Me.nifField = value
        End Set
    End Property
    
    Public Property ApellidosNombre() As String
        Get
            Return Me.apellidosNombreField
        End Get
        Set
            Me.apellidosNombreField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Retenido")>  _
    Public Property Retenido() As tipo_RetenidoEntrada2023()
        Get
            Return Me.retenidoField
        End Get
        Set
            Me.retenidoField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=false)>  _
Public Class AEATRetencionesSalida2023
    
    Private idDocField As tipo_Retenciones
    
    Private retenedorField() As tipo_RetenedorSalida2023
    
    Private selloField As String
    
    Public Property IdDoc() As tipo_Retenciones
        Get
            Return Me.idDocField
        End Get
        Set
            Me.idDocField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Retenedor")>  _
    Public Property Retenedor() As tipo_RetenedorSalida2023()
        Get
            Return Me.retenedorField
        End Get
        Set
            Me.retenedorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Sello() As String
        Get
            Return Me.selloField
        End Get
        Set
            Me.selloField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=false)>  _
Public Class AEATRetencionesError2023
    
    Private idDocField As tipo_Retenciones
    
    Private itemsField() As Object
    
    Public Property IdDoc() As tipo_Retenciones
        Get
            Return Me.idDocField
        End Get
        Set
            Me.idDocField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ErrorGeneral", GetType(tipo_ErrorGeneral)),  _
     System.Xml.Serialization.XmlElementAttribute("Retenedor", GetType(tipo_RetenedorError2023))>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class
