<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tipo_RetenidoSalida2023)),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class tipo_RetenidoEntrada2023
    
    Private nifField As String
    
    Private apellidosNombreField As String
    
    Private añoNacimientoField As Integer
    
    Private comunidadAutonomaField As tipo_CCAA
    
    Private comunidadAutonomaFieldSpecified As Boolean
    
    Private residenciaCeutaMelillaField As tipo_RetenidoEntrada2023ResidenciaCeutaMelilla
    
    Private situacionFamiliarField As tipo_RetenidoEntrada2023SituacionFamiliar
    
    Private discapacidadField As tipo_Discapacidad
    
    Private situacionLaboralField As tipo_RetenidoEntrada2023SituacionLaboral
    
    Private descendienteField() As tipo_RetenidoEntrada2023Descendiente
    
    Private ascendienteField() As tipo_RetenidoEntrada2023Ascendiente
    
    Private retribAnualesField As Decimal
    
    Private reduccionesField As tipo_RetenidoEntrada2023Reducciones
    
    Private cotizacionesField As Decimal
    
    Private cotizacionesFieldSpecified As Boolean
    
    Private pensionCompensatoriaField As Decimal
    
    Private pensionCompensatoriaFieldSpecified As Boolean
    
    Private anualidadesHijosField As Decimal
    
    Private anualidadesHijosFieldSpecified As Boolean
    
    Private rdtosObtenidosCeutaMelillaField As tipo_RetenidoEntrada2023RdtosObtenidosCeutaMelilla
    
    Private pagoPrestamosViviendaField As tipo_RetenidoEntrada2023PagoPrestamosVivienda
    
    Private regularizacionField As tipo_RetenidoEntrada2023Regularizacion
    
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
    
    Public Property AñoNacimiento() As Integer
        Get
            Return Me.añoNacimientoField
        End Get
        Set
            Me.añoNacimientoField = value
        End Set
    End Property
    
    Public Property ComunidadAutonoma() As tipo_CCAA
        Get
            Return Me.comunidadAutonomaField
        End Get
        Set
            Me.comunidadAutonomaField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ComunidadAutonomaSpecified() As Boolean
        Get
            Return Me.comunidadAutonomaFieldSpecified
        End Get
        Set
            Me.comunidadAutonomaFieldSpecified = value
        End Set
    End Property
    
    Public Property ResidenciaCeutaMelilla() As tipo_RetenidoEntrada2023ResidenciaCeutaMelilla
        Get
            Return Me.residenciaCeutaMelillaField
        End Get
        Set
            Me.residenciaCeutaMelillaField = value
        End Set
    End Property
    
    Public Property SituacionFamiliar() As tipo_RetenidoEntrada2023SituacionFamiliar
        Get
            Return Me.situacionFamiliarField
        End Get
        Set
            Me.situacionFamiliarField = value
        End Set
    End Property
    
    Public Property Discapacidad() As tipo_Discapacidad
        Get
            Return Me.discapacidadField
        End Get
        Set
            Me.discapacidadField = value
        End Set
    End Property
    
    Public Property SituacionLaboral() As tipo_RetenidoEntrada2023SituacionLaboral
        Get
            Return Me.situacionLaboralField
        End Get
        Set
            Me.situacionLaboralField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Descendiente")>  _
    Public Property Descendiente() As tipo_RetenidoEntrada2023Descendiente()
        Get
            Return Me.descendienteField
        End Get
        Set
            Me.descendienteField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Ascendiente")>  _
    Public Property Ascendiente() As tipo_RetenidoEntrada2023Ascendiente()
        Get
            Return Me.ascendienteField
        End Get
        Set
            Me.ascendienteField = value
        End Set
    End Property
    
    Public Property RetribAnuales() As Decimal
        Get
            Return Me.retribAnualesField
        End Get
        Set
            Me.retribAnualesField = value
        End Set
    End Property
    
    Public Property Reducciones() As tipo_RetenidoEntrada2023Reducciones
        Get
            Return Me.reduccionesField
        End Get
        Set
            Me.reduccionesField = value
        End Set
    End Property
    
    Public Property Cotizaciones() As Decimal
        Get
            Return Me.cotizacionesField
        End Get
        Set
            Me.cotizacionesField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CotizacionesSpecified() As Boolean
        Get
            Return Me.cotizacionesFieldSpecified
        End Get
        Set
            Me.cotizacionesFieldSpecified = value
        End Set
    End Property
    
    Public Property PensionCompensatoria() As Decimal
        Get
            Return Me.pensionCompensatoriaField
        End Get
        Set
            Me.pensionCompensatoriaField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PensionCompensatoriaSpecified() As Boolean
        Get
            Return Me.pensionCompensatoriaFieldSpecified
        End Get
        Set
            Me.pensionCompensatoriaFieldSpecified = value
        End Set
    End Property
    
    Public Property AnualidadesHijos() As Decimal
        Get
            Return Me.anualidadesHijosField
        End Get
        Set
            Me.anualidadesHijosField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property AnualidadesHijosSpecified() As Boolean
        Get
            Return Me.anualidadesHijosFieldSpecified
        End Get
        Set
            Me.anualidadesHijosFieldSpecified = value
        End Set
    End Property
    
    Public Property RdtosObtenidosCeutaMelilla() As tipo_RetenidoEntrada2023RdtosObtenidosCeutaMelilla
        Get
            Return Me.rdtosObtenidosCeutaMelillaField
        End Get
        Set
            Me.rdtosObtenidosCeutaMelillaField = value
        End Set
    End Property
    
    Public Property PagoPrestamosVivienda() As tipo_RetenidoEntrada2023PagoPrestamosVivienda
        Get
            Return Me.pagoPrestamosViviendaField
        End Get
        Set
            Me.pagoPrestamosViviendaField = value
        End Set
    End Property
    
    Public Property Regularizacion() As tipo_RetenidoEntrada2023Regularizacion
        Get
            Return Me.regularizacionField
        End Get
        Set
            Me.regularizacionField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoEntrada2023SituacionFamiliar
    
    Private itemField As Object
    
    <System.Xml.Serialization.XmlElementAttribute("Situacion1", GetType(tipo_RetenidoEntrada2023SituacionFamiliarSituacion1)),  _
     System.Xml.Serialization.XmlElementAttribute("Situacion2", GetType(tipo_RetenidoEntrada2023SituacionFamiliarSituacion2)),  _
     System.Xml.Serialization.XmlElementAttribute("Situacion3", GetType(tipo_RetenidoEntrada2023SituacionFamiliarSituacion3))>  _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoEntrada2023SituacionLaboral
    
    Private itemField As Object
    
    <System.Xml.Serialization.XmlElementAttribute("Desempleado", GetType(tipo_RetenidoEntrada2023SituacionLaboralDesempleado)),  _
     System.Xml.Serialization.XmlElementAttribute("OtraSituacion", GetType(tipo_RetenidoEntrada2023SituacionLaboralOtraSituacion)),  _
     System.Xml.Serialization.XmlElementAttribute("Pensionista", GetType(tipo_RetenidoEntrada2023SituacionLaboralPensionista)),  _
     System.Xml.Serialization.XmlElementAttribute("TrabajadorActivo", GetType(tipo_RetenidoEntrada2023SituacionLaboralTrabajadorActivo))>  _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoEntrada2023SituacionLaboralTrabajadorActivo
    
    Private contratoField As Integer
    
    Private movilidadGeograficaField As tipo_RetenidoEntrada2023SituacionLaboralTrabajadorActivoMovilidadGeografica
    
    Public Property Contrato() As Integer
        Get
            Return Me.contratoField
        End Get
        Set
            Me.contratoField = value
        End Set
    End Property
    
    Public Property MovilidadGeografica() As tipo_RetenidoEntrada2023SituacionLaboralTrabajadorActivoMovilidadGeografica
        Get
            Return Me.movilidadGeograficaField
        End Get
        Set
            Me.movilidadGeograficaField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoEntrada2023Descendiente
    
    Private añoNacimientoField As Integer
    
    Private añoAdopcionField As Integer
    
    Private añoAdopcionFieldSpecified As Boolean
    
    Private computadoEnteroField As tipo_RetenidoEntrada2023DescendienteComputadoEntero
    
    Private discapacidadField As tipo_Discapacidad
    
    Public Property AñoNacimiento() As Integer
        Get
            Return Me.añoNacimientoField
        End Get
        Set
            Me.añoNacimientoField = value
        End Set
    End Property
    
    Public Property AñoAdopcion() As Integer
        Get
            Return Me.añoAdopcionField
        End Get
        Set
            Me.añoAdopcionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property AñoAdopcionSpecified() As Boolean
        Get
            Return Me.añoAdopcionFieldSpecified
        End Get
        Set
            Me.añoAdopcionFieldSpecified = value
        End Set
    End Property
    
    Public Property ComputadoEntero() As tipo_RetenidoEntrada2023DescendienteComputadoEntero
        Get
            Return Me.computadoEnteroField
        End Get
        Set
            Me.computadoEnteroField = value
        End Set
    End Property
    
    Public Property Discapacidad() As tipo_Discapacidad
        Get
            Return Me.discapacidadField
        End Get
        Set
            Me.discapacidadField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoEntrada2023Ascendiente
    
    Private añoNacimientoField As Integer
    
    Private convivenciaField As Integer
    
    Private discapacidadField As tipo_Discapacidad
    
    Public Property AñoNacimiento() As Integer
        Get
            Return Me.añoNacimientoField
        End Get
        Set
            Me.añoNacimientoField = value
        End Set
    End Property
    
    Public Property Convivencia() As Integer
        Get
            Return Me.convivenciaField
        End Get
        Set
            Me.convivenciaField = value
        End Set
    End Property
    
    Public Property Discapacidad() As tipo_Discapacidad
        Get
            Return Me.discapacidadField
        End Get
        Set
            Me.discapacidadField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoEntrada2023Reducciones
    
    Private irregularidad1Field As Decimal
    
    Private irregularidad1FieldSpecified As Boolean
    
    Private irregularidad2Field As Decimal
    
    Private irregularidad2FieldSpecified As Boolean
    
    Public Property Irregularidad1() As Decimal
        Get
            Return Me.irregularidad1Field
        End Get
        Set
            Me.irregularidad1Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Irregularidad1Specified() As Boolean
        Get
            Return Me.irregularidad1FieldSpecified
        End Get
        Set
            Me.irregularidad1FieldSpecified = value
        End Set
    End Property
    
    Public Property Irregularidad2() As Decimal
        Get
            Return Me.irregularidad2Field
        End Get
        Set
            Me.irregularidad2Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property Irregularidad2Specified() As Boolean
        Get
            Return Me.irregularidad2FieldSpecified
        End Get
        Set
            Me.irregularidad2FieldSpecified = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023DescendientesConDiscapacidad
    
    Private enGrado1Field As tipo_RetenidoSalida2023DescendientesConDiscapacidadEnGrado1
    
    Private enGrado2Field As tipo_RetenidoSalida2023DescendientesConDiscapacidadEnGrado2
    
    Public Property EnGrado1() As tipo_RetenidoSalida2023DescendientesConDiscapacidadEnGrado1
        Get
            Return Me.enGrado1Field
        End Get
        Set
            Me.enGrado1Field = value
        End Set
    End Property
    
    Public Property EnGrado2() As tipo_RetenidoSalida2023DescendientesConDiscapacidadEnGrado2
        Get
            Return Me.enGrado2Field
        End Get
        Set
            Me.enGrado2Field = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023DescendientesConDiscapacidadEnGrado1
    
    Private totalField As SByte
    
    Private porEnteroField As SByte
    
    Private porEnteroFieldSpecified As Boolean
    
    Private conMovilidadReducidaField As tipo_RetenidoSalida2023DescendientesConDiscapacidadEnGrado1ConMovilidadReducida
    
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
    
    Public Property ConMovilidadReducida() As tipo_RetenidoSalida2023DescendientesConDiscapacidadEnGrado1ConMovilidadReducida
        Get
            Return Me.conMovilidadReducidaField
        End Get
        Set
            Me.conMovilidadReducidaField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023DescendientesConDiscapacidadEnGrado1ConMovilidadReducida
    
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

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023DescendientesConDiscapacidadEnGrado2
    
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

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023Ascendientes
    
    Private menores75Field As tipo_RetenidoSalida2023AscendientesMenores75
    
    Private mayores75Field As tipo_RetenidoSalida2023AscendientesMayores75
    
    Private conDiscapacidadField As tipo_RetenidoSalida2023AscendientesConDiscapacidad
    
    Public Property Menores75() As tipo_RetenidoSalida2023AscendientesMenores75
        Get
            Return Me.menores75Field
        End Get
        Set
            Me.menores75Field = value
        End Set
    End Property
    
    Public Property Mayores75() As tipo_RetenidoSalida2023AscendientesMayores75
        Get
            Return Me.mayores75Field
        End Get
        Set
            Me.mayores75Field = value
        End Set
    End Property
    
    Public Property ConDiscapacidad() As tipo_RetenidoSalida2023AscendientesConDiscapacidad
        Get
            Return Me.conDiscapacidadField
        End Get
        Set
            Me.conDiscapacidadField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023AscendientesMenores75
    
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

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023AscendientesMayores75
    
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

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023AscendientesConDiscapacidad
    
    Private enGrado1Field As tipo_RetenidoSalida2023AscendientesConDiscapacidadEnGrado1
    
    Private enGrado2Field As tipo_RetenidoSalida2023AscendientesConDiscapacidadEnGrado2
    
    Public Property EnGrado1() As tipo_RetenidoSalida2023AscendientesConDiscapacidadEnGrado1
        Get
            Return Me.enGrado1Field
        End Get
        Set
            Me.enGrado1Field = value
        End Set
    End Property
    
    Public Property EnGrado2() As tipo_RetenidoSalida2023AscendientesConDiscapacidadEnGrado2
        Get
            Return Me.enGrado2Field
        End Get
        Set
            Me.enGrado2Field = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023AscendientesConDiscapacidadEnGrado1
    
    Private totalField As SByte
    
    Private porEnteroField As SByte
    
    Private porEnteroFieldSpecified As Boolean
    
    Private conMovilidadReducidaField As tipo_RetenidoSalida2023AscendientesConDiscapacidadEnGrado1ConMovilidadReducida
    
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
    
    Public Property ConMovilidadReducida() As tipo_RetenidoSalida2023AscendientesConDiscapacidadEnGrado1ConMovilidadReducida
        Get
            Return Me.conMovilidadReducidaField
        End Get
        Set
            Me.conMovilidadReducidaField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023AscendientesConDiscapacidadEnGrado1ConMovilidadReducida
    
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

<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class tipo_RetenidoSalida2023AscendientesConDiscapacidadEnGrado2
    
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
