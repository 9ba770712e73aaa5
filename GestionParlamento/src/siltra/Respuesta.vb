' Declares data classes that XmlSerializer maps onto reply documents in the Respuesta XML
' namespace, plus a ReciboLiquidacionCotizaciones root in a namespace of its own. Respuesta is the
' top element. Its Items hold AccionDatosBancarios1 and Liquidacion5 entries, and a Liquidacion5
' nests months (LiquidacionMes1), then workers (Trabajador3), then spans (Tramo3), with Dato1
' code/value pairs and error lists at several levels. No class here holds logic: every property
' only reads or writes its private backing field, so data moves only when the serializer fills the
' object graph on read and walks it on write. Before writing, callers must keep each Specified
' flag and the ItemsElementName array in step with the property they govern.
Namespace siltra
''' <summary>
''' Root of a reply. XmlRoot gives no element name, so the element takes the class name Respuesta in
''' the Respuesta namespace. AnonymousType True binds the class to an inline schema type with no
''' type name of its own. Serializable and DebuggerStepThrough, repeated on every class, only allow
''' field-level runtime serialization and let the debugger step over these accessors.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Respuesta
    
    ''' <summary>
    ''' Kept as the exact text read from the document. Nothing in this class checks or converts it,
    ''' so any validation is up to the caller.
    ''' </summary>
    Private autorizadoField As String
    
    Private codigoEnvioField As String
    
    Private referenciaExternaField As String
    
    ''' <summary>
    ''' Because this is an enum, it always holds some member, even when the element was missing from
    ''' the XML. Only indicadorRectificacionFieldSpecified tells a real value from that default.
    ''' </summary>
    Private indicadorRectificacionField As IndicadorRectificacion1
    
    Private indicadorRectificacionFieldSpecified As Boolean
    
    Private erroresField() As [Error]
    
    Private itemsField() As Object
    
    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set
            Me.autorizadoField = value
        End Set
    End Property
    
    Public Property CodigoEnvio() As String
        Get
            Return Me.codigoEnvioField
        End Get
        Set
            Me.codigoEnvioField = value
        End Set
    End Property
    
    Public Property ReferenciaExterna() As String
        Get
            Return Me.referenciaExternaField
        End Get
        Set
            Me.referenciaExternaField = value
        End Set
    End Property
    
    Public Property IndicadorRectificacion() As IndicadorRectificacion1
        Get
            Return Me.indicadorRectificacionField
        End Get
        Set
            Me.indicadorRectificacionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlSerializer pairs this flag with IndicadorRectificacion through the NameSpecified
    ''' convention. When the flag is False, the element is left out on write whatever the enum
    ''' holds. On read, the serializer sets it True only if the element was present. Code that
    ''' assigns IndicadorRectificacion must also set this flag to True, or the value is silently
    ''' dropped.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property IndicadorRectificacionSpecified() As Boolean
        Get
            Return Me.indicadorRectificacionFieldSpecified
        End Get
        Set
            Me.indicadorRectificacionFieldSpecified = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Errores", GetType(Errores))>  _
    Public Property Errores() As [Error]()
        Get
            Return Me.erroresField
        End Get
        Set
            Me.erroresField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Two XmlElement attributes on one Object array form a repeated choice. On write, each entry's
    ''' runtime type picks the element name: AccionDatosBancarios1 becomes AccionDatosBancarios and
    ''' Liquidacion5 becomes Liquidacion. On read, each such element becomes an instance of its
    ''' mapped class, in document order. The two kinds can interleave, so callers test each entry
    ''' with TypeOf before casting instead of assuming a fixed position.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("AccionDatosBancarios", GetType(AccionDatosBancarios1)),  _
     System.Xml.Serialization.XmlElementAttribute("Liquidacion", GetType(Liquidacion5))>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps a run of Error elements. The property uses XmlElement rather than XmlArray, so each error
''' appears as a direct Error child of Errores with no extra wrapper.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Errores
    
    Private errorField() As [Error]
    
    <System.Xml.Serialization.XmlElementAttribute("Error")>  _
    Public Property [Error]() As [Error]()
        Get
            Return Me.errorField
        End Get
        Set
            Me.errorField = value
        End Set
    End Property
End Class

''' <summary>
''' A single error entry. The code and the description are both plain strings, so matching on a code
''' is a string comparison made by the caller.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=False)>
Public Class [Error]

    Private codigoErrField As String

    Private descripcionField As String

    Public Property CodigoErr() As String
        Get
            Return Me.codigoErrField
        End Get
        Set
            Me.codigoErrField = value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return Me.descripcionField
        End Get
        Set
            Me.descripcionField = value
        End Set
    End Property
End Class

''' <summary>
''' XmlRoot supplies the element name AccionDatosBancarios, so the class name's numeric suffix never
''' reaches the XML. It carries the account, the kind of movement and action, the bank data, and any
''' errors reported for this action.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("AccionDatosBancarios", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class AccionDatosBancarios1
    
    Private cccField As CtaCot8
    
    ''' <summary>
    ''' Enum-typed with a companion flag, so an absent element and the enum's first member can be
    ''' told apart.
    ''' </summary>
    Private tipoMovimientoField As TipoMovimiento2
    
    ''' <summary>
    ''' XmlSerializer writes TipoMovimiento only while this is True, and sets it True on read only
    ''' when the element was present.
    ''' </summary>
    Private tipoMovimientoFieldSpecified As Boolean
    
    Private tipoAccionField As TipoAccion1
    
    ''' <summary>
    ''' Works like tipoMovimientoFieldSpecified, but for TipoAccion. Forgetting to set it after
    ''' assigning TipoAccion leaves the element out of the output.
    ''' </summary>
    Private tipoAccionFieldSpecified As Boolean
    
    Private datosBancariosField As DatosBancarios4
    
    ''' <summary>
    ''' Here the errors sit in a single Errores wrapper object rather than an Error array. The
    ''' entries are therefore reached through Errores.Error, and that property is Nothing when no
    ''' wrapper was present.
    ''' </summary>
    Private erroresField As Errores
    
    Public Property Ccc() As CtaCot8
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
        End Set
    End Property
    
    Public Property TipoMovimiento() As TipoMovimiento2
        Get
            Return Me.tipoMovimientoField
        End Get
        Set
            Me.tipoMovimientoField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TipoMovimientoSpecified() As Boolean
        Get
            Return Me.tipoMovimientoFieldSpecified
        End Get
        Set
            Me.tipoMovimientoFieldSpecified = value
        End Set
    End Property
    
    Public Property TipoAccion() As TipoAccion1
        Get
            Return Me.tipoAccionField
        End Get
        Set
            Me.tipoAccionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TipoAccionSpecified() As Boolean
        Get
            Return Me.tipoAccionFieldSpecified
        End Get
        Set
            Me.tipoAccionFieldSpecified = value
        End Set
    End Property
    
    Public Property DatosBancarios() As DatosBancarios4
        Get
            Return Me.datosBancariosField
        End Get
        Set
            Me.datosBancariosField = value
        End Set
    End Property
    
    Public Property Errores() As Errores
        Get
            Return Me.erroresField
        End Get
        Set
            Me.erroresField = value
        End Set
    End Property
End Class

''' <summary>
''' TypeName CtaCot gives this shape a named schema type, and Liquidacion5 reuses it for both Ccc
''' and the CccConcertado choice. All three parts stay strings, so leading zeros in the province or
''' number survive a round trip unchanged.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class CtaCot8
    
    Private regimenField As String
    
    Private provinciaField As String
    
    Private numeroField As String
    
    Public Property Regimen() As String
        Get
            Return Me.regimenField
        End Get
        Set
            Me.regimenField = value
        End Set
    End Property
    
    Public Property Provincia() As String
        Get
            Return Me.provinciaField
        End Get
        Set
            Me.provinciaField = value
        End Set
    End Property
    
    Public Property Numero() As String
        Get
            Return Me.numeroField
        End Get
        Set
            Me.numeroField = value
        End Set
    End Property
End Class

''' <summary>
''' IBAN and holder are stored as given. This class checks neither the IBAN's format nor its check
''' digits.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("DatosBancarios", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class DatosBancarios4
    
    Private iBANField As String
    
    Private titularField As Titular4
    
    Public Property IBAN() As String
        Get
            Return Me.iBANField
        End Get
        Set
            Me.iBANField = value
        End Set
    End Property
    
    Public Property Titular() As Titular4
        Get
            Return Me.titularField
        End Get
        Set
            Me.titularField = value
        End Set
    End Property
End Class

''' <summary>
''' A holder is an identity document (Ipf5) plus a name string. Either may be Nothing if its element
''' was absent.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("Titular", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Titular4
    
    Private ipfTitularField As Ipf5
    
    Private nombreTitularField As String
    
    Public Property IpfTitular() As Ipf5
        Get
            Return Me.ipfTitularField
        End Get
        Set
            Me.ipfTitularField = value
        End Set
    End Property
    
    Public Property NombreTitular() As String
        Get
            Return Me.nombreTitularField
        End Get
        Set
            Me.nombreTitularField = value
        End Set
    End Property
End Class

''' <summary>
''' Named schema type Ipf, holding a document kind and its number as two strings. The two are
''' meaningful only together, and neither is validated here.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Ipf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("IpfTitular", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Ipf5
    
    Private tipoIpfField As String
    
    Private numeroIpfField As String
    
    Public Property TipoIpf() As String
        Get
            Return Me.tipoIpfField
        End Get
        Set
            Me.tipoIpfField = value
        End Set
    End Property
    
    Public Property NumeroIpf() As String
        Get
            Return Me.numeroIpfField
        End Get
        Set
            Me.numeroIpfField = value
        End Set
    End Property
End Class

''' <summary>
''' Result of one settlement request. The fixed properties Ccc, FechaHoraRecaudacion,
''' NumeroLiquidacion, the error and data arrays, the months and the untreated data sit beside a
''' choice array, Items, that echoes request parameters. The choice array needs ItemsElementName
''' kept parallel to it, because several element names share one .NET type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Liquidacion5
    
    Private cccField As CtaCot8
    
    Private itemsField() As Object
    
    ''' <summary>
    ''' Parallel to itemsField. Entry i names the element used for Items(i), so the two arrays must
    ''' always have the same length.
    ''' </summary>
    Private itemsElementNameField() As ItemsChoiceType1
    
    Private fechaHoraRecaudacionField As FechaHoraRecaudacion1
    
    Private numeroLiquidacionField As String
    
    Private erroresField() As [Error]
    
    Private datosLiquidacionField() As Dato1
    
    Private liquidacionMesField() As LiquidacionMes1
    
    Private datosNoTratadosField As DatosNoTratados
    
    Public Property Ccc() As CtaCot8
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Periodo6 is mapped to three names (FechaControl, PeriodoDesde, PeriodoHasta) and String to
    ''' two (NumeroLiquidacionSolicitado, Tipo). The runtime type therefore cannot choose the
    ''' element name, and XmlChoiceIdentifier reads the name from ItemsElementName instead. For
    ''' example, Items = {p1, "X"} with ItemsElementName = {the PeriodoHasta member, the Tipo
    ''' member} writes p1 as PeriodoHasta and "X" as Tipo. On read, both arrays are filled together
    ''' in document order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("AceptarBasesAnteriores", GetType(AceptarBasesAnteriores1)),  _
     System.Xml.Serialization.XmlElementAttribute("CccConcertado", GetType(CtaCot8)),  _
     System.Xml.Serialization.XmlElementAttribute("FechaControl", GetType(Periodo6)),  _
     System.Xml.Serialization.XmlElementAttribute("NumeroLiquidacionSolicitado", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("PeriodoDesde", GetType(Periodo6)),  _
     System.Xml.Serialization.XmlElementAttribute("PeriodoHasta", GetType(Periodo6)),  _
     System.Xml.Serialization.XmlElementAttribute("RectificacionFueraPlazo", GetType(RectificacionFueraPlazo1)),  _
     System.Xml.Serialization.XmlElementAttribute("Tipo", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemsElementName")>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps this array out of the XML itself. Its only role is to serve as the choice
    ''' identifier for Items. The enum members of ItemsChoiceType1 correspond to the element names
    ''' listed on Items. When adding an entry to Items, append the matching member here at the same
    ''' index, or the serializer cannot name the element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ItemsElementName"),  _
     System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemsElementName() As ItemsChoiceType1()
        Get
            Return Me.itemsElementNameField
        End Get
        Set
            Me.itemsElementNameField = value
        End Set
    End Property
    
    Public Property FechaHoraRecaudacion() As FechaHoraRecaudacion1
        Get
            Return Me.fechaHoraRecaudacionField
        End Get
        Set
            Me.fechaHoraRecaudacionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The settlement number is held as text, with no numeric parsing, so any padding in the
    ''' document is kept.
    ''' </summary>
    Public Property NumeroLiquidacion() As String
        Get
            Return Me.numeroLiquidacionField
        End Get
        Set
            Me.numeroLiquidacionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Errores", GetType(Errores))>  _
    Public Property Errores() As [Error]()
        Get
            Return Me.erroresField
        End Get
        Set
            Me.erroresField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("DatosLiquidacion", GetType(DatosLiquidacion2))>  _
    Public Property DatosLiquidacion() As Dato1()
        Get
            Return Me.datosLiquidacionField
        End Get
        Set
            Me.datosLiquidacionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Plain XmlElement on an array, so each LiquidacionMes child maps to one LiquidacionMes1 with
    ''' no surrounding wrapper element. Their order follows the document.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("LiquidacionMes")>  _
    Public Property LiquidacionMes() As LiquidacionMes1()
        Get
            Return Me.liquidacionMesField
        End Get
        Set
            Me.liquidacionMesField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Holds data sections returned without being processed. Its Items reuse the DatosLiquidacion2
    ''' and LiquidacionMes1 shapes, so the same reading code can walk them.
    ''' </summary>
    Public Property DatosNoTratados() As DatosNoTratados
        Get
            Return Me.datosNoTratadosField
        End Get
        Set
            Me.datosNoTratadosField = value
        End Set
    End Property
End Class

''' <summary>
''' Named schema type Periodo: a month enum and a year string. The XmlRoot name PeriodoDesde applies
''' only when a Periodo6 is serialized on its own. Inside Liquidacion5 the name comes from
''' ItemsElementName, and inside LiquidacionMes1 it comes from the property MesLiquidativo.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Periodo6
    
    ''' <summary>
    ''' Mes7 has no Specified companion, so XmlSerializer always writes Mes, even when it was never
    ''' assigned and still holds the enum's default member.
    ''' </summary>
    Private mesField As Mes7
    
    ''' <summary>
    ''' The year is kept as text exactly as received. Comparing two periods requires the caller to
    ''' parse it.
    ''' </summary>
    Private anhoField As String
    
    Public Property Mes() As Mes7
        Get
            Return Me.mesField
        End Get
        Set
            Me.mesField = value
        End Set
    End Property
    
    Public Property Anho() As String
        Get
            Return Me.anhoField
        End Get
        Set
            Me.anhoField = value
        End Set
    End Property
End Class

''' <summary>
''' Request details for a correction made out of time: the settlement number asked for and a reason.
''' Both are free strings.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("RectificacionFueraPlazo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class RectificacionFueraPlazo1
    
    Private numeroLiquidacionSolicitadoField As String
    
    Private motivoRectificacionField As String
    
    Public Property NumeroLiquidacionSolicitado() As String
        Get
            Return Me.numeroLiquidacionSolicitadoField
        End Get
        Set
            Me.numeroLiquidacionSolicitadoField = value
        End Set
    End Property
    
    Public Property MotivoRectificacion() As String
        Get
            Return Me.motivoRectificacionField
        End Get
        Set
            Me.motivoRectificacionField = value
        End Set
    End Property
End Class

''' <summary>
''' Keeps the collection date (Fecha7) and the time (a string) separate rather than combining them
''' into a DateTime. A caller that needs a single moment must parse and join both parts.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("FechaHoraRecaudacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class FechaHoraRecaudacion1
    
    Private fechaRecaudacionField As Fecha7
    
    Private horaRecaudacionField As String
    
    ''' <summary>
    ''' Fecha7 is a named Fecha type, so this same shape also serves the four dates on Tramo3.
    ''' </summary>
    Public Property FechaRecaudacion() As Fecha7
        Get
            Return Me.fechaRecaudacionField
        End Get
        Set
            Me.fechaRecaudacionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The time stays in whatever textual form the document used. No format is imposed on write.
    ''' </summary>
    Public Property HoraRecaudacion() As String
        Get
            Return Me.horaRecaudacionField
        End Get
        Set
            Me.horaRecaudacionField = value
        End Set
    End Property
End Class

''' <summary>
''' Named schema type Fecha. Day and year are strings while the month is the Mes7 enum, so turning a
''' Fecha7 into a date needs string parsing plus an enum-to-number mapping done by the caller.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("FechaRecaudacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Fecha7
    
    Private diaField As String
    
    ''' <summary>
    ''' Like Periodo6.Mes, this has no Specified flag and is always serialized, even when unset.
    ''' </summary>
    Private mesField As Mes7
    
    Private anhoField As String
    
    Public Property Dia() As String
        Get
            Return Me.diaField
        End Get
        Set
            Me.diaField = value
        End Set
    End Property
    
    Public Property Mes() As Mes7
        Get
            Return Me.mesField
        End Get
        Set
            Me.mesField = value
        End Set
    End Property
    
    Public Property Anho() As String
        Get
            Return Me.anhoField
        End Get
        Set
            Me.anhoField = value
        End Set
    End Property
End Class

''' <summary>
''' Wrapper whose Dato children, with no inner wrapper, each map to one Dato1 in document order.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("DatosLiquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class DatosLiquidacion2
    
    Private datoField() As Dato1
    
    <System.Xml.Serialization.XmlElementAttribute("Dato")>  _
    Public Property Dato() As Dato1()
        Get
            Return Me.datoField
        End Get
        Set
            Me.datoField = value
        End Set
    End Property
End Class

''' <summary>
''' A single data item: a kind (TipoDato1), a code and a value, plus errors tied to this item. Valor
''' stays a string whatever TipoDato says, so numeric or date values must be parsed by the caller
''' according to the kind.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("Dato", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Dato1
    
    ''' <summary>
    ''' Enum without a Specified flag, so it is always written on serialization.
    ''' </summary>
    Private tipoDatoField As TipoDato1
    
    Private codigoField As String
    
    Private valorField As String
    
    Private erroresField() As [Error]
    
    Public Property TipoDato() As TipoDato1
        Get
            Return Me.tipoDatoField
        End Get
        Set
            Me.tipoDatoField = value
        End Set
    End Property
    
    Public Property Codigo() As String
        Get
            Return Me.codigoField
        End Get
        Set
            Me.codigoField = value
        End Set
    End Property
    
    Public Property Valor() As String
        Get
            Return Me.valorField
        End Get
        Set
            Me.valorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Errores", GetType(Errores))>  _
    Public Property Errores() As [Error]()
        Get
            Return Me.erroresField
        End Get
        Set
            Me.erroresField = value
        End Set
    End Property
End Class

''' <summary>
''' Results for one month of a settlement. MesLiquidativo names the month, and Items carries that
''' month's data, errors and worker lists as a typed choice.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("LiquidacionMes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class LiquidacionMes1
    
    Private mesLiquidativoField As Periodo6
    
    Private itemsField() As Object
    
    Public Property MesLiquidativo() As Periodo6
        Get
            Return Me.mesLiquidativoField
        End Get
        Set
            Me.mesLiquidativoField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The three mapped types are distinct, so each entry's runtime type alone picks its element
    ''' name and no choice identifier is needed. Entries keep their document order, and a kind may
    ''' repeat, for example two Trabajadores blocks around an Errores block.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DatosMes", GetType(DatosMes1)),  _
     System.Xml.Serialization.XmlElementAttribute("Errores", GetType(Errores)),  _
     System.Xml.Serialization.XmlElementAttribute("Trabajadores", GetType(Trabajadores3))>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

''' <summary>
''' Month-level data items: Dato children mapped directly to Dato1 entries.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("DatosMes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class DatosMes1
    
    Private datoField() As Dato1
    
    <System.Xml.Serialization.XmlElementAttribute("Dato")>  _
    Public Property Dato() As Dato1()
        Get
            Return Me.datoField
        End Get
        Set
            Me.datoField = value
        End Set
    End Property
End Class

''' <summary>
''' Wrapper that holds Trabajador children directly. An empty wrapper and a missing wrapper look
''' different to callers, since the first yields an instance and the second yields Nothing in the
''' owning Items.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("Trabajadores", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Trabajadores3
    
    Private trabajadorField() As Trabajador3
    
    <System.Xml.Serialization.XmlElementAttribute("Trabajador")>  _
    Public Property Trabajador() As Trabajador3()
        Get
            Return Me.trabajadorField
        End Get
        Set
            Me.trabajadorField = value
        End Set
    End Property
End Class

''' <summary>
''' One worker within a month. Naf is the key carried as text, followed by worker-level errors and
''' the worker's spans.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("Trabajador", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Trabajador3
    
    ''' <summary>
    ''' Kept as a string so the exact characters of the document, including leading zeros, are
    ''' preserved.
    ''' </summary>
    Private nafField As String
    
    Private erroresField() As [Error]
    
    Private tramosField() As Tramo3
    
    Public Property Naf() As String
        Get
            Return Me.nafField
        End Get
        Set
            Me.nafField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Errores", GetType(Errores))>  _
    Public Property Errores() As [Error]()
        Get
            Return Me.erroresField
        End Get
        Set
            Me.erroresField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlArrayItem makes the array serialize inside a Tramos wrapper element, with one Tramo child
    ''' per entry. IsNullable False means a Nothing entry is skipped rather than written as an
    ''' xsi:nil element. The Tramos3 class further on has the same XML shape, but this property does
    ''' not use it.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Tramo", IsNullable:=false)>  _
    Public Property Tramos() As Tramo3()
        Get
            Return Me.tramosField
        End Get
        Set
            Me.tramosField = value
        End Set
    End Property
End Class

''' <summary>
''' One span of a worker's month. It carries two pairs of Fecha7 bounds (the alta range and the span
''' range) and a choice of data, errors and a deletion mark. Nothing here checks that a start comes
''' before its end or that the span lies within the alta range.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("Tramo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Tramo3
    
    ''' <summary>
    ''' Any of these four dates is Nothing when its element was absent. Callers must check for that
    ''' before reading Dia, Mes or Anho.
    ''' </summary>
    Private fechaDesdeAltaField As Fecha7
    
    Private fechaHastaAltaField As Fecha7
    
    Private fechaDesdeField As Fecha7
    
    Private fechaHastaField As Fecha7
    
    Private itemsField() As Object
    
    Public Property FechaDesdeAlta() As Fecha7
        Get
            Return Me.fechaDesdeAltaField
        End Get
        Set
            Me.fechaDesdeAltaField = value
        End Set
    End Property
    
    Public Property FechaHastaAlta() As Fecha7
        Get
            Return Me.fechaHastaAltaField
        End Get
        Set
            Me.fechaHastaAltaField = value
        End Set
    End Property
    
    Public Property FechaDesde() As Fecha7
        Get
            Return Me.fechaDesdeField
        End Get
        Set
            Me.fechaDesdeField = value
        End Set
    End Property
    
    Public Property FechaHasta() As Fecha7
        Get
            Return Me.fechaHastaField
        End Get
        Set
            Me.fechaHastaField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each of the three types maps to exactly one element name, so the runtime type selects the
    ''' name. On read, for example, a MarcaBorrado element yields a MarcaBorrado1 entry placed in
    ''' document order among any DatosTramo1 and Errores entries.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DatosTramo", GetType(DatosTramo1)),  _
     System.Xml.Serialization.XmlElementAttribute("Errores", GetType(Errores)),  _
     System.Xml.Serialization.XmlElementAttribute("MarcaBorrado", GetType(MarcaBorrado1))>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

''' <summary>
''' Span-level data items: Dato children, each mapped to a Dato1.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("DatosTramo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class DatosTramo1
    
    Private datoField() As Dato1
    
    <System.Xml.Serialization.XmlElementAttribute("Dato")>  _
    Public Property Dato() As Dato1()
        Get
            Return Me.datoField
        End Get
        Set
            Me.datoField = value
        End Set
    End Property
End Class

''' <summary>
''' XmlRoot gives no name, so the element is called DatosNoTratados after the class. Its Items
''' choose between the two section shapes by runtime type, exactly as the same element names do
''' inside Liquidacion5.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class DatosNoTratados
    
    ''' <summary>
    ''' Holds a mix of DatosLiquidacion2 and LiquidacionMes1 entries in document order, so callers
    ''' must type-test each entry.
    ''' </summary>
    Private itemsField() As Object
    
    <System.Xml.Serialization.XmlElementAttribute("DatosLiquidacion", GetType(DatosLiquidacion2)),  _
     System.Xml.Serialization.XmlElementAttribute("LiquidacionMes", GetType(LiquidacionMes1))>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

''' <summary>
''' Standalone mapping of a Tramos element that holds Tramo children. It is usable only when a
''' Tramos fragment is serialized by itself, because Trabajador3 models its spans through an
''' XmlArrayItem array instead.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta"),  _
 System.Xml.Serialization.XmlRootAttribute("Tramos", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/Respuesta", IsNullable:=false)>  _
Public Class Tramos3
    
    Private tramoField() As Tramo3
    
    <System.Xml.Serialization.XmlElementAttribute("Tramo")>  _
    Public Property Tramo() As Tramo3()
        Get
            Return Me.tramoField
        End Get
        Set
            Me.tramoField = value
        End Set
    End Property
End Class

''' <summary>
''' Root of a separate document in the ReciboLiquidacionCotizaciones namespace. A serializer built
''' for Respuesta will not read it, and it needs its own XmlSerializer for this type. Its elements
''' must carry this namespace, or they are not matched on read.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=false)>  _
Public Class ReciboLiquidacionCotizaciones

    Private autorizadoField As String

    ''' <summary>
    ''' Each receipt carries one settlement, held as a single object rather than in an Items choice.
    ''' </summary>
    Private liquidacionField As Liquidacion6

    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set
            Me.autorizadoField = value
        End Set
    End Property

    Public Property Liquidacion() As Liquidacion6
        Get
            Return Me.liquidacionField
        End Get
        Set
            Me.liquidacionField = value
        End Set
    End Property
End Class

''' <summary>
''' Settlement section of the receipt document. Unlike Liquidacion5, each element has its own typed
''' property, so there is no ItemsElementName array to keep aligned and each value is read by name.
''' Its referenced types live in the receipt namespace and are distinct from the Respuesta classes
''' above.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.SerializableAttribute(),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),
 System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>
Public Class Liquidacion6

    Private cccField As CtaCot9

    ''' <summary>
    ''' Has the same shape as Ccc but is a separate property, so both can be present at once.
    ''' </summary>
    Private cccConcertadoField As CtaCot9

    Private periodoDesdeField As Periodo7

    Private periodoHastaField As Periodo7

    ''' <summary>
    ''' Held as raw text. No list of allowed values is enforced in this class.
    ''' </summary>
    Private tipoField As String

    Private fechaControlField As Periodo7

    Private fechaHoraRecaudacionField As FechaHoraRecaudacion2

    ''' <summary>
    ''' Free text. Any branching on the receipt kind is done by callers comparing strings.
    ''' </summary>
    Private tipoRLCField As String

    Private datosCabeceraRLCField As DatosCabeceraRLC

    Private datosCuerpoRLCField() As LineaRLC

    Private datosPiePaginaRLCField As DatosPiePaginaRLC

    Public Property Ccc() As CtaCot9
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
        End Set
    End Property

    Public Property CccConcertado() As CtaCot9
        Get
            Return Me.cccConcertadoField
        End Get
        Set
            Me.cccConcertadoField = value
        End Set
    End Property

    Public Property PeriodoDesde() As Periodo7
        Get
            Return Me.periodoDesdeField
        End Get
        Set
            Me.periodoDesdeField = value
        End Set
    End Property

    Public Property PeriodoHasta() As Periodo7
        Get
            Return Me.periodoHastaField
        End Get
        Set
            Me.periodoHastaField = value
        End Set
    End Property

    Public Property Tipo() As String
        Get
            Return Me.tipoField
        End Get
        Set
            Me.tipoField = value
        End Set
    End Property

    Public Property FechaControl() As Periodo7
        Get
            Return Me.fechaControlField
        End Get
        Set
            Me.fechaControlField = value
        End Set
    End Property

    Public Property FechaHoraRecaudacion() As FechaHoraRecaudacion2
        Get
            Return Me.fechaHoraRecaudacionField
        End Get
        Set
            Me.fechaHoraRecaudacionField = value
        End Set
    End Property

    Public Property TipoRLC() As String
        Get
            Return Me.tipoRLCField
        End Get
        Set
            Me.tipoRLCField = value
        End Set
    End Property

    Public Property DatosCabeceraRLC() As DatosCabeceraRLC
        Get
            Return Me.datosCabeceraRLCField
        End Get
        Set
            Me.datosCabeceraRLCField = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized as a DatosCuerpoRLC wrapper with one LineaRLC child per body line, in order.
    ''' IsNullable False means Nothing entries are omitted rather than written as nil elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("LineaRLC", IsNullable:=False)>
    Public Property DatosCuerpoRLC() As LineaRLC()
        Get
            Return Me.datosCuerpoRLCField
        End Get
        Set
            Me.datosCuerpoRLCField = value
        End Set
    End Property

    ''' <summary>
    ''' Footer section. It is Nothing when the receipt carried no footer element, so callers check
    ''' for that before use.
    ''' </summary>
    Public Property DatosPiePaginaRLC() As DatosPiePaginaRLC
        Get
            Return Me.datosPiePaginaRLCField
        End Get
        Set
            Me.datosPiePaginaRLCField = value
        End Set
    End Property
End Class

End Namespace
