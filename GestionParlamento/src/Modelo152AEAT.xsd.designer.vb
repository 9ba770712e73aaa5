Option Strict Off
Option Explicit On

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class AEATRetencionesEntrada2023
    
    Private idDocField As tipo_Retenciones
    
    Private retenedorField() As tipo_RetenedorEntrada2023
    
    Public Property IdDoc() As tipo_Retenciones
        Get
            Return Me.idDocField
        End Get
        Set
            Me.idDocField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Retenedor")>  _
    Public Property Retenedor() As tipo_RetenedorEntrada2023()
        Get
            Return Me.retenedorField
        End Get
        Set
            Me.retenedorField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class tipo_RetenidoError2023
    
    Private nifField As String
    
    Private ordenField As Integer
    
    Private errorField() As tipo_Error
    
    Private ascendienteField() As tipo_RetenidoError2023Ascendiente
    
    Private descendienteField() As tipo_RetenidoError2023Descendiente
    
    Public Property Nif() As String
        Get
            Return Me.nifField
        End Get
        Set
            Me.nifField = value
        End Set
    End Property
    
    Public Property Orden() As Integer
        Get
            Return Me.ordenField
        End Get
        Set
            Me.ordenField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Error")>  _
    Public Property [Error]() As tipo_Error()
        Get
            Return Me.errorField
        End Get
        Set
            Me.errorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Ascendiente")>  _
    Public Property Ascendiente() As tipo_RetenidoError2023Ascendiente()
        Get
            Return Me.ascendienteField
        End Get
        Set
            Me.ascendienteField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Descendiente")>  _
    Public Property Descendiente() As tipo_RetenidoError2023Descendiente()
        Get
            Return Me.descendienteField
        End Get
        Set
            Me.descendienteField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoError2023Ascendiente
    
    Private ordenField As Integer
    
    Private errorField() As tipo_Error
    
    Public Property Orden() As Integer
        Get
            Return Me.ordenField
        End Get
        Set
            Me.ordenField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Error")>  _
    Public Property [Error]() As tipo_Error()
        Get
            Return Me.errorField
        End Get
        Set
            Me.errorField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoError2023Descendiente
    
    Private ordenField As Integer
    
    Private errorField() As tipo_Error
    
    Public Property Orden() As Integer
        Get
            Return Me.ordenField
        End Get
        Set
            Me.ordenField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Error")>  _
    Public Property [Error]() As tipo_Error()
        Get
            Return Me.errorField
        End Get
        Set
            Me.errorField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class tipo_RetenedorError2023
    
    Private nifField As String
    
    Private ordenField As Integer
    
    Private errorField As tipo_Error
    
    Private retenidoField() As tipo_RetenidoError2023
    
    Public Property Nif() As String
        Get
            Return Me.nifField
        End Get
        Set
            Me.nifField = value
        End Set
    End Property
    
    Public Property Orden() As Integer
        Get
            Return Me.ordenField
        End Get
        Set
            Me.ordenField = value
        End Set
    End Property
    
    Public Property [Error]() As tipo_Error
        Get
            Return Me.errorField
        End Get
        Set
            Me.errorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Retenido")>  _
    Public Property Retenido() As tipo_RetenidoError2023()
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
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class tipo_RetenedorSalida2023
    
    Private nifField As String
    
    Private apellidosNombreField As String
    
    Private retenidoField() As tipo_RetenidoSalida2023
    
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
    Public Property Retenido() As tipo_RetenidoSalida2023()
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
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class tipo_RetenidoSalida2023
    Inherits tipo_RetenidoEntrada2023
    
    Private gastosField As tipo_RetenidoSalida2023Gastos
    
    Private rdtoNetoField As Decimal
    
    Private rdtoNetoFieldSpecified As Boolean
    
    Private rdtoNetoReducidoField As Decimal
    
    Private rdtoNetoReducidoFieldSpecified As Boolean
    
    Private minoracionPrestamoField As Decimal
    
    Private minoracionPrestamoFieldSpecified As Boolean
    
    Private minimoPersonalFamiliarField As tipo_RetenidoSalida2023MinimoPersonalFamiliar
    
    Private reduccionField As tipo_RetenidoSalida2023Reduccion
    
    Private baseRetencionField As Decimal
    
    Private impAnualRetencionesIngresosCuentaField As Decimal
    
    Private tipoRetencionField As Decimal
    
    Private descendientesField As tipo_RetenidoSalida2023Descendientes
    
    Private ascendientesField As tipo_RetenidoSalida2023Ascendientes
    
    Public Property Gastos() As tipo_RetenidoSalida2023Gastos
        Get
            Return Me.gastosField
        End Get
        Set
            Me.gastosField = value
        End Set
    End Property
    
    Public Property RdtoNeto() As Decimal
        Get
            Return Me.rdtoNetoField
        End Get
        Set
            Me.rdtoNetoField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property RdtoNetoSpecified() As Boolean
        Get
            Return Me.rdtoNetoFieldSpecified
        End Get
        Set
            Me.rdtoNetoFieldSpecified = value
        End Set
    End Property
    
    Public Property RdtoNetoReducido() As Decimal
        Get
            Return Me.rdtoNetoReducidoField
        End Get
        Set
            Me.rdtoNetoReducidoField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property RdtoNetoReducidoSpecified() As Boolean
        Get
            Return Me.rdtoNetoReducidoFieldSpecified
        End Get
        Set
            Me.rdtoNetoReducidoFieldSpecified = value
        End Set
    End Property
    
    Public Property MinoracionPrestamo() As Decimal
        Get
            Return Me.minoracionPrestamoField
        End Get
        Set
            Me.minoracionPrestamoField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MinoracionPrestamoSpecified() As Boolean
        Get
            Return Me.minoracionPrestamoFieldSpecified
        End Get
        Set
            Me.minoracionPrestamoFieldSpecified = value
        End Set
    End Property
    
    Public Property MinimoPersonalFamiliar() As tipo_RetenidoSalida2023MinimoPersonalFamiliar
        Get
            Return Me.minimoPersonalFamiliarField
        End Get
        Set
            Me.minimoPersonalFamiliarField = value
        End Set
    End Property
    
    Public Property Reduccion() As tipo_RetenidoSalida2023Reduccion
        Get
            Return Me.reduccionField
        End Get
        Set
            Me.reduccionField = value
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
    
    Public Property ImpAnualRetencionesIngresosCuenta() As Decimal
        Get
            Return Me.impAnualRetencionesIngresosCuentaField
        End Get
        Set
            Me.impAnualRetencionesIngresosCuentaField = value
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
    
    Public Property Descendientes() As tipo_RetenidoSalida2023Descendientes
        Get
            Return Me.descendientesField
        End Get
        Set
            Me.descendientesField = value
        End Set
    End Property
    
    Public Property Ascendientes() As tipo_RetenidoSalida2023Ascendientes
        Get
            Return Me.ascendientesField
        End Get
        Set
            Me.ascendientesField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023Gastos
    
    Private otrosGastosField As tipo_RetenidoSalida2023GastosOtrosGastos
    
    Private totalField As Decimal
    
    Public Property OtrosGastos() As tipo_RetenidoSalida2023GastosOtrosGastos
        Get
            Return Me.otrosGastosField
        End Get
        Set
            Me.otrosGastosField = value
        End Set
    End Property
    
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023GastosOtrosGastos
    
    Private generalField As Decimal
    
    Private movilidadGeograficaField As Decimal
    
    Private movilidadGeograficaFieldSpecified As Boolean
    
    Private discapacidadTrabajadoresActivosField As Decimal
    
    Private discapacidadTrabajadoresActivosFieldSpecified As Boolean
    
    Private totalField As Decimal
    
    Public Property General() As Decimal
        Get
            Return Me.generalField
        End Get
        Set
            Me.generalField = value
        End Set
    End Property
    
    Public Property MovilidadGeografica() As Decimal
        Get
            Return Me.movilidadGeograficaField
        End Get
        Set
            Me.movilidadGeograficaField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MovilidadGeograficaSpecified() As Boolean
        Get
            Return Me.movilidadGeograficaFieldSpecified
        End Get
        Set
            Me.movilidadGeograficaFieldSpecified = value
        End Set
    End Property
    
    Public Property DiscapacidadTrabajadoresActivos() As Decimal
        Get
            Return Me.discapacidadTrabajadoresActivosField
        End Get
        Set
            Me.discapacidadTrabajadoresActivosField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DiscapacidadTrabajadoresActivosSpecified() As Boolean
        Get
            Return Me.discapacidadTrabajadoresActivosFieldSpecified
        End Get
        Set
            Me.discapacidadTrabajadoresActivosFieldSpecified = value
        End Set
    End Property
    
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023MinimoPersonalFamiliar
    
    Private minimoCtyeField As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoCtye
    
    Private minimoDescendientesField As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDescendientes
    
    Private minimoAscendientesField As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoAscendientes
    
    Private minimoDiscapacidadField As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDiscapacidad
    
    Private totalField As Decimal
    
    Public Property MinimoCtye() As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoCtye
        Get
            Return Me.minimoCtyeField
        End Get
        Set
            Me.minimoCtyeField = value
        End Set
    End Property
    
    Public Property MinimoDescendientes() As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDescendientes
        Get
            Return Me.minimoDescendientesField
        End Get
        Set
            Me.minimoDescendientesField = value
        End Set
    End Property
    
    Public Property MinimoAscendientes() As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoAscendientes
        Get
            Return Me.minimoAscendientesField
        End Get
        Set
            Me.minimoAscendientesField = value
        End Set
    End Property
    
    Public Property MinimoDiscapacidad() As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDiscapacidad
        Get
            Return Me.minimoDiscapacidadField
        End Get
        Set
            Me.minimoDiscapacidadField = value
        End Set
    End Property
    
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoCtye
    
    Private generalField As Decimal
    
    Private edadField As Decimal
    
    Private edadFieldSpecified As Boolean
    
    Private asistenciaField As Decimal
    
    Private asistenciaFieldSpecified As Boolean
    
    Private totalField As Decimal
    
    Public Property General() As Decimal
        Get
            Return Me.generalField
        End Get
        Set
            Me.generalField = value
        End Set
    End Property
    
    Public Property Edad() As Decimal
        Get
            Return Me.edadField
        End Get
        Set
            Me.edadField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property EdadSpecified() As Boolean
        Get
            Return Me.edadFieldSpecified
        End Get
        Set
            Me.edadFieldSpecified = value
        End Set
    End Property
    
    Public Property Asistencia() As Decimal
        Get
            Return Me.asistenciaField
        End Get
        Set
            Me.asistenciaField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property AsistenciaSpecified() As Boolean
        Get
            Return Me.asistenciaFieldSpecified
        End Get
        Set
            Me.asistenciaFieldSpecified = value
        End Set
    End Property
    
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDescendientes
    
    Private generalField As Decimal
    
    Private cuidadoHijosField As Decimal
    
    Private cuidadoHijosFieldSpecified As Boolean
    
    Private totalField As Decimal
    
    Public Property General() As Decimal
        Get
            Return Me.generalField
        End Get
        Set
            Me.generalField = value
        End Set
    End Property
    
    Public Property CuidadoHijos() As Decimal
        Get
            Return Me.cuidadoHijosField
        End Get
        Set
            Me.cuidadoHijosField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CuidadoHijosSpecified() As Boolean
        Get
            Return Me.cuidadoHijosFieldSpecified
        End Get
        Set
            Me.cuidadoHijosFieldSpecified = value
        End Set
    End Property
    
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoAscendientes
    
    Private edadField As Decimal
    
    Private asistenciaField As Decimal
    
    Private asistenciaFieldSpecified As Boolean
    
    Private totalField As Decimal
    
    Public Property Edad() As Decimal
        Get
            Return Me.edadField
        End Get
        Set
            Me.edadField = value
        End Set
    End Property
    
    Public Property Asistencia() As Decimal
        Get
            Return Me.asistenciaField
        End Get
        Set
            Me.asistenciaField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property AsistenciaSpecified() As Boolean
        Get
            Return Me.asistenciaFieldSpecified
        End Get
        Set
            Me.asistenciaFieldSpecified = value
        End Set
    End Property
    
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDiscapacidad
    
    Private discapacidadCtyeField As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDiscapacidadDiscapacidadCtye
    
    Private discapacidadDescAscField As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDiscapacidadDiscapacidadDescAsc
    
    Private totalField As Decimal
    
    Public Property DiscapacidadCtye() As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDiscapacidadDiscapacidadCtye
        Get
            Return Me.discapacidadCtyeField
        End Get
        Set
            Me.discapacidadCtyeField = value
        End Set
    End Property
    
    Public Property DiscapacidadDescAsc() As tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDiscapacidadDiscapacidadDescAsc
        Get
            Return Me.discapacidadDescAscField
        End Get
        Set
            Me.discapacidadDescAscField = value
        End Set
    End Property
    
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDiscapacidadDiscapacidadCtye
    
    Private discapacidadField As Decimal
    
    Private asistenciaField As Decimal
    
    Private asistenciaFieldSpecified As Boolean
    
    Private totalField As Decimal
    
    Public Property Discapacidad() As Decimal
        Get
            Return Me.discapacidadField
        End Get
        Set
            Me.discapacidadField = value
        End Set
    End Property
    
    Public Property Asistencia() As Decimal
        Get
            Return Me.asistenciaField
        End Get
        Set
            Me.asistenciaField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property AsistenciaSpecified() As Boolean
        Get
            Return Me.asistenciaFieldSpecified
        End Get
        Set
            Me.asistenciaFieldSpecified = value
        End Set
    End Property
    
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023MinimoPersonalFamiliarMinimoDiscapacidadDiscapacidadDescAsc
    
    Private discapacidadDescField As Decimal
    
    Private discapacidadDescFieldSpecified As Boolean
    
    Private asistenciaDescField As Decimal
    
    Private asistenciaDescFieldSpecified As Boolean
    
    Private discapacidadAscField As Decimal
    
    Private discapacidadAscFieldSpecified As Boolean
    
    Private asistenciaAscField As Decimal
    
    Private asistenciaAscFieldSpecified As Boolean
    
    Private totalField As Decimal
    
    Public Property DiscapacidadDesc() As Decimal
        Get
            Return Me.discapacidadDescField
        End Get
        Set
            Me.discapacidadDescField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DiscapacidadDescSpecified() As Boolean
        Get
            Return Me.discapacidadDescFieldSpecified
        End Get
        Set
            Me.discapacidadDescFieldSpecified = value
        End Set
    End Property
    
    Public Property AsistenciaDesc() As Decimal
        Get
            Return Me.asistenciaDescField
        End Get
        Set
            Me.asistenciaDescField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property AsistenciaDescSpecified() As Boolean
        Get
            Return Me.asistenciaDescFieldSpecified
        End Get
        Set
            Me.asistenciaDescFieldSpecified = value
        End Set
    End Property
    
    Public Property DiscapacidadAsc() As Decimal
        Get
            Return Me.discapacidadAscField
        End Get
        Set
            Me.discapacidadAscField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DiscapacidadAscSpecified() As Boolean
        Get
            Return Me.discapacidadAscFieldSpecified
        End Get
        Set
            Me.discapacidadAscFieldSpecified = value
        End Set
    End Property
    
    Public Property AsistenciaAsc() As Decimal
        Get
            Return Me.asistenciaAscField
        End Get
        Set
            Me.asistenciaAscField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property AsistenciaAscSpecified() As Boolean
        Get
            Return Me.asistenciaAscFieldSpecified
        End Get
        Set
            Me.asistenciaAscFieldSpecified = value
        End Set
    End Property
    
    Public Property Total() As Decimal
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023Reduccion
    
    Private rdtosTrabajoField As Decimal
    
    Private reduccionMas2Field As Decimal
    
    Private reduccionMas2FieldSpecified As Boolean
    
    Private itemField As Decimal
    
    Private itemElementNameField As ItemChoiceType
    
    Public Property RdtosTrabajo() As Decimal
        Get
            Return Me.rdtosTrabajoField
        End Get
        Set
            Me.rdtosTrabajoField = value
        End Set
    End Property
    
    Public Property ReduccionMas2() As Decimal
        Get
            Return Me.reduccionMas2Field
        End Get
        Set
            Me.reduccionMas2Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ReduccionMas2Specified() As Boolean
        Get
            Return Me.reduccionMas2FieldSpecified
        End Get
        Set
            Me.reduccionMas2FieldSpecified = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Desempleado", GetType(Decimal)),  _
     System.Xml.Serialization.XmlElementAttribute("Pensionista", GetType(Decimal)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
    Public Property Item() As Decimal
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType
        Get
            Return Me.itemElementNameField
        End Get
        Set
            Me.itemElementNameField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023Descendientes
    
    Private computoDescendientesField As tipo_RetenidoSalida2023DescendientesComputoDescendientes
    
    Private menores3AñosField As tipo_RetenidoSalida2023DescendientesMenores3Años
    
    Private restoField As tipo_RetenidoSalida2023DescendientesResto
    
    Private conDiscapacidadField As tipo_RetenidoSalida2023DescendientesConDiscapacidad
    
    Public Property ComputoDescendientes() As tipo_RetenidoSalida2023DescendientesComputoDescendientes
        Get
            Return Me.computoDescendientesField
        End Get
        Set
            Me.computoDescendientesField = value
        End Set
    End Property
    
    Public Property Menores3Años() As tipo_RetenidoSalida2023DescendientesMenores3Años
        Get
            Return Me.menores3AñosField
        End Get
        Set
            Me.menores3AñosField = value
        End Set
    End Property
    
    Public Property Resto() As tipo_RetenidoSalida2023DescendientesResto
        Get
            Return Me.restoField
        End Get
        Set
            Me.restoField = value
        End Set
    End Property
    
    Public Property ConDiscapacidad() As tipo_RetenidoSalida2023DescendientesConDiscapacidad
        Get
            Return Me.conDiscapacidadField
        End Get
        Set
            Me.conDiscapacidadField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023DescendientesComputoDescendientes
    
    Private hijo1Field As tipo_Computo
    
    Private hijo2Field As tipo_Computo
    
    Private hijo2FieldSpecified As Boolean
    
    Private hijo3Field As tipo_Computo
    
    Private hijo3FieldSpecified As Boolean
    
    Private cuartoySucesivosField As tipo_RetenidoSalida2023DescendientesComputoDescendientesCuartoySucesivos
    
    Public Property Hijo1() As tipo_Computo
        Get
            Return Me.hijo1Field
        End Get
        Set
            Me.hijo1Field = value
        End Set
    End Property
    
    Public Property Hijo2() As tipo_Computo
        Get
            Return Me.hijo2Field
        End Get
        Set
            Me.hijo2Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Hijo2Specified() As Boolean
        Get
            Return Me.hijo2FieldSpecified
        End Get
        Set
            Me.hijo2FieldSpecified = value
        End Set
    End Property
    
    Public Property Hijo3() As tipo_Computo
        Get
            Return Me.hijo3Field
        End Get
        Set
            Me.hijo3Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Hijo3Specified() As Boolean
        Get
            Return Me.hijo3FieldSpecified
        End Get
        Set
            Me.hijo3FieldSpecified = value
        End Set
    End Property
    
    Public Property CuartoySucesivos() As tipo_RetenidoSalida2023DescendientesComputoDescendientesCuartoySucesivos
        Get
            Return Me.cuartoySucesivosField
        End Get
        Set
            Me.cuartoySucesivosField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023DescendientesComputoDescendientesCuartoySucesivos
    
    Private totalField As SByte
    
    Private porEnteroField As SByte
    
    Private porEnteroFieldSpecified As Boolean
    
    Public Property Total() As SByte
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
    
    Public Property PorEntero() As SByte
        Get
            Return Me.porEnteroField
        End Get
        Set
            Me.porEnteroField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PorEnteroSpecified() As Boolean
        Get
            Return Me.porEnteroFieldSpecified
        End Get
        Set
            Me.porEnteroFieldSpecified = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023DescendientesMenores3Años
    
    Private totalField As SByte
    
    Private porEnteroField As SByte
    
    Private porEnteroFieldSpecified As Boolean
    
    Public Property Total() As SByte
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
    
    Public Property PorEntero() As SByte
        Get
            Return Me.porEnteroField
        End Get
        Set
            Me.porEnteroField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PorEnteroSpecified() As Boolean
        Get
            Return Me.porEnteroFieldSpecified
        End Get
        Set
            Me.porEnteroFieldSpecified = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023DescendientesResto
    
    Private totalField As SByte
    
    Private porEnteroField As SByte
    
    Private porEnteroFieldSpecified As Boolean
    
    Public Property Total() As SByte
        Get
            Return Me.totalField
        End Get
        Set
            Me.totalField = value
        End Set
    End Property
    
    Public Property PorEntero() As SByte
        Get
            Return Me.porEnteroField
        End Get
        Set
            Me.porEnteroField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PorEnteroSpecified() As Boolean
        Get
            Return Me.porEnteroFieldSpecified
        End Get
        Set
            Me.porEnteroFieldSpecified = value
        End Set
    End Property
End Class
