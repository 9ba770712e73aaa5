' Declares the XmlSerializer data classes for three XML message families: a query result about
' workers with rectified contributions, a bank-data communication, and a DCL liquidation. Each
' class is a plain holder in which a private field backs one public property. XmlSerializer walks
' the object graph from a root such as Trabajadores2, ComunicacionDatosBancarios or DCL, and turns
' properties into child elements that are mostly named after the property. No member validates,
' converts or computes anything, so numbers, dates and codes travel as strings, and a property
' left as Nothing drops its element. Each class repeats its schema namespace in its own XmlType
' attribute, so nested elements stay qualified in that namespace.
Namespace siltra

    ''' <summary>
    ''' Serializable lets formatter-based serialization copy the fields. DebuggerStepThrough makes
    ''' the debugger step over these accessors, and DesignerCategory code keeps the IDE from opening
    ''' the class in a designer. XmlType and XmlRoot set the namespace and the tag used when a
    ''' Trabajador2 is the root of a document. Inside Trabajadores2, the property attribute there
    ''' supplies the tag instead.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("Trabajador", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class Trabajador2

        ''' <summary>
        ''' Kept as text, so the response value, including any leading zeros, round-trips unchanged;
        ''' callers that need a number must parse it themselves.
        ''' </summary>
        Private nafField As String

        ''' <summary>
        ''' Nested object for the Ipf element. After reading it stays Nothing when the element is
        ''' absent, and a Nothing value is left out on writing.
        ''' </summary>
        Private ipfField As IpfElement

        ''' <summary>
        ''' Follows the same text-only rule as Naf: assignment runs no format check.
        ''' </summary>
        Private cafField As String

        ''' <summary>
        ''' Holds the periods read from the Periodos wrapper. Nothing means the wrapper was absent,
        ''' while an empty wrapper yields a zero-length array, so loops should check for Nothing
        ''' first.
        ''' </summary>
        Private periodosField() As Periodo11

        ''' <summary>
        ''' XmlSerializer writes elements in the order the properties are declared here. Moving Naf,
        ''' Ipf, Caf or Periodos therefore changes the element sequence that the receiving side
        ''' sees.
        ''' </summary>
        Public Property Naf() As String
            Get
                Return Me.nafField
            End Get
            Set(value As String)
                ' Stores the reference as given, with no trimming or validation, so a value that
                ' breaks the expected format is still written as is.
                Me.nafField = value
            End Set
        End Property

        ''' <summary>
        ''' Replacing this object swaps the whole TipoIpf/NumeroIpf pair at once; a Nothing value
        ''' removes the Ipf element from the output.
        ''' </summary>
        Public Property Ipf() As IpfElement
            Get
                Return Me.ipfField
            End Get
            Set(value As IpfElement)
                Me.ipfField = value
            End Set
        End Property

        Public Property Caf() As String
            Get
                Return Me.cafField
            End Get
            Set(value As String)
                Me.cafField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlArrayItem turns this property into a wrapper element named Periodos, with one Periodo
        ''' child per array entry. Because IsNullable is False, Nothing entries inside the array are
        ''' skipped rather than written as nil elements.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Periodo", IsNullable:=False)>
        Public Property Periodos() As Periodo11()
            Get
                Return Me.periodosField
            End Get
            Set(value As Periodo11())
                ' The array itself is kept, not copied, so any later changes the caller makes to
                ' its slots show up in the next serialization.
                Me.periodosField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Identity pair read as the Ipf element of a worker. Unlike the neighbouring classes, its
    ''' XmlType is not anonymous, so the schema type takes the class name. The bank-data namespace
    ''' has its own Ipf2 with the same two fields, and each type carries a different namespace.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("Ipf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class IpfElement

        Private tipoIpfField As String

        Private numeroIpfField As String

        ''' <summary>
        ''' TipoIpf and NumeroIpf are independent strings; nothing stops one from being set without
        ''' the other, and a Nothing value only drops that single element.
        ''' </summary>
        Public Property TipoIpf() As String
            Get
                Return Me.tipoIpfField
            End Get
            Set(value As String)
                Me.tipoIpfField = value
            End Set
        End Property

        Public Property NumeroIpf() As String
            Get
                Return Me.numeroIpfField
            End Get
            Set(value As String)
                Me.numeroIpfField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One period entry of a worker, pairing the period date with the data computed for it.
    ''' Trabajador2.Periodos and the Periodos wrapper class both hold arrays of this type, and in
    ''' both cases the items are tagged Periodo.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class Periodo11

        ''' <summary>
        ''' Period date object; its inner layout belongs to Periodo3, and only the element name
        ''' FechaPeriodo comes from this property.
        ''' </summary>
        Private fechaPeriodoField As Periodo3

        ''' <summary>
        ''' The field and property share the name DatosPeriodo with their class. VB resolves the
        ''' type in the As clause, and the element is named after the property.
        ''' </summary>
        Private datosPeriodoField As DatosPeriodo

        Public Property FechaPeriodo() As Periodo3
            Get
                Return Me.fechaPeriodoField
            End Get
            Set(value As Periodo3)
                Me.fechaPeriodoField = value
            End Set
        End Property

        ''' <summary>
        ''' A Nothing value leaves out all rectification data for the period while keeping
        ''' FechaPeriodo in the output.
        ''' </summary>
        Public Property DatosPeriodo() As DatosPeriodo
            Get
                Return Me.datosPeriodoField
            End Get
            Set(value As DatosPeriodo)
                Me.datosPeriodoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Rectification data for one period: a change marker, the previous and latest rectification
    ''' amounts, and the calculation detail behind each. XmlRoot gives no element name, so as a root
    ''' this class is written under its class name, DatosPeriodo. Nested under Periodo11, the
    ''' property name gives the same tag.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class DatosPeriodo

        ''' <summary>
        ''' Change descriptor held as a Cambio object; input that lacks the element leaves this
        ''' Nothing.
        ''' </summary>
        Private cambioField As Cambio

        ''' <summary>
        ''' Amounts are strings, so the digits and decimal separator in the XML are kept exactly. No
        ''' culture-dependent parsing happens here, and nothing checks that the amount agrees with
        ''' the Tramo data below.
        ''' </summary>
        Private importeRectificacionAnteriorField As String

        ''' <summary>
        ''' Latest amount. The class does not relate it to ImporteRectificacionAnterior, so any
        ''' difference between the two has to be worked out by the caller.
        ''' </summary>
        Private importeRectificacionUltimaField As String

        ''' <summary>
        ''' The previous and latest calculation details use two classes of identical shape, each a
        ''' list of Tramo2. Inside this class the element names come from the property names, so the
        ''' split between the two classes only matters when one is serialized as a root.
        ''' </summary>
        Private datoscalculoLiquidacionAnteriorField As DatoscalculoLiquidacionAnterior

        ''' <summary>
        ''' Setting only one of the two details to Nothing drops that element alone; the other is
        ''' still written.
        ''' </summary>
        Private datoscalculoLiquidacionUltimaField As DatoscalculoLiquidacionUltima

        Public Property Cambio() As Cambio
            Get
                Return Me.cambioField
            End Get
            Set(value As Cambio)
                Me.cambioField = value
            End Set
        End Property

        ''' <summary>
        ''' Written between Cambio and ImporteRectificacionUltima because of declaration order;
        ''' swapping the property blocks would swap the elements too.
        ''' </summary>
        Public Property ImporteRectificacionAnterior() As String
            Get
                Return Me.importeRectificacionAnteriorField
            End Get
            Set(value As String)
                Me.importeRectificacionAnteriorField = value
            End Set
        End Property

        Public Property ImporteRectificacionUltima() As String
            Get
                Return Me.importeRectificacionUltimaField
            End Get
            Set(value As String)
                Me.importeRectificacionUltimaField = value
            End Set
        End Property

        Public Property DatoscalculoLiquidacionAnterior() As DatoscalculoLiquidacionAnterior
            Get
                Return Me.datoscalculoLiquidacionAnteriorField
            End Get
            Set(value As DatoscalculoLiquidacionAnterior)
                Me.datoscalculoLiquidacionAnteriorField = value
            End Set
        End Property

        Public Property DatoscalculoLiquidacionUltima() As DatoscalculoLiquidacionUltima
            Get
                Return Me.datoscalculoLiquidacionUltimaField
            End Get
            Set(value As DatoscalculoLiquidacionUltima)
                Me.datoscalculoLiquidacionUltimaField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Wraps the segments of the previous calculation. XmlRoot names no element, so when this class
    ''' is used alone its class name becomes the root tag.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class DatoscalculoLiquidacionAnterior

        Private tramosField() As Tramo2

        ''' <summary>
        ''' Produces a Tramos wrapper with one Tramo child per segment. A Nothing array drops the
        ''' wrapper, and an empty array writes an empty Tramos element.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Tramo", IsNullable:=False)>
        Public Property Tramos() As Tramo2()
            Get
                Return Me.tramosField
            End Get
            Set(value As Tramo2())
                Me.tramosField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One calculation segment between two dates, carrying days contributed, affiliation data,
    ''' warnings and computed values. Both liquidation-detail classes and Tramos2 hold arrays of it,
    ''' and all three use the item name Tramo.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("Tramo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class Tramo2

        ''' <summary>
        ''' FechaDesde and FechaHasta share the Fecha4 type, so only the property names tell the
        ''' start from the end. Nothing here checks that the start comes before the end.
        ''' </summary>
        Private fechaDesdeField As Fecha4

        Private fechaHastaField As Fecha4

        ''' <summary>
        ''' Day count kept as text, so a value of 30 arrives as the string "30" and any arithmetic
        ''' needs an explicit parse.
        ''' </summary>
        Private diasCotizadosField As String

        ''' <summary>
        ''' Affiliation snapshot for the segment; it holds the Epigrafe or Ocupacion choice and the
        ''' optional activity flag.
        ''' </summary>
        Private informacionAfiliacionField As InformacionAfiliacion1

        Private avisosField() As Aviso1

        ''' <summary>
        ''' Computed values for the segment, one DatoCalculado1 per entry; nothing checks that their
        ''' Codigo values are unique.
        ''' </summary>
        Private calculosTramoField() As DatoCalculado1

        Public Property FechaDesde() As Fecha4
            Get
                Return Me.fechaDesdeField
            End Get
            Set(value As Fecha4)
                Me.fechaDesdeField = value
            End Set
        End Property

        Public Property FechaHasta() As Fecha4
            Get
                Return Me.fechaHastaField
            End Get
            Set(value As Fecha4)
                Me.fechaHastaField = value
            End Set
        End Property

        Public Property DiasCotizados() As String
            Get
                Return Me.diasCotizadosField
            End Get
            Set(value As String)
                Me.diasCotizadosField = value
            End Set
        End Property

        Public Property InformacionAfiliacion() As InformacionAfiliacion1
            Get
                Return Me.informacionAfiliacionField
            End Get
            Set(value As InformacionAfiliacion1)
                Me.informacionAfiliacionField = value
            End Set
        End Property

        ''' <summary>
        ''' Produces an Avisos wrapper with Aviso children, the same shape Avisos1 gives as a root,
        ''' so the two classes can describe the same XML. The wrapper tag comes from this property,
        ''' not from Avisos1.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Aviso", IsNullable:=False)>
        Public Property Avisos() As Aviso1()
            Get
                Return Me.avisosField
            End Get
            Set(value As Aviso1())
                Me.avisosField = value
            End Set
        End Property

        ''' <summary>
        ''' Writes a CalculosTramo wrapper with DatoCalculado children, matching the root shape of
        ''' CalculosTramo1; the wrapper is skipped entirely when the array is Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("DatoCalculado", IsNullable:=False)>
        Public Property CalculosTramo() As DatoCalculado1()
            Get
                Return Me.calculosTramoField
            End Get
            Set(value As DatoCalculado1())
                Me.calculosTramoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Affiliation attributes for a segment. Most are plain strings, but two members need care.
    ''' Item together with ItemElementName forms an XML choice between Epigrafe and Ocupacion.
    ''' IndicadorDeActividad only appears in the XML while IndicadorDeActividadSpecified is True.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("InformacionAfiliacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class InformacionAfiliacion1

        ''' <summary>
        ''' The values here stay strings, so leading zeros and exact spelling survive a
        ''' read-and-write cycle.
        ''' </summary>
        Private grupoCotizacionField As String

        Private tipoContratoField As String

        ''' <summary>
        ''' Coefficient held as text; its number format is whatever the XML carries, and nothing
        ''' converts it.
        ''' </summary>
        Private coeficienteTiempoParcialField As String

        Private cNAEField As String

        Private modalidadPescaField As String

        ''' <summary>
        ''' Text of whichever of Epigrafe or Ocupacion was present; the tag itself is recorded in
        ''' itemElementNameField, not here.
        ''' </summary>
        Private itemField As String

        ''' <summary>
        ''' Records which of the two tags Item belongs to. The pair must change together, since
        ''' replacing Item alone keeps the old tag.
        ''' </summary>
        Private itemElementNameField As ItemChoiceType1

        Private tRLField As String

        Private colectivoEspecialField As String

        Private catProfesionalField As String

        ''' <summary>
        ''' Count held as text; no numeric range is enforced.
        ''' </summary>
        Private numJornadasRealesField As String

        Private modalidadCotizSEAField As String

        Private causaBaseAdicionalField As String

        ''' <summary>
        ''' The two monthly bases are separate strings; the class never sums them or compares them
        ''' with the bases in DatoCalculado1.
        ''' </summary>
        Private baseMensualDIBACCField As String

        Private baseMensualDIBAATEPField As String

        ''' <summary>
        ''' Value of the activity indicator; it is written only while
        ''' indicadorDeActividadFieldSpecified is True.
        ''' </summary>
        Private indicadorDeActividadField As IndicadorDeActividad1

        ''' <summary>
        ''' Starts as False, so on a fresh object IndicadorDeActividad stays out of the XML even
        ''' after a value is assigned, until this flag is also set.
        ''' </summary>
        Private indicadorDeActividadFieldSpecified As Boolean

        Private peculiaridadesField() As Peculiaridad1

        Public Property GrupoCotizacion() As String
            Get
                Return Me.grupoCotizacionField
            End Get
            Set(value As String)
                Me.grupoCotizacionField = value
            End Set
        End Property

        Public Property TipoContrato() As String
            Get
                Return Me.tipoContratoField
            End Get
            Set(value As String)
                Me.tipoContratoField = value
            End Set
        End Property

        Public Property CoeficienteTiempoParcial() As String
            Get
                Return Me.coeficienteTiempoParcialField
            End Get
            Set(value As String)
                Me.coeficienteTiempoParcialField = value
            End Set
        End Property

        Public Property CNAE() As String
            Get
                Return Me.cNAEField
            End Get
            Set(value As String)
                Me.cNAEField = value
            End Set
        End Property

        Public Property ModalidadPesca() As String
            Get
                Return Me.modalidadPescaField
            End Get
            Set(value As String)
                Me.modalidadPescaField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlChoiceIdentifier ties this one string to two possible tags. On writing, the value of
        ''' ItemElementName picks Epigrafe or Ocupacion by name; on reading, the serializer fills
        ''' ItemElementName with the tag it found. Setting only Item leaves the tag at whatever
        ''' ItemElementName already holds, which on a new object is the enum's default value.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Epigrafe", GetType(String))>
        <System.Xml.Serialization.XmlElementAttribute("Ocupacion", GetType(String))>
        <System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set(value As String)
                Me.itemField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this selector out of the XML; it only drives the choice on Item. The
        ''' attribute above refers to it by name, so renaming it breaks that link.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType1
            Get
                Return Me.itemElementNameField
            End Get
            Set(value As ItemChoiceType1)
                Me.itemElementNameField = value
            End Set
        End Property

        Public Property TRL() As String
            Get
                Return Me.tRLField
            End Get
            Set(value As String)
                Me.tRLField = value
            End Set
        End Property

        Public Property ColectivoEspecial() As String
            Get
                Return Me.colectivoEspecialField
            End Get
            Set(value As String)
                Me.colectivoEspecialField = value
            End Set
        End Property

        Public Property CatProfesional() As String
            Get
                Return Me.catProfesionalField
            End Get
            Set(value As String)
                Me.catProfesionalField = value
            End Set
        End Property

        Public Property NumJornadasReales() As String
            Get
                Return Me.numJornadasRealesField
            End Get
            Set(value As String)
                Me.numJornadasRealesField = value
            End Set
        End Property

        Public Property ModalidadCotizSEA() As String
            Get
                Return Me.modalidadCotizSEAField
            End Get
            Set(value As String)
                Me.modalidadCotizSEAField = value
            End Set
        End Property

        Public Property CausaBaseAdicional() As String
            Get
                Return Me.causaBaseAdicionalField
            End Get
            Set(value As String)
                Me.causaBaseAdicionalField = value
            End Set
        End Property

        Public Property BaseMensualDIBACC() As String
            Get
                Return Me.baseMensualDIBACCField
            End Get
            Set(value As String)
                Me.baseMensualDIBACCField = value
            End Set
        End Property

        Public Property BaseMensualDIBAATEP() As String
            Get
                Return Me.baseMensualDIBAATEPField
            End Get
            Set(value As String)
                Me.baseMensualDIBAATEPField = value
            End Set
        End Property

        ''' <summary>
        ''' The serializer sets IndicadorDeActividadSpecified when it reads this element, so after
        ''' reading, a False flag means the element was absent rather than holding a default value.
        ''' </summary>
        Public Property IndicadorDeActividad() As IndicadorDeActividad1
            Get
                Return Me.indicadorDeActividadField
            End Get
            Set(value As IndicadorDeActividad1)
                Me.indicadorDeActividadField = value
            End Set
        End Property

        ''' <summary>
        ''' The Specified suffix is matched by name to IndicadorDeActividad, and XmlIgnore stops the
        ''' flag itself from being written; renaming either property breaks the pairing.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property IndicadorDeActividadSpecified() As Boolean
            Get
                Return Me.indicadorDeActividadFieldSpecified
            End Get
            Set(value As Boolean)
                Me.indicadorDeActividadFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Produces a Peculiaridades wrapper with Peculiaridad items, the same shape the
        ''' Peculiaridades1 class gives as a root; Nothing entries are skipped because IsNullable is
        ''' False.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Peculiaridad", IsNullable:=False)>
        Public Property Peculiaridades() As Peculiaridad1()
            Get
                Return Me.peculiaridadesField
            End Get
            Set(value As Peculiaridad1())
                Me.peculiaridadesField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One Peculiaridad entry made of CodPec, FraccionCuota, ColectIncentivado and ValorPec, all
    ''' strings.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("Peculiaridad", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class Peculiaridad1

        ''' <summary>
        ''' Each of the four values can be Nothing on its own, which drops just its element; nothing
        ''' here requires CodPec to be set when the others are.
        ''' </summary>
        Private codPecField As String

        Private fraccionCuotaField As String

        Private colectIncentivadoField As String

        Private valorPecField As String

        Public Property CodPec() As String
            Get
                Return Me.codPecField
            End Get
            Set(value As String)
                Me.codPecField = value
            End Set
        End Property

        Public Property FraccionCuota() As String
            Get
                Return Me.fraccionCuotaField
            End Get
            Set(value As String)
                Me.fraccionCuotaField = value
            End Set
        End Property

        Public Property ColectIncentivado() As String
            Get
                Return Me.colectIncentivadoField
            End Get
            Set(value As String)
                Me.colectIncentivadoField = value
            End Set
        End Property

        Public Property ValorPec() As String
            Get
                Return Me.valorPecField
            End Get
            Set(value As String)
                Me.valorPecField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One computed result of a segment: a Codigo with a base and three quota values. The values
    ''' are stored as given, so ValorCuotaTotal is not derived from the worker and employer parts.
    ''' If those parts are "10.00" and "50.00", the total stays whatever text the XML or the caller
    ''' supplied, not necessarily "60.00".
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("DatoCalculado", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class DatoCalculado1

        ''' <summary>
        ''' Identifies which calculation the values belong to; the class does not restrict it to any
        ''' known set.
        ''' </summary>
        Private codigoField As String

        Private valorBaseField As String

        Private valorCuotaTrabajadorField As String

        Private valorCuotaEmpresarialField As String

        Private valorCuotaTotalField As String

        Public Property Codigo() As String
            Get
                Return Me.codigoField
            End Get
            Set(value As String)
                Me.codigoField = value
            End Set
        End Property

        Public Property ValorBase() As String
            Get
                Return Me.valorBaseField
            End Get
            Set(value As String)
                Me.valorBaseField = value
            End Set
        End Property

        Public Property ValorCuotaTrabajador() As String
            Get
                Return Me.valorCuotaTrabajadorField
            End Get
            Set(value As String)
                Me.valorCuotaTrabajadorField = value
            End Set
        End Property

        Public Property ValorCuotaEmpresarial() As String
            Get
                Return Me.valorCuotaEmpresarialField
            End Get
            Set(value As String)
                Me.valorCuotaEmpresarialField = value
            End Set
        End Property

        ''' <summary>
        ''' Independent of the two parts above; setting them does not refresh this value.
        ''' </summary>
        Public Property ValorCuotaTotal() As String
            Get
                Return Me.valorCuotaTotalField
            End Get
            Set(value As String)
                Me.valorCuotaTotalField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Mirrors DatoscalculoLiquidacionAnterior field for field. Changing one of the two classes
    ''' without the other would give the previous and latest calculations different shapes.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class DatoscalculoLiquidacionUltima

        Private tramosField() As Tramo2

        <System.Xml.Serialization.XmlArrayItemAttribute("Tramo", IsNullable:=False)>
        Public Property Tramos() As Tramo2()
            Get
                Return Me.tramosField
            End Get
            Set(value As Tramo2())
                Me.tramosField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Standalone root for a list of warnings. Here XmlElement makes each Aviso a direct child of
    ''' the Avisos root, whereas Tramo2.Avisos reaches the same shape through XmlArrayItem.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("Avisos", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class Avisos1

        Private avisoField() As Aviso1

        ''' <summary>
        ''' The root element is always written, so a Nothing or empty array gives an Avisos root
        ''' with no children.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Aviso")>
        Public Property Aviso() As Aviso1()
            Get
                Return Me.avisoField
            End Get
            Set(value As Aviso1())
                Me.avisoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Document root for the list of workers: each Trabajador2 becomes a repeated Trabajador
    ''' element directly under Trabajadores. Passing this type to XmlSerializer reads or writes the
    ''' whole list in one call.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("Trabajadores", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class Trabajadores2

        Private trabajadorField() As Trabajador2

        ''' <summary>
        ''' XmlElement, not XmlArrayItem, means there is no extra wrapper inside Trabajadores. The
        ''' tag Trabajador agrees with the root name Trabajador2 declares, so a single worker
        ''' serialized alone carries the same tag.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Trabajador")>
        Public Property Trabajador() As Trabajador2()
            Get
                Return Me.trabajadorField
            End Get
            Set(value As Trabajador2())
                Me.trabajadorField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root-level form of a period list. Its Periodo children match the items of
    ''' Trabajador2.Periodos, and since XmlRoot names no element, the root tag is the class name
    ''' Periodos, the same as the wrapper Trabajador2 writes.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class Periodos

        Private periodoField() As Periodo11

        <System.Xml.Serialization.XmlElementAttribute("Periodo")>
        Public Property Periodo() As Periodo11()
            Get
                Return Me.periodoField
            End Get
            Set(value As Periodo11())
                Me.periodoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root-level Tramos list with Tramo children, the same inner XML the two liquidation-detail
    ''' classes produce for their Tramos property.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("Tramos", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class Tramos2

        Private tramoField() As Tramo2

        <System.Xml.Serialization.XmlElementAttribute("Tramo")>
        Public Property Tramo() As Tramo2()
            Get
                Return Me.tramoField
            End Get
            Set(value As Tramo2())
                Me.tramoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root-level Peculiaridades list; its children match those
    ''' InformacionAfiliacion1.Peculiaridades writes inside its wrapper.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("Peculiaridades", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class Peculiaridades1

        Private peculiaridadField() As Peculiaridad1

        <System.Xml.Serialization.XmlElementAttribute("Peculiaridad")>
        Public Property Peculiaridad() As Peculiaridad1()
            Get
                Return Me.peculiaridadField
            End Get
            Set(value As Peculiaridad1())
                Me.peculiaridadField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root-level CalculosTramo list of DatoCalculado items, matching what Tramo2.CalculosTramo
    ''' writes.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados")>
    <System.Xml.Serialization.XmlRootAttribute("CalculosTramo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)>
    Public Class CalculosTramo1

        Private datoCalculadoField() As DatoCalculado1

        <System.Xml.Serialization.XmlElementAttribute("DatoCalculado")>
        Public Property DatoCalculado() As DatoCalculado1()
            Get
                Return Me.datoCalculadoField
            End Get
            Set(value As DatoCalculado1())
                Me.datoCalculadoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root of the bank-data message, in a namespace of its own separate from the worker query. Its
    ''' nested classes CtaCot5, DatosBancarios2, Titular2 and Ipf2 are distinct from the look-alike
    ''' classes of the other schemas. It carries Autorizado, an external reference and a list of
    ''' AccionDatosBancarios.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios")>
    <System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios", IsNullable:=False)>
    Public Class ComunicacionDatosBancarios

        ''' <summary>
        ''' Plain string, written ahead of ReferenciaExterna because of declaration order.
        ''' </summary>
        Private autorizadoField As String

        Private referenciaExternaField As String

        ''' <summary>
        ''' Each action is written as its own AccionDatosBancarios element directly under the root,
        ''' with no wrapper; a Nothing array writes none.
        ''' </summary>
        Private accionDatosBancariosField() As AccionDatosBancarios

        Public Property Autorizado() As String
            Get
                Return Me.autorizadoField
            End Get
            Set(value As String)
                Me.autorizadoField = value
            End Set
        End Property

        Public Property ReferenciaExterna() As String
            Get
                Return Me.referenciaExternaField
            End Get
            Set(value As String)
                Me.referenciaExternaField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("AccionDatosBancarios")>
        Public Property AccionDatosBancarios() As AccionDatosBancarios()
            Get
                Return Me.accionDatosBancariosField
            End Get
            Set(value As AccionDatosBancarios())
                Me.accionDatosBancariosField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One AccionDatosBancarios entry: a Ccc, a TipoMovimiento, a TipoAccion and a DatosBancarios2
    ''' block. Each can be Nothing, and they are written in that order.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios")>
    <System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios", IsNullable:=False)>
    Public Class AccionDatosBancarios

        Private cccField As CtaCot5

        Private tipoMovimientoField As TipoMovimiento

        Private tipoAccionField As TipoAccion

        Private datosBancariosField As DatosBancarios2

        ''' <summary>
        ''' The account type here is CtaCot5 from the bank-data namespace, so the CtaCot6 held by
        ''' Liquidacion4 cannot be assigned to it.
        ''' </summary>
        Public Property Ccc() As CtaCot5
            Get
                Return Me.cccField
            End Get
            Set(value As CtaCot5)
                Me.cccField = value
            End Set
        End Property

        Public Property TipoMovimiento() As TipoMovimiento
            Get
                Return Me.tipoMovimientoField
            End Get
            Set(value As TipoMovimiento)
                Me.tipoMovimientoField = value
            End Set
        End Property

        Public Property TipoAccion() As TipoAccion
            Get
                Return Me.tipoAccionField
            End Get
            Set(value As TipoAccion)
                Me.tipoAccionField = value
            End Set
        End Property

        Public Property DatosBancarios() As DatosBancarios2
            Get
                Return Me.datosBancariosField
            End Get
            Set(value As DatosBancarios2)
                Me.datosBancariosField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Account reference made of Regimen, Provincia and Numero. TypeName CtaCot sets the schema
    ''' type name, while the CLR name CtaCot5 keeps this class apart from CtaCot6 in the DCL
    ''' namespace.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios")>
    <System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios", IsNullable:=False)>
    Public Class CtaCot5

        ''' <summary>
        ''' The three parts are separate strings; nothing here joins them into one account number or
        ''' checks their lengths.
        ''' </summary>
        Private regimenField As String

        Private provinciaField As String

        Private numeroField As String

        Public Property Regimen() As String
            Get
                Return Me.regimenField
            End Get
            Set(value As String)
                Me.regimenField = value
            End Set
        End Property

        Public Property Provincia() As String
            Get
                Return Me.provinciaField
            End Get
            Set(value As String)
                Me.provinciaField = value
            End Set
        End Property

        Public Property Numero() As String
            Get
                Return Me.numeroField
            End Get
            Set(value As String)
                Me.numeroField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Bank details: the IBAN text plus the account holder, written in that order.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios")>
    <System.Xml.Serialization.XmlRootAttribute("DatosBancarios", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios", IsNullable:=False)>
    Public Class DatosBancarios2

        ''' <summary>
        ''' Stored as given; no check digit or length test runs here, so a malformed value is
        ''' written unchanged.
        ''' </summary>
        Private iBANField As String

        Private titularField As Titular2

        Public Property IBAN() As String
            Get
                Return Me.iBANField
            End Get
            Set(value As String)
                Me.iBANField = value
            End Set
        End Property

        Public Property Titular() As Titular2
            Get
                Return Me.titularField
            End Get
            Set(value As Titular2)
                Me.titularField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Account holder, with an identity pair in Ipf2 and a name.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios")>
    <System.Xml.Serialization.XmlRootAttribute("Titular", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios", IsNullable:=False)>
    Public Class Titular2

        ''' <summary>
        ''' The element name IpfTitular comes from this property and matches the root name that Ipf2
        ''' declares for itself.
        ''' </summary>
        Private ipfTitularField As Ipf2

        Private nombreTitularField As String

        Public Property IpfTitular() As Ipf2
            Get
                Return Me.ipfTitularField
            End Get
            Set(value As Ipf2)
                Me.ipfTitularField = value
            End Set
        End Property

        Public Property NombreTitular() As String
            Get
                Return Me.nombreTitularField
            End Get
            Set(value As String)
                Me.nombreTitularField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same two fields as IpfElement, but with TypeName Ipf in the bank-data namespace, so the XML
    ''' type is named Ipf even though the CLR class is Ipf2.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(TypeName:="Ipf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios")>
    <System.Xml.Serialization.XmlRootAttribute("IpfTitular", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ComunicacionDatosBancarios", IsNullable:=False)>
    Public Class Ipf2

        Private tipoIpfField As String

        Private numeroIpfField As String

        Public Property TipoIpf() As String
            Get
                Return Me.tipoIpfField
            End Get
            Set(value As String)
                Me.tipoIpfField = value
            End Set
        End Property

        Public Property NumeroIpf() As String
            Get
                Return Me.numeroIpfField
            End Get
            Set(value As String)
                Me.numeroIpfField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root of the DCL message, in a namespace of its own: Autorizado plus one Liquidacion4. Unlike
    ''' ComunicacionDatosBancarios, it holds a single nested object, not an array.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL")>
    <System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)>
    Public Class DCL

        Private autorizadoField As String

        Private liquidacionField As Liquidacion4

        Public Property Autorizado() As String
            Get
                Return Me.autorizadoField
            End Get
            Set(value As String)
                Me.autorizadoField = value
            End Set
        End Property

        Public Property Liquidacion() As Liquidacion4
            Get
                Return Me.liquidacionField
            End Get
            Set(value As Liquidacion4)
                Me.liquidacionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Header and body of a liquidation for a DCL. Several properties reuse one type under
    ''' different tags. Ccc and CccConcertado are both CtaCot6, and PeriodoDesde, PeriodoHasta and
    ''' FechaControl are all Periodo4, so only the property name decides which element is written.
    ''' </summary>
    <System.Serializable()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    <System.ComponentModel.DesignerCategoryAttribute("code")>
    <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL")>
    <System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/DCL", IsNullable:=False)>
    Public Class Liquidacion4

        Private cccField As CtaCot6

        ''' <summary>
        ''' Independent of Ccc; a Nothing value drops only the CccConcertado element.
        ''' </summary>
        Private cccConcertadoField As CtaCot6

        ''' <summary>
        ''' No check ties PeriodoDesde to PeriodoHasta; a range whose end comes before its start is
        ''' stored and written as given.
        ''' </summary>
        Private periodoDesdeField As Periodo4

        Private periodoHastaField As Periodo4

        ''' <summary>
        ''' Tipo and TipoDCL are separate strings, and no link between them is enforced.
        ''' </summary>
        Private tipoField As String

        Private fechaControlField As Periodo4

        ''' <summary>
        ''' Date-and-time object for the collection; input that lacks the element leaves this
        ''' Nothing.
        ''' </summary>
        Private fechaHoraRecaudacionField As FechaHoraRecaudacion

        Private tipoDCLField As String

        ''' <summary>
        ''' The header and body blocks come last in declaration order, which is the order in which
        ''' they are written.
        ''' </summary>
        Private datosCabeceraDCLField As DatosCabeceraDCL

        Private datosCuerpoDCLField As DatosCuerpoDCL

        Public Property Ccc() As CtaCot6
            Get
                Return Me.cccField
            End Get
            Set(value As CtaCot6)
                Me.cccField = value
            End Set
        End Property

        Public Property CccConcertado() As CtaCot6
            Get
                Return Me.cccConcertadoField
            End Get
            Set(value As CtaCot6)
                Me.cccConcertadoField = value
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

        Public Property Tipo() As String
            Get
                Return Me.tipoField
            End Get
            Set(value As String)
                Me.tipoField = value
            End Set
        End Property

        Public Property FechaControl() As Periodo4
            Get
                Return Me.fechaControlField
            End Get
            Set(value As Periodo4)
                Me.fechaControlField = value
            End Set
        End Property

        Public Property FechaHoraRecaudacion() As FechaHoraRecaudacion
            Get
                Return Me.fechaHoraRecaudacionField
            End Get
            Set(value As FechaHoraRecaudacion)
                Me.fechaHoraRecaudacionField = value
            End Set
        End Property

        Public Property TipoDCL() As String
            Get
                Return Me.tipoDCLField
            End Get
            Set(value As String)
                Me.tipoDCLField = value
            End Set
        End Property

        Public Property DatosCabeceraDCL() As DatosCabeceraDCL
            Get
                Return Me.datosCabeceraDCLField
            End Get
            Set(value As DatosCabeceraDCL)
                Me.datosCabeceraDCLField = value
            End Set
        End Property

        Public Property DatosCuerpoDCL() As DatosCuerpoDCL
            Get
                Return Me.datosCuerpoDCLField
            End Get
            Set(value As DatosCuerpoDCL)
                Me.datosCuerpoDCLField = value
            End Set
        End Property
    End Class

End Namespace
