' Maps several XML request and report documents onto plain classes that XmlSerializer reads and
' writes. Each class keeps private backing fields behind public read/write properties, and the
' serializer turns each property into a child element in declaration order. Four request classes
' (SolicitudBorrador, SolicitudCalculos, SolicitudConfirmacion, SolicitudTrabajadoresTramos) each
' hold an array of their own Liquidacion class, which nests account and period classes declared in
' that same schema namespace. The report classes LineaRNT, DatosCuerpoRNT, DatosPieRNT and their
' parts share one namespace and nest Ipf7, LineaPieIRNT and CodificacionesInformaticas2. No
' property validates or converts its value, so the code that fills these objects is responsible
' for their content.
Imports System.Xml.Serialization

Namespace siltra
''' <summary>
''' Ipf7 appears under the schema type name Ipf. When it is serialized on its own, the root element
''' is named Empresario. When it is nested as LineaRNT.IpfLRNT, the element takes the property's
''' name instead, so the root name has no effect there.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Ipf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
 System.Xml.Serialization.XmlRootAttribute("Empresario", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=false)>  _
Public Class Ipf7
    
    Private tipoIpfField As String
    
    Private numeroIpfField As String
    
    ''' <summary>
    ''' TipoIpf is written before NumeroIpf because XmlSerializer follows property declaration
    ''' order. Reordering these two properties would reorder the child elements in the output. Both
    ''' are plain strings and are passed through verbatim.
    ''' </summary>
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
''' LineaRNT holds one row of the nominal body. It is an anonymous schema type, so it has no type
''' name of its own in the XML. DatosCuerpoRNT carries these rows as repeated LineaRNT elements. A
''' property left at Nothing is omitted from the output rather than written as an empty element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=false)>  _
Public Class LineaRNT
    
    ''' <summary>
    ''' Every member is text apart from IpfLRNT (an Ipf7) and the two dates (Fecha9). Day, hour and
    ''' amount values therefore travel as strings with no numeric checking at this level.
    ''' </summary>
    Private nafLRNTField As String
    
    Private ipfLRNTField As Ipf7
    
    Private cafLRNTField As String
    
    Private fechaDesdeLRNTField As Fecha9
    
    Private fechaHastaLRNTField As Fecha9
    
    ''' <summary>
    ''' Because this field is a String, the serializer writes whatever text it holds. "30" and "030"
    ''' produce different XML, and nothing checks that the text is a number at all.
    ''' </summary>
    Private diasCotizadosLRNTField As String
    
    Private horasCotizadasLRNTField As String
    
    Private descripcionLRNTField As String
    
    ''' <summary>
    ''' The amount keeps whatever decimal separator the caller supplied. For example, "1234,56"
    ''' stays "1234,56" and "1234.56" stays "1234.56", since no culture-aware formatting happens
    ''' here.
    ''' </summary>
    Private importeLRNTField As String
    
    Private horasComplementariasLRNTField As String
    
    Public Property NafLRNT() As String
        Get
            Return Me.nafLRNTField
        End Get
        Set
            Me.nafLRNTField = value
        End Set
    End Property
    
    ''' <summary>
    ''' IpfLRNT nests a complete Ipf7 element. When it is Nothing, the whole IpfLRNT element, with
    ''' its TipoIpf and NumeroIpf children, is left out.
    ''' </summary>
    Public Property IpfLRNT() As Ipf7
        Get
            Return Me.ipfLRNTField
        End Get
        Set
            Me.ipfLRNTField = value
        End Set
    End Property
    
    Public Property CafLRNT() As String
        Get
            Return Me.cafLRNTField
        End Get
        Set
            Me.cafLRNTField = value
        End Set
    End Property
    
    ''' <summary>
    ''' FechaDesdeLRNT and FechaHastaLRNT share the Fecha9 type and are written in that order.
    ''' Nothing here checks that the start date falls on or before the end date.
    ''' </summary>
    Public Property FechaDesdeLRNT() As Fecha9
        Get
            Return Me.fechaDesdeLRNTField
        End Get
        Set
            Me.fechaDesdeLRNTField = value
        End Set
    End Property
    
    Public Property FechaHastaLRNT() As Fecha9
        Get
            Return Me.fechaHastaLRNTField
        End Get
        Set
            Me.fechaHastaLRNTField = value
        End Set
    End Property
    
    Public Property DiasCotizadosLRNT() As String
        Get
            Return Me.diasCotizadosLRNTField
        End Get
        Set
            Me.diasCotizadosLRNTField = value
        End Set
    End Property
    
    Public Property HorasCotizadasLRNT() As String
        Get
            Return Me.horasCotizadasLRNTField
        End Get
        Set
            Me.horasCotizadasLRNTField = value
        End Set
    End Property
    
    Public Property DescripcionLRNT() As String
        Get
            Return Me.descripcionLRNTField
        End Get
        Set
            Me.descripcionLRNTField = value
        End Set
    End Property
    
    Public Property ImporteLRNT() As String
        Get
            Return Me.importeLRNTField
        End Get
        Set
            Me.importeLRNTField = value
        End Set
    End Property
    
    ''' <summary>
    ''' HorasComplementariasLRNT is the last child of a LineaRNT row because it is declared last. It
    ''' is a string like the other hour fields and is copied verbatim.
    ''' </summary>
    Public Property HorasComplementariasLRNT() As String
        Get
            Return Me.horasComplementariasLRNTField
        End Get
        Set
            Me.horasComplementariasLRNTField = value
        End Set
    End Property
End Class

''' <summary>
''' DatosPieRNT groups the report footer. It holds the list of summary lines first and the page
''' footer second, and that order follows from property declaration order.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=false)>  _
Public Class DatosPieRNT
    
    Private datosPieInformeRNTField() As LineaPieIRNT
    
    Private datosPiePaginaRNTField As DatosPiePaginaRNT
    
    ''' <summary>
    ''' XmlArrayItem makes this property a wrapper element named DatosPieInformeRNT with one
    ''' LineaPieIRNT child per array entry. Nothing entries are skipped because IsNullable is False.
    ''' A Nothing array omits the wrapper, while an empty array writes an empty wrapper. The XML has
    ''' the same shape as the standalone DatosPieInformeRNT class, but here the array is held
    ''' directly with no intermediate object.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("LineaPieIRNT", IsNullable:=false)>  _
    Public Property DatosPieInformeRNT() As LineaPieIRNT()
        Get
            Return Me.datosPieInformeRNTField
        End Get
        Set
            Me.datosPieInformeRNTField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The page footer is a single nested element written after the summary list. Leaving it
    ''' Nothing drops the entire DatosPiePaginaRNT element, including its authorisation and
    ''' CodificacionesInformaticas parts.
    ''' </summary>
    Public Property DatosPiePaginaRNT() As DatosPiePaginaRNT
        Get
            Return Me.datosPiePaginaRNTField
        End Get
        Set
            Me.datosPiePaginaRNTField = value
        End Set
    End Property
End Class

''' <summary>
''' DatosPieRNT's array and the standalone DatosPieInformeRNT class both reuse LineaPieIRNT as their
''' summary-line type. Changing this class therefore changes both serialized forms.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=false)>  _
Public Class LineaPieIRNT
    
    Private tipoLineaPieIRNTField As TipoLineaPieIRNT
    
    Private descripcionSumaIRNTField As String
    
    ''' <summary>
    ''' The summed amount is held as text, like ImporteLRNT. Nothing here computes it from the
    ''' LineaRNT rows, so whoever fills the footer must keep it consistent with the body.
    ''' </summary>
    Private importeSumaIRNTField As String
    
    Public Property TipoLineaPieIRNT() As TipoLineaPieIRNT
        Get
            Return Me.tipoLineaPieIRNTField
        End Get
        Set
            Me.tipoLineaPieIRNTField = value
        End Set
    End Property
    
    Public Property DescripcionSumaIRNT() As String
        Get
            Return Me.descripcionSumaIRNTField
        End Get
        Set
            Me.descripcionSumaIRNTField = value
        End Set
    End Property
    
    Public Property ImporteSumaIRNT() As String
        Get
            Return Me.importeSumaIRNTField
        End Get
        Set
            Me.importeSumaIRNTField = value
        End Set
    End Property
End Class

''' <summary>
''' DatosPiePaginaRNT holds the page footer. Its children are written in declaration order:
''' Autorizado, FechaAutorizacionPieRNT, TitularAutorizacionPieRNT, then CodificacionesInformaticas.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=false)>  _
Public Class DatosPiePaginaRNT
    
    ''' <summary>
    ''' This Autorizado belongs only to the report footer. The request classes have their own
    ''' Autorizado properties, so setting one does not affect the others.
    ''' </summary>
    Private autorizadoField As String
    
    Private fechaAutorizacionPieRNTField As Fecha9
    
    Private titularAutorizacionPieRNTField As String
    
    ''' <summary>
    ''' The nested element takes the property name CodificacionesInformaticas. That matches the
    ''' XmlRoot name of CodificacionesInformaticas2, so the element name is the same whether the
    ''' class is nested here or serialized alone.
    ''' </summary>
    Private codificacionesInformaticasField As CodificacionesInformaticas2
    
    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set
            Me.autorizadoField = value
        End Set
    End Property
    
    Public Property FechaAutorizacionPieRNT() As Fecha9
        Get
            Return Me.fechaAutorizacionPieRNTField
        End Get
        Set
            Me.fechaAutorizacionPieRNTField = value
        End Set
    End Property
    
    Public Property TitularAutorizacionPieRNT() As String
        Get
            Return Me.titularAutorizacionPieRNTField
        End Get
        Set
            Me.titularAutorizacionPieRNTField = value
        End Set
    End Property
    
    Public Property CodificacionesInformaticas() As CodificacionesInformaticas2
        Get
            Return Me.codificacionesInformaticasField
        End Get
        Set
            Me.codificacionesInformaticasField = value
        End Set
    End Property
End Class

''' <summary>
''' The numeric suffix in CodificacionesInformaticas2 is absent from the XML because XmlRoot fixes
''' the element name to CodificacionesInformaticas. Its four children are written in the order
''' ReferenciaCI, FechaCI, HoraCI, HuellaCI.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
 System.Xml.Serialization.XmlRootAttribute("CodificacionesInformaticas", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=false)>  _
Public Class CodificacionesInformaticas2
    
    Private referenciaCIField As String
    
    Private fechaCIField As Fecha9
    
    ''' <summary>
    ''' The time is kept as a separate string from the Fecha9 date. The two values are never
    ''' combined or cross-checked here, so each must be filled independently.
    ''' </summary>
    Private horaCIField As String
    
    ''' <summary>
    ''' HuellaCI is stored and written exactly as assigned. No part of this class computes it from
    ''' the other values.
    ''' </summary>
    Private huellaCIField As String
    
    Public Property ReferenciaCI() As String
        Get
            Return Me.referenciaCIField
        End Get
        Set
            Me.referenciaCIField = value
        End Set
    End Property
    
    Public Property FechaCI() As Fecha9
        Get
            Return Me.fechaCIField
        End Get
        Set
            Me.fechaCIField = value
        End Set
    End Property
    
    Public Property HoraCI() As String
        Get
            Return Me.horaCIField
        End Get
        Set
            Me.horaCIField = value
        End Set
    End Property
    
    Public Property HuellaCI() As String
        Get
            Return Me.huellaCIField
        End Get
        Set
            Me.huellaCIField = value
        End Set
    End Property
End Class

''' <summary>
''' DatosCuerpoRNT holds the report body, which is a flat sequence of LineaRNT rows.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=false)>  _
Public Class DatosCuerpoRNT
    
    Private lineaRNTField() As LineaRNT
    
    ''' <summary>
    ''' XmlElement places each LineaRNT directly under DatosCuerpoRNT with no wrapper element. For
    ''' example, an array of three rows becomes three sibling LineaRNT elements. On reading,
    ''' consecutive LineaRNT elements are collected back into the array, and a Nothing or empty
    ''' array writes no rows at all.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("LineaRNT")>  _
    Public Property LineaRNT() As LineaRNT()
        Get
            Return Me.lineaRNTField
        End Get
        Set
            Me.lineaRNTField = value
        End Set
    End Property
End Class

''' <summary>
''' This standalone class produces the same content that DatosPieRNT.DatosPieInformeRNT writes
''' through its XmlArrayItem list. Here, though, the LineaPieIRNT entries sit inside an object
''' rather than a bare array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=false)>  _
Public Class DatosPieInformeRNT
    
    Private lineaPieIRNTField() As LineaPieIRNT
    
    ''' <summary>
    ''' Flat mapping: each entry becomes a LineaPieIRNT element directly inside DatosPieInformeRNT.
    ''' A Nothing array writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("LineaPieIRNT")>  _
    Public Property LineaPieIRNT() As LineaPieIRNT()
        Get
            Return Me.lineaPieIRNTField
        End Get
        Set
            Me.lineaPieIRNTField = value
        End Set
    End Property
End Class

''' <summary>
''' SolicitudBorrador is the root of a draft request in its own schema namespace. It holds
''' Autorizado and ReferenciaExterna as text, followed by the repeated Liquidacion entries.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador", IsNullable:=false)>  _
Public Class SolicitudBorrador
    
    Private autorizadoField As String
    
    Private referenciaExternaField As String
    
    Private liquidacionField() As Liquidacion8
    
    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set
            Me.autorizadoField = value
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
    
    ''' <summary>
    ''' Each Liquidacion8 entry is written as a Liquidacion element in this request's namespace. The
    ''' class name Liquidacion8 never appears in the XML. A Nothing array writes no Liquidacion
    ''' elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Liquidacion")>  _
    Public Property Liquidacion() As Liquidacion8()
        Get
            Return Me.liquidacionField
        End Get
        Set
            Me.liquidacionField = value
        End Set
    End Property
End Class

''' <summary>
''' Liquidacion8 combines two fixed members (SolicitudRecepcionRNT, Ccc) with an ordered choice list
''' in Items. The choice list lets the caller decide which optional period, account and type
''' elements appear and in what order.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador"),  _
 System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador", IsNullable:=false)>  _
Public Class Liquidacion8
    
    Private solicitudRecepcionRNTField As SolicitudRecepcionRNT1
    
    Private solicitudRecepcionRNTFieldSpecified As Boolean
    
    Private cccField As CtaCot11
    
    Private itemsField() As Object
    
    Private itemsElementNameField() As ItemsChoiceType2
    
    Public Property SolicitudRecepcionRNT() As SolicitudRecepcionRNT1
        Get
            Return Me.solicitudRecepcionRNTField
        End Get
        Set
            Me.solicitudRecepcionRNTField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlSerializer writes SolicitudRecepcionRNT only while this flag is True. When reading, it
    ''' sets the flag to True if the element was present. Assigning SolicitudRecepcionRNT without
    ''' also setting this flag therefore writes nothing. XmlIgnore keeps the flag itself out of the
    ''' XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SolicitudRecepcionRNTSpecified() As Boolean
        Get
            Return Me.solicitudRecepcionRNTFieldSpecified
        End Get
        Set
            Me.solicitudRecepcionRNTFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Ccc is a fixed element written after SolicitudRecepcionRNT and before any Items. CtaCot11 is
    ''' also allowed inside Items under the name CccConcertado, so the two uses must not be
    ''' confused.
    ''' </summary>
    Public Property Ccc() As CtaCot11
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The element name for each Items entry comes from ItemsElementName at the same index. Type
    ''' alone cannot decide it, because three names share Periodo9. For example, Items = {p1, p2,
    ''' "A"} with ItemsElementName = {PeriodoDesde, PeriodoHasta, Tipo} writes PeriodoDesde,
    ''' PeriodoHasta, Tipo in array order; changing index 1 to FechaControl writes p2 as
    ''' FechaControl. A length mismatch or a name that does not fit its entry's type makes
    ''' serialization fail.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("AceptarBasesAnteriores", GetType(AceptarBasesAnteriores2)),  _
     System.Xml.Serialization.XmlElementAttribute("CccConcertado", GetType(CtaCot11)),  _
     System.Xml.Serialization.XmlElementAttribute("FechaControl", GetType(Periodo9)),  _
     System.Xml.Serialization.XmlElementAttribute("PeriodoDesde", GetType(Periodo9)),  _
     System.Xml.Serialization.XmlElementAttribute("PeriodoHasta", GetType(Periodo9)),  _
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
    ''' XmlIgnore wins over the XmlElement attribute, so this array never appears in the XML itself.
    ''' On reading, the serializer fills it in step with Items, so ItemsElementName(i) then names
    ''' the element from which Items(i) was read.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ItemsElementName"), _
     System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemsElementName() As ItemsChoiceType2()
        Get
            Return Me.itemsElementNameField
        End Get
        Set
            Me.itemsElementNameField = value
        End Set
    End Property
End Class

''' <summary>
''' CtaCot11 appears as schema type CtaCot in the draft-request namespace. CtaCot12, CtaCot13 and
''' CtaCot14 have the same three strings but different namespaces. Using one in place of another
''' would write Regimen, Provincia and Numero in the other class's namespace instead of the
''' containing document's.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador"),  _
 System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador", IsNullable:=false)>  _
Public Class CtaCot11
    
    ''' <summary>
    ''' The three account parts are written in the order Regimen, Provincia, Numero. They are
    ''' independent strings, and no combined value is built or checked here.
    ''' </summary>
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
''' Periodo9's XmlRoot name PeriodoDesde applies only when the class is serialized on its own.
''' Nested inside Liquidacion8.Items, the same class appears as PeriodoDesde, PeriodoHasta or
''' FechaControl according to the matching ItemsElementName entry.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador"),  _
 System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/SolicitudBorrador", IsNullable:=false)>  _
Public Class Periodo9
    
    Private mesField As Mes10
    
    ''' <summary>
    ''' The year is plain text while the month uses the Mes10 type, so only the month is constrained
    ''' by its type. A year such as "24" is accepted just as readily as "2024".
    ''' </summary>
    Private anhoField As String
    
    Public Property Mes() As Mes10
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
''' SolicitudCalculos is the root of a calculations request. It has the same Autorizado,
''' ReferenciaExterna and repeated Liquidacion layout as SolicitudBorrador, but in its own namespace
''' and with the Liquidacion9 entry type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos", IsNullable:=false)>  _
Public Class SolicitudCalculos
    
    Private autorizadoField As String
    
    Private referenciaExternaField As String
    
    Private liquidacionField() As Liquidacion9
    
    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set
            Me.autorizadoField = value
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
    
    <System.Xml.Serialization.XmlElementAttribute("Liquidacion")>  _
    Public Property Liquidacion() As Liquidacion9()
        Get
            Return Me.liquidacionField
        End Get
        Set
            Me.liquidacionField = value
        End Set
    End Property
End Class

''' <summary>
''' Unlike Liquidacion8, this class uses a fixed sequence. Elements are written as Ccc,
''' CccConcertado, PeriodoDesde, PeriodoHasta, Tipo, FechaControl, PeriodoPresentacion, then
''' IndicadorCalculosDesglosados, and any reference left at Nothing is simply omitted.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos"),  _
 System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos", IsNullable:=false)>  _
Public Class Liquidacion9
    
    Private cccField As CtaCot12
    
    Private cccConcertadoField As CtaCot12
    
    Private periodoDesdeField As Periodo10
    
    Private periodoHastaField As Periodo10
    
    Private tipoField As String
    
    Private fechaControlField As Periodo10
    
    ''' <summary>
    ''' Among the four Liquidacion classes here, only Liquidacion9 has PeriodoPresentacion. It is
    ''' written after FechaControl.
    ''' </summary>
    Private periodoPresentacionField As Periodo10
    
    Private indicadorCalculosDesglosadosField As IndicadorCalculosDesglosados
    
    Private indicadorCalculosDesglosadosFieldSpecified As Boolean
    
    Public Property Ccc() As CtaCot12
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
        End Set
    End Property
    
    Public Property CccConcertado() As CtaCot12
        Get
            Return Me.cccConcertadoField
        End Get
        Set
            Me.cccConcertadoField = value
        End Set
    End Property
    
    Public Property PeriodoDesde() As Periodo10
        Get
            Return Me.periodoDesdeField
        End Get
        Set
            Me.periodoDesdeField = value
        End Set
    End Property
    
    Public Property PeriodoHasta() As Periodo10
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
    
    Public Property FechaControl() As Periodo10
        Get
            Return Me.fechaControlField
        End Get
        Set
            Me.fechaControlField = value
        End Set
    End Property
    
    Public Property PeriodoPresentacion() As Periodo10
        Get
            Return Me.periodoPresentacionField
        End Get
        Set
            Me.periodoPresentacionField = value
        End Set
    End Property
    
    Public Property IndicadorCalculosDesglosados() As IndicadorCalculosDesglosados
        Get
            Return Me.indicadorCalculosDesglosadosField
        End Get
        Set
            Me.indicadorCalculosDesglosadosField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The serializer writes IndicadorCalculosDesglosados only while this flag is True, whatever
    ''' value the indicator holds, and sets the flag on reading when the element is present. Setting
    ''' the indicator alone leaves it out of the request.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property IndicadorCalculosDesglosadosSpecified() As Boolean
        Get
            Return Me.indicadorCalculosDesglosadosFieldSpecified
        End Get
        Set
            Me.indicadorCalculosDesglosadosFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' CtaCot12 is the CtaCot account type for the calculations namespace. It must be used for
''' Liquidacion9.Ccc and CccConcertado rather than another CtaCot class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos"),  _
 System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos", IsNullable:=false)>  _
Public Class CtaCot12
    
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
''' Periodo10 is the period type for the calculations namespace. Its PeriodoDesde root name matters
''' only when serialized alone; nested inside Liquidacion9, the element takes the name of the
''' property holding it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos"),  _
 System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/SolicitudCalculos", IsNullable:=false)>  _
Public Class Periodo10
    
    Private mesField As Mes11
    
    Private anhoField As String
    
    Public Property Mes() As Mes11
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
''' SolicitudConfirmacion is the root of a confirmation request. It follows the same three-member
''' layout as the other requests, with Liquidacion10 entries in the confirmation namespace.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion", IsNullable:=false)>  _
Public Class SolicitudConfirmacion
    
    Private autorizadoField As String
    
    Private referenciaExternaField As String
    
    Private liquidacionField() As Liquidacion10
    
    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set
            Me.autorizadoField = value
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
    
    <System.Xml.Serialization.XmlElementAttribute("Liquidacion")>  _
    Public Property Liquidacion() As Liquidacion10()
        Get
            Return Me.liquidacionField
        End Get
        Set
            Me.liquidacionField = value
        End Set
    End Property
End Class

''' <summary>
''' Liquidacion10 is a fixed sequence that starts with an optional SolicitudRecepcionRNT, controlled
''' by its Specified flag, and ends with NumeroLiquidacion.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion"),  _
 System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion", IsNullable:=false)>  _
Public Class Liquidacion10
    
    Private solicitudRecepcionRNTField As SolicitudRecepcionRNT2
    
    Private solicitudRecepcionRNTFieldSpecified As Boolean
    
    Private cccField As CtaCot13
    
    Private cccConcertadoField As CtaCot13
    
    Private periodoDesdeField As Periodo12
    
    Private periodoHastaField As Periodo12
    
    Private tipoField As String
    
    Private fechaControlField As Periodo12
    
    Private numeroLiquidacionField As String
    
    Public Property SolicitudRecepcionRNT() As SolicitudRecepcionRNT2
        Get
            Return Me.solicitudRecepcionRNTField
        End Get
        Set
            Me.solicitudRecepcionRNTField = value
        End Set
    End Property
    
    ''' <summary>
    ''' This flag works like the one on Liquidacion8. SolicitudRecepcionRNT is written only while it
    ''' is True, and it is set to True on reading when the element appears.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SolicitudRecepcionRNTSpecified() As Boolean
        Get
            Return Me.solicitudRecepcionRNTFieldSpecified
        End Get
        Set
            Me.solicitudRecepcionRNTFieldSpecified = value
        End Set
    End Property
    
    Public Property Ccc() As CtaCot13
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Ccc and CccConcertado share the CtaCot13 type but are written as separate elements, Ccc
    ''' first. Either may be Nothing and is then omitted.
    ''' </summary>
    Public Property CccConcertado() As CtaCot13
        Get
            Return Me.cccConcertadoField
        End Get
        Set
            Me.cccConcertadoField = value
        End Set
    End Property
    
    Public Property PeriodoDesde() As Periodo12
        Get
            Return Me.periodoDesdeField
        End Get
        Set
            Me.periodoDesdeField = value
        End Set
    End Property
    
    Public Property PeriodoHasta() As Periodo12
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
    
    Public Property FechaControl() As Periodo12
        Get
            Return Me.fechaControlField
        End Get
        Set
            Me.fechaControlField = value
        End Set
    End Property
    
    ''' <summary>
    ''' NumeroLiquidacion is declared last, so it is the final child of each Liquidacion element in
    ''' a confirmation request. It is kept as text exactly as supplied.
    ''' </summary>
    Public Property NumeroLiquidacion() As String
        Get
            Return Me.numeroLiquidacionField
        End Get
        Set
            Me.numeroLiquidacionField = value
        End Set
    End Property
End Class

''' <summary>
''' CtaCot13 is the CtaCot account type bound to the confirmation namespace. Its layout matches the
''' other CtaCot classes, but it is not interchangeable with them in serialized output.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion"),  _
 System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion", IsNullable:=false)>  _
Public Class CtaCot13
    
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
''' Periodo12 is the period type for the confirmation namespace. It is used for PeriodoDesde,
''' PeriodoHasta and FechaControl, each named by its property when nested.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion"),  _
 System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V130/SolicitudConfirmacion", IsNullable:=false)>  _
Public Class Periodo12
    
    Private mesField As Mes12
    
    Private anhoField As String
    
    Public Property Mes() As Mes12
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
''' SolicitudTrabajadoresTramos is the root of a request in its own namespace. It holds Autorizado,
''' ReferenciaExterna and repeated Liquidacion11 entries, written in that order.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos", IsNullable:=false)>  _
Public Class SolicitudTrabajadoresTramos
    
    Private autorizadoField As String
    
    Private referenciaExternaField As String
    
    Private liquidacionField() As Liquidacion11
    
    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set
            Me.autorizadoField = value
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
    
    <System.Xml.Serialization.XmlElementAttribute("Liquidacion")>  _
    Public Property Liquidacion() As Liquidacion11()
        Get
            Return Me.liquidacionField
        End Get
        Set
            Me.liquidacionField = value
        End Set
    End Property
End Class

''' <summary>
''' Liquidacion11 is a fixed sequence like Liquidacion9, but without PeriodoPresentacion or the
''' indicator. It ends with a repeated LiquidacionMes list instead.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos"),  _
 System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos", IsNullable:=false)>  _
Public Class Liquidacion11
    
    Private cccField As CtaCot14
    
    Private cccConcertadoField As CtaCot14
    
    Private periodoDesdeField As Periodo13
    
    Private periodoHastaField As Periodo13
    
    Private tipoField As String
    
    Private fechaControlField As Periodo13
    
    Private liquidacionMesField() As LiquidacionMes2
    
    Public Property Ccc() As CtaCot14
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
        End Set
    End Property
    
    Public Property CccConcertado() As CtaCot14
        Get
            Return Me.cccConcertadoField
        End Get
        Set
            Me.cccConcertadoField = value
        End Set
    End Property
    
    Public Property PeriodoDesde() As Periodo13
        Get
            Return Me.periodoDesdeField
        End Get
        Set
            Me.periodoDesdeField = value
        End Set
    End Property
    
    Public Property PeriodoHasta() As Periodo13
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
    
    Public Property FechaControl() As Periodo13
        Get
            Return Me.fechaControlField
        End Get
        Set
            Me.fechaControlField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each LiquidacionMes2 entry becomes a sibling LiquidacionMes element after FechaControl, with
    ''' no wrapper. A Nothing or empty array writes none, and on reading consecutive LiquidacionMes
    ''' elements are gathered back into the array.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("LiquidacionMes")>  _
    Public Property LiquidacionMes() As LiquidacionMes2()
        Get
            Return Me.liquidacionMesField
        End Get
        Set
            Me.liquidacionMesField = value
        End Set
    End Property
End Class

''' <summary>
''' CtaCot14 is the CtaCot account type for this last request namespace. It is used for
''' Liquidacion11.Ccc and CccConcertado, and its three strings are written in the order Regimen,
''' Provincia, Numero.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos"),  _
 System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos", IsNullable:=false)>  _
Public Class CtaCot14
    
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
End Namespace
