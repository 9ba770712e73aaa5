' Holds property classes that XmlSerializer maps to and from elements in two XML namespaces, one
' ending in ReciboLiquidacionCotizaciones and one ending in RelacionNominalTrabajadores. On
' reading, the serializer matches each child element to the public property of the same name and
' stores the value in that property's private backing field. On writing, it emits the properties
' as child elements in the order they are declared. In the first namespace, DatosCabeceraRLC nests
' DatosEnvio1, DatosLiquidacion3, CodificacionesInformaticas1 and CabeceraPagoElectronico1, and
' DatosCuerpoRLC and DatosPiePaginaRLC carry the lines and the footer. In the second namespace,
' RelacionNominalTrabajadores wraps Liquidacion7, which nests CtaCot10, Periodo8,
' FechaHoraRecaudacion3 and DatosCabeceraRNT. Classes with the same shape, such as CtaCot9 and
' CtaCot10, are bound to different namespaces, so data moves between the two trees only by copying
' it property by property.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace siltra

    ''' <summary>
    ''' Three-part Ccc value of the first namespace, written as the children Regimen, Provincia and
    ''' Numero in that order. TypeName CtaCot keeps the schema type name, and the 9 suffix keeps
    ''' this class apart from CtaCot10, which has the same type name in the second namespace. The
    ''' root name Ccc is used only when an instance is serialized on its own. Inside
    ''' DatosLiquidacion3, the element name comes from the property instead.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class CtaCot9

        ''' <summary>
        ''' Each part is kept as text, so a value such as 0012345 keeps its leading zeros through a
        ''' round trip. An element absent from the input leaves its field Nothing, and a Nothing
        ''' field is omitted on output.
        ''' </summary>
        Private regimenField As String

        Private provinciaField As String

        Private numeroField As String

        ''' <summary>
        ''' The serializer binds the Regimen element through this public property, so renaming the
        ''' property renames the element and breaks reading existing XML.
        ''' </summary>
        Public Property Regimen() As String
            Get
                Return Me.regimenField
            End Get
            Set
                Me.regimenField = value
            End Set
        End Property

        ''' <summary>
        ''' Provincia is passed through as text, and nothing here checks its length or whether it
        ''' holds only digits.
        ''' </summary>
        Public Property Provincia() As String
            Get
                Return Me.provinciaField
            End Get
            Set
                Me.provinciaField = value
            End Set
        End Property

        ''' <summary>
        ''' Numero is the last of the three parts, so it is written last inside the Ccc element.
        ''' </summary>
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
    ''' Month-and-year pair of the first namespace, used for PeriodoDesde and PeriodoHasta in
    ''' DatosLiquidacion3 and in PeriodoPagoPE. The root name PeriodoDesde applies only when an
    ''' instance is serialized alone. Inside a parent, the element takes the parent property's name,
    ''' so this same class also produces PeriodoHasta elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class Periodo7

        ''' <summary>
        ''' Mes is typed Mes8, which Fecha8 also uses, so a change to Mes8 alters how months are
        ''' read and written in both periods and full dates of this namespace.
        ''' </summary>
        Private mesField As Mes8

        ''' <summary>
        ''' Anho stays a String, so the year text is copied as received without any range check.
        ''' </summary>
        Private anhoField As String

        ''' <summary>
        ''' Mes is written before Anho because of the declaration order; swapping these properties
        ''' swaps the child elements in the output.
        ''' </summary>
        Public Property Mes() As Mes8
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
    ''' Pairs a Fecha8 date with a time string in the first namespace. AnonymousType marks the type
    ''' as declared inline in the schema, so it has no reusable type name. FechaHoraRecaudacion is
    ''' the root name used when an instance is serialized alone. FechaHoraRecaudacion3 has the same
    ''' shape in the second namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("FechaHoraRecaudacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class FechaHoraRecaudacion2

        ''' <summary>
        ''' The date is a nested object, so it is written as a FechaRecaudacion element holding Dia,
        ''' Mes and Anho children.
        ''' </summary>
        Private fechaRecaudacionField As Fecha8

        ''' <summary>
        ''' The time is plain text; any string a caller assigns reaches the XML unchanged, with no
        ''' format enforced.
        ''' </summary>
        Private horaRecaudacionField As String

        Public Property FechaRecaudacion() As Fecha8
            Get
                Return Me.fechaRecaudacionField
            End Get
            Set
                Me.fechaRecaudacionField = value
            End Set
        End Property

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
    ''' Day, month and year of the first namespace. This type backs both
    ''' FechaHoraRecaudacion2.FechaRecaudacion and CodificacionesInformaticas1.FechaCI. The day and
    ''' year are text, and the month uses Mes8, the same type Periodo7 uses.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("FechaRecaudacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class Fecha8

        ''' <summary>
        ''' Dia is text, so a value such as 05 keeps its leading zero; impossible days are not
        ''' rejected.
        ''' </summary>
        Private diaField As String

        Private mesField As Mes8

        Private anhoField As String

        ''' <summary>
        ''' Children are written in the order Dia, Mes, Anho, so the declaration order fixes the
        ''' day-first layout of the element.
        ''' </summary>
        Public Property Dia() As String
            Get
                Return Me.diaField
            End Get
            Set
                Me.diaField = value
            End Set
        End Property

        Public Property Mes() As Mes8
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
    ''' Header part of the first namespace. The root attribute gives no element name, so a
    ''' standalone instance is written as a DatosCabeceraRLC element named after the class. Its
    ''' children are written in the order AlcanceCalculo, CuotaALiquidar, DatosEnvio,
    ''' DatosLiquidacion, CodificacionesInformaticas, CabeceraPagoElectronico. A child left Nothing
    ''' is omitted rather than causing an error.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class DatosCabeceraRLC

        ''' <summary>
        ''' AlcanceCalculo sits at header level here, but at the end of DatosLiquidacion4 in the
        ''' second namespace, so code that copies between the trees has to move it between levels.
        ''' </summary>
        Private alcanceCalculoField As String

        ''' <summary>
        ''' CuotaALiquidar is text; any amount formatting, such as decimal separators, must be
        ''' applied by the caller before assignment.
        ''' </summary>
        Private cuotaALiquidarField As String

        ''' <summary>
        ''' The class creates none of its nested objects, so a new header has DatosEnvio,
        ''' DatosLiquidacion, CodificacionesInformaticas and CabeceraPagoElectronico all set to
        ''' Nothing. Setting a member of one of them before assigning it raises a
        ''' NullReferenceException.
        ''' </summary>
        Private datosEnvioField As DatosEnvio1

        Private datosLiquidacionField As DatosLiquidacion3

        Private codificacionesInformaticasField As CodificacionesInformaticas1

        Private cabeceraPagoElectronicoField As CabeceraPagoElectronico1

        Public Property AlcanceCalculo() As String
            Get
                Return Me.alcanceCalculoField
            End Get
            Set
                Me.alcanceCalculoField = value
            End Set
        End Property

        Public Property CuotaALiquidar() As String
            Get
                Return Me.cuotaALiquidarField
            End Get
            Set
                Me.cuotaALiquidarField = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning replaces the reference, so two headers given the same DatosEnvio1 instance
        ''' share it, and a later edit shows in both.
        ''' </summary>
        Public Property DatosEnvio() As DatosEnvio1
            Get
                Return Me.datosEnvioField
            End Get
            Set
                Me.datosEnvioField = value
            End Set
        End Property

        ''' <summary>
        ''' The DatosLiquidacion element carries the Ccc, the periods and the employer
        ''' identification for this header.
        ''' </summary>
        Public Property DatosLiquidacion() As DatosLiquidacion3
            Get
                Return Me.datosLiquidacionField
            End Get
            Set
                Me.datosLiquidacionField = value
            End Set
        End Property

        Public Property CodificacionesInformaticas() As CodificacionesInformaticas1
            Get
                Return Me.codificacionesInformaticasField
            End Get
            Set
                Me.codificacionesInformaticasField = value
            End Set
        End Property

        ''' <summary>
        ''' When this is Nothing, the serialized header ends after CodificacionesInformaticas.
        ''' </summary>
        Public Property CabeceraPagoElectronico() As CabeceraPagoElectronico1
            Get
                Return Me.cabeceraPagoElectronicoField
            End Get
            Set
                Me.cabeceraPagoElectronicoField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Sending data of the first namespace: two text values, Autorizado then Envio. The root name
    ''' DatosEnvio applies only to standalone serialization. DatosEnvio2 has the same shape in the
    ''' second namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("DatosEnvio", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class DatosEnvio1

        ''' <summary>
        ''' Autorizado appears both here and at the top of RelacionNominalTrabajadores in the other
        ''' namespace; nothing links the two values.
        ''' </summary>
        Private autorizadoField As String

        Private envioField As String

        Public Property Autorizado() As String
            Get
                Return Me.autorizadoField
            End Get
            Set
                Me.autorizadoField = value
            End Set
        End Property

        Public Property Envio() As String
            Get
                Return Me.envioField
            End Get
            Set
                Me.envioField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Settlement details of the first namespace, written as ten children in declaration order from
    ''' Ccc through NumeroLiquidacion. DatosLiquidacion4 in the second namespace is close to it but
    ''' has no ModalidadPago and adds AlcanceCalculo at the end.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("DatosLiquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class DatosLiquidacion3

        ''' <summary>
        ''' Ccc is a CtaCot9, so it serializes with its three parts as children, not as one joined
        ''' string.
        ''' </summary>
        Private cccField As CtaCot9

        ''' <summary>
        ''' The two period fields share the Periodo7 type, and nothing compares them, so a
        ''' PeriodoDesde later than PeriodoHasta passes through unchanged.
        ''' </summary>
        Private periodoDesdeField As Periodo7

        Private periodoHastaField As Periodo7

        ''' <summary>
        ''' The description is free text with no link to any code value elsewhere in this class.
        ''' </summary>
        Private descripcionTipoLiquidacionField As String

        Private razonSocialField As String

        ''' <summary>
        ''' The employer identification is an Ipf6 object, written as an Empresario element holding
        ''' TipoIpf and NumeroIpf.
        ''' </summary>
        Private empresarioField As Ipf6

        Private entidadAtEpField As String

        ''' <summary>
        ''' A worker count such as 15 travels as the text 15, and non-numeric text is accepted as
        ''' well.
        ''' </summary>
        Private numeroTrabajadoresField As String

        ''' <summary>
        ''' ModalidadPago exists only in this class; DatosLiquidacion4 has no counterpart, so the
        ''' value is lost when data moves to the second namespace.
        ''' </summary>
        Private modalidadPagoField As String

        Private numeroLiquidacionField As String

        ''' <summary>
        ''' The property name Ccc, not the XmlRoot on CtaCot9, fixes the element name inside
        ''' DatosLiquidacion.
        ''' </summary>
        Public Property Ccc() As CtaCot9
            Get
                Return Me.cccField
            End Get
            Set
                Me.cccField = value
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

        Public Property DescripcionTipoLiquidacion() As String
            Get
                Return Me.descripcionTipoLiquidacionField
            End Get
            Set
                Me.descripcionTipoLiquidacionField = value
            End Set
        End Property

        Public Property RazonSocial() As String
            Get
                Return Me.razonSocialField
            End Get
            Set
                Me.razonSocialField = value
            End Set
        End Property

        ''' <summary>
        ''' Empresario is Nothing on a new instance, so its TipoIpf and NumeroIpf cannot be set
        ''' until an Ipf6 is assigned.
        ''' </summary>
        Public Property Empresario() As Ipf6
            Get
                Return Me.empresarioField
            End Get
            Set
                Me.empresarioField = value
            End Set
        End Property

        Public Property EntidadAtEp() As String
            Get
                Return Me.entidadAtEpField
            End Get
            Set
                Me.entidadAtEpField = value
            End Set
        End Property

        Public Property NumeroTrabajadores() As String
            Get
                Return Me.numeroTrabajadoresField
            End Get
            Set
                Me.numeroTrabajadoresField = value
            End Set
        End Property

        Public Property ModalidadPago() As String
            Get
                Return Me.modalidadPagoField
            End Get
            Set
                Me.modalidadPagoField = value
            End Set
        End Property

        ''' <summary>
        ''' NumeroLiquidacion is the last child written within DatosLiquidacion.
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
    ''' Identification pair of the first namespace: TipoIpf then NumeroIpf, both text. TypeName Ipf
    ''' matches the schema type, and Ipf7 is the counterpart that DatosLiquidacion4 uses.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="Ipf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("Empresario", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class Ipf6

        ''' <summary>
        ''' TipoIpf and NumeroIpf are independent strings; nothing checks that the number fits the
        ''' stated type.
        ''' </summary>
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
    ''' Four values of the first namespace, written in the order ReferenciaCI, FechaCI, HoraCI,
    ''' HuellaCI. FechaCI is a Fecha8 with Dia, Mes and Anho children, and the other three are text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("CodificacionesInformaticas", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class CodificacionesInformaticas1

        Private referenciaCIField As String

        ''' <summary>
        ''' FechaCI reuses Fecha8, so it is written with the same day, month and year layout as
        ''' FechaRecaudacion.
        ''' </summary>
        Private fechaCIField As Fecha8

        Private horaCIField As String

        ''' <summary>
        ''' HuellaCI is stored as received; nothing here computes it or checks it against the other
        ''' three values.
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

        Public Property FechaCI() As Fecha8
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
    ''' Electronic payment header of the first namespace. It holds a PeriodoPagoPE object followed
    ''' by four text values, in the order EmisoraPE, NumeroReferenciaPE, IdentificacionPE,
    ''' ImportePE.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute("CabeceraPagoElectronico", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class CabeceraPagoElectronico1

        ''' <summary>
        ''' This field holds a PeriodoPagoPE, which wraps its own two Periodo7 values. As a result,
        ''' the period is nested one level deeper here than in DatosLiquidacion3.
        ''' </summary>
        Private periodoPagoPEField As PeriodoPagoPE

        Private emisoraPEField As String

        Private numeroReferenciaPEField As String

        Private identificacionPEField As String

        ''' <summary>
        ''' ImportePE is text, so a padded amount such as 00012345 keeps its exact digits; no
        ''' decimal conversion takes place.
        ''' </summary>
        Private importePEField As String

        ''' <summary>
        ''' The property shares its name with its type PeriodoPagoPE, which Visual Basic resolves
        ''' from context.
        ''' </summary>
        Public Property PeriodoPagoPE() As PeriodoPagoPE
            Get
                Return Me.periodoPagoPEField
            End Get
            Set
                Me.periodoPagoPEField = value
            End Set
        End Property

        Public Property EmisoraPE() As String
            Get
                Return Me.emisoraPEField
            End Get
            Set
                Me.emisoraPEField = value
            End Set
        End Property

        Public Property NumeroReferenciaPE() As String
            Get
                Return Me.numeroReferenciaPEField
            End Get
            Set
                Me.numeroReferenciaPEField = value
            End Set
        End Property

        Public Property IdentificacionPE() As String
            Get
                Return Me.identificacionPEField
            End Get
            Set
                Me.identificacionPEField = value
            End Set
        End Property

        Public Property ImportePE() As String
            Get
                Return Me.importePEField
            End Get
            Set
                Me.importePEField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Period pair for electronic payment, written as PeriodoDesde then PeriodoHasta, both
    ''' Periodo7. It is named after the class when serialized alone, because the root attribute
    ''' gives no element name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class PeriodoPagoPE

        ''' <summary>
        ''' Both ends start as Nothing; an end left unassigned is omitted rather than written empty.
        ''' </summary>
        Private periodoDesdeField As Periodo7

        Private periodoHastaField As Periodo7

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

    End Class

    ''' <summary>
    ''' One body line of the first namespace, holding DescripcionLRLC, BaseLRLC and ImporteLRLC as
    ''' text. Inside DatosCuerpoRLC each array item is written as a LineaRLC element, and the root
    ''' attribute matters only for standalone serialization.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class LineaRLC

        Private descripcionLRLCField As String

        ''' <summary>
        ''' Base and amount are text, so nothing here sums the lines or checks that an amount
        ''' matches its base.
        ''' </summary>
        Private baseLRLCField As String

        Private importeLRLCField As String

        Public Property DescripcionLRLC() As String
            Get
                Return Me.descripcionLRLCField
            End Get
            Set
                Me.descripcionLRLCField = value
            End Set
        End Property

        Public Property BaseLRLC() As String
            Get
                Return Me.baseLRLCField
            End Get
            Set
                Me.baseLRLCField = value
            End Set
        End Property

        Public Property ImporteLRLC() As String
            Get
                Return Me.importeLRLCField
            End Get
            Set
                Me.importeLRLCField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Footer of the first namespace: free text followed by a CodigoBarras object. It is named
    ''' after the class when serialized alone.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class DatosPiePaginaRLC

        Private textoPieRLCField As String

        ''' <summary>
        ''' CodigoBarras starts as Nothing, so a footer with only TextoPieRLC set omits the barcode
        ''' element.
        ''' </summary>
        Private codigoBarrasField As CodigoBarras

        Public Property TextoPieRLC() As String
            Get
                Return Me.textoPieRLCField
            End Get
            Set
                Me.textoPieRLCField = value
            End Set
        End Property

        ''' <summary>
        ''' The property has the same name as its type CodigoBarras, which Visual Basic resolves
        ''' from context, as with PeriodoPagoPE.
        ''' </summary>
        Public Property CodigoBarras() As CodigoBarras
            Get
                Return Me.codigoBarrasField
            End Get
            Set
                Me.codigoBarrasField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Barcode parts of the first namespace: eight text values written in declaration order from
    ''' IdentificacionAplicacionCB to DigitoParidadCB. They are stored separately; this class does
    ''' not join them into a barcode string.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class CodigoBarras

        Private identificacionAplicacionCBField As String

        Private tipoFormatoCBField As String

        Private emisoraCBField As String

        Private sufijoCBField As String

        Private referenciaCBField As String

        Private identificadorCBField As String

        ''' <summary>
        ''' ImporteCB is separate from ImportePE and ImporteLRLC; nothing keeps these amounts equal.
        ''' </summary>
        Private importeCBField As String

        ''' <summary>
        ''' DigitoParidadCB is stored, not computed, so changing any other part leaves it unchanged.
        ''' </summary>
        Private digitoParidadCBField As String

        Public Property IdentificacionAplicacionCB() As String
            Get
                Return Me.identificacionAplicacionCBField
            End Get
            Set
                Me.identificacionAplicacionCBField = value
            End Set
        End Property

        Public Property TipoFormatoCB() As String
            Get
                Return Me.tipoFormatoCBField
            End Get
            Set
                Me.tipoFormatoCBField = value
            End Set
        End Property

        Public Property EmisoraCB() As String
            Get
                Return Me.emisoraCBField
            End Get
            Set
                Me.emisoraCBField = value
            End Set
        End Property

        Public Property SufijoCB() As String
            Get
                Return Me.sufijoCBField
            End Get
            Set
                Me.sufijoCBField = value
            End Set
        End Property

        Public Property ReferenciaCB() As String
            Get
                Return Me.referenciaCBField
            End Get
            Set
                Me.referenciaCBField = value
            End Set
        End Property

        Public Property IdentificadorCB() As String
            Get
                Return Me.identificadorCBField
            End Get
            Set
                Me.identificadorCBField = value
            End Set
        End Property

        Public Property ImporteCB() As String
            Get
                Return Me.importeCBField
            End Get
            Set
                Me.importeCBField = value
            End Set
        End Property

        Public Property DigitoParidadCB() As String
            Get
                Return Me.digitoParidadCBField
            End Get
            Set
                Me.digitoParidadCBField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Body of the first namespace, holding the array of LineaRLC items. It is named after the
    ''' class when serialized alone.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ReciboLiquidacionCotizaciones", IsNullable:=False)>  _
    Public Class DatosCuerpoRLC

        ''' <summary>
        ''' The array is Nothing on a new instance; a caller must assign a sized array before
        ''' filling in lines.
        ''' </summary>
        Private lineaRLCField() As LineaRLC

        ''' <summary>
        ''' XmlElementAttribute writes the array flat, without a wrapper. For example, three items
        ''' produce three LineaRLC elements directly inside DatosCuerpoRLC. On reading, the items
        ''' are collected in document order, and input with no LineaRLC elements leaves the property
        ''' Nothing rather than an empty array.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("LineaRLC")>  _
        Public Property LineaRLC() As LineaRLC()
            Get
                Return Me.lineaRLCField
            End Get
            Set
                Me.lineaRLCField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Root of the second namespace, named after the class. It holds Autorizado as text and then a
    ''' single Liquidacion7.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>  _
    Public Class RelacionNominalTrabajadores

        Private autorizadoField As String

        ''' <summary>
        ''' The only nested object here; while it is Nothing, the written document carries just
        ''' Autorizado.
        ''' </summary>
        Private liquidacionField As Liquidacion7

        Public Property Autorizado() As String
            Get
                Return Me.autorizadoField
            End Get
            Set
                Me.autorizadoField = value
            End Set
        End Property

        Public Property Liquidacion() As Liquidacion7
            Get
                Return Me.liquidacionField
            End Get
            Set
                Me.liquidacionField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Settlement record of the second namespace, written as eleven children in declaration order
    ''' from Ccc to DatosPieRNT. Periods and the control value use Periodo8, and the body uses a
    ''' wrapped array of LineaRNT.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
     System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>  _
    Public Class Liquidacion7

        Private cccField As CtaCot10

        ''' <summary>
        ''' CccConcertado has the same CtaCot10 type as Ccc but is an independent object; setting
        ''' one does not fill the other.
        ''' </summary>
        Private cccConcertadoField As CtaCot10

        Private periodoDesdeField As Periodo8

        Private periodoHastaField As Periodo8

        Private tipoField As String

        ''' <summary>
        ''' FechaControl is typed Periodo8, so it carries only a month and a year, not a day.
        ''' </summary>
        Private fechaControlField As Periodo8

        Private estadoField As String

        ''' <summary>
        ''' FechaHoraRecaudacion uses FechaHoraRecaudacion3 from this namespace, not
        ''' FechaHoraRecaudacion2.
        ''' </summary>
        Private fechaHoraRecaudacionField As FechaHoraRecaudacion3

        Private datosCabeceraRNTField As DatosCabeceraRNT

        ''' <summary>
        ''' The body array is Nothing on a new instance, and no element count is stored separately
        ''' from it.
        ''' </summary>
        Private datosCuerpoRNTField() As LineaRNT

        Private datosPieRNTField As DatosPieRNT

        Public Property Ccc() As CtaCot10
            Get
                Return Me.cccField
            End Get
            Set
                Me.cccField = value
            End Set
        End Property

        Public Property CccConcertado() As CtaCot10
            Get
                Return Me.cccConcertadoField
            End Get
            Set
                Me.cccConcertadoField = value
            End Set
        End Property

        Public Property PeriodoDesde() As Periodo8
            Get
                Return Me.periodoDesdeField
            End Get
            Set
                Me.periodoDesdeField = value
            End Set
        End Property

        Public Property PeriodoHasta() As Periodo8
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

        Public Property FechaControl() As Periodo8
            Get
                Return Me.fechaControlField
            End Get
            Set
                Me.fechaControlField = value
            End Set
        End Property

        Public Property Estado() As String
            Get
                Return Me.estadoField
            End Get
            Set
                Me.estadoField = value
            End Set
        End Property

        Public Property FechaHoraRecaudacion() As FechaHoraRecaudacion3
            Get
                Return Me.fechaHoraRecaudacionField
            End Get
            Set
                Me.fechaHoraRecaudacionField = value
            End Set
        End Property

        Public Property DatosCabeceraRNT() As DatosCabeceraRNT
            Get
                Return Me.datosCabeceraRNTField
            End Get
            Set
                Me.datosCabeceraRNTField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlArrayItemAttribute keeps the property's wrapper element and names each item LineaRNT.
        ''' For example, two items are written as one DatosCuerpoRNT element containing two LineaRNT
        ''' elements. IsNullable False means no item is written with an xsi:nil marker. When the
        ''' array itself is Nothing, the wrapper is left out.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("LineaRNT", IsNullable:=False)>  _
        Public Property DatosCuerpoRNT() As LineaRNT()
            Get
                Return Me.datosCuerpoRNTField
            End Get
            Set
                Me.datosCuerpoRNTField = value
            End Set
        End Property

        Public Property DatosPieRNT() As DatosPieRNT
            Get
                Return Me.datosPieRNTField
            End Get
            Set
                Me.datosPieRNTField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Three-part Ccc value of the second namespace, the same shape as CtaCot9 but bound to this
    ''' namespace, so the two classes cannot stand in for each other. It is used by Liquidacion7 and
    ''' DatosLiquidacion4.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
     System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>  _
    Public Class CtaCot10

        ''' <summary>
        ''' Like CtaCot9, the parts are text, so leading zeros survive and absent parts stay
        ''' Nothing.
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
    ''' Month-and-year pair of the second namespace. It serves PeriodoDesde, PeriodoHasta and
    ''' FechaControl in Liquidacion7, and the two periods in DatosLiquidacion4. Each use is named
    ''' after its property, not after the root name PeriodoDesde.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
     System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>  _
    Public Class Periodo8

        ''' <summary>
        ''' Mes9 is shared with Fecha9, so it governs months in both periods and full dates of this
        ''' namespace.
        ''' </summary>
        Private mesField As Mes9

        Private anhoField As String

        Public Property Mes() As Mes9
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
    ''' Recaudacion date and time of the second namespace: a Fecha9 date followed by a time string.
    ''' It is used by Liquidacion7.FechaHoraRecaudacion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
     System.Xml.Serialization.XmlRootAttribute("FechaHoraRecaudacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>  _
    Public Class FechaHoraRecaudacion3

        Private fechaRecaudacionField As Fecha9

        ''' <summary>
        ''' As in FechaHoraRecaudacion2, the time is plain text with no format enforced.
        ''' </summary>
        Private horaRecaudacionField As String

        Public Property FechaRecaudacion() As Fecha9
            Get
                Return Me.fechaRecaudacionField
            End Get
            Set
                Me.fechaRecaudacionField = value
            End Set
        End Property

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
    ''' Day, month and year of the second namespace. The day and year are text, and the month uses
    ''' Mes9. It is reached through FechaHoraRecaudacion3.FechaRecaudacion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
     System.Xml.Serialization.XmlRootAttribute("FechaRecaudacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>  _
    Public Class Fecha9

        ''' <summary>
        ''' Dia is passed through as text, so a value like 31 is not checked against the month.
        ''' </summary>
        Private diaField As String

        Private mesField As Mes9

        Private anhoField As String

        Public Property Dia() As String
            Get
                Return Me.diaField
            End Get
            Set
                Me.diaField = value
            End Set
        End Property

        Public Property Mes() As Mes9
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
    ''' Header of the second namespace. Unlike DatosCabeceraRLC, it has only two children,
    ''' DatosEnvio then DatosLiquidacion, and it is named after the class when serialized alone.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>  _
    Public Class DatosCabeceraRNT

        ''' <summary>
        ''' Both nested objects start as Nothing and must be assigned before their members are set.
        ''' </summary>
        Private datosEnvioField As DatosEnvio2

        Private datosLiquidacionField As DatosLiquidacion4

        Public Property DatosEnvio() As DatosEnvio2
            Get
                Return Me.datosEnvioField
            End Get
            Set
                Me.datosEnvioField = value
            End Set
        End Property

        Public Property DatosLiquidacion() As DatosLiquidacion4
            Get
                Return Me.datosLiquidacionField
            End Get
            Set
                Me.datosLiquidacionField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Sending data of the second namespace, the same two text values as DatosEnvio1: Autorizado
    ''' then Envio.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
     System.Xml.Serialization.XmlRootAttribute("DatosEnvio", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>  _
    Public Class DatosEnvio2

        ''' <summary>
        ''' This Autorizado is separate from RelacionNominalTrabajadores.Autorizado; nothing keeps
        ''' the two in step.
        ''' </summary>
        Private autorizadoField As String

        Private envioField As String

        Public Property Autorizado() As String
            Get
                Return Me.autorizadoField
            End Get
            Set
                Me.autorizadoField = value
            End Set
        End Property

        Public Property Envio() As String
            Get
                Return Me.envioField
            End Get
            Set
                Me.envioField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Settlement details of the second namespace. It matches DatosLiquidacion3 up to
    ''' NumeroTrabajadores, then holds NumeroLiquidacion and AlcanceCalculo, and it has no
    ''' ModalidadPago. The declaration order fixes that child sequence on output.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores"),  _
     System.Xml.Serialization.XmlRootAttribute("DatosLiquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/RelacionNominalTrabajadores", IsNullable:=False)>  _
    Public Class DatosLiquidacion4

        ''' <summary>
        ''' Ccc here is a CtaCot10, so a CtaCot9 from the first namespace must be copied part by
        ''' part.
        ''' </summary>
        Private cccField As CtaCot10

        Private periodoDesdeField As Periodo8

        Private periodoHastaField As Periodo8

        Private descripcionTipoLiquidacionField As String

        Private razonSocialField As String

        ''' <summary>
        ''' Empresario uses Ipf7, the counterpart of Ipf6 in this namespace.
        ''' </summary>
        Private empresarioField As Ipf7

        Private entidadAtEpField As String

        ''' <summary>
        ''' As in DatosLiquidacion3, the worker count is text and is not parsed.
        ''' </summary>
        Private numeroTrabajadoresField As String

        Private numeroLiquidacionField As String

        ''' <summary>
        ''' AlcanceCalculo is the last child written here, while in the first namespace it is the
        ''' first child of DatosCabeceraRLC.
        ''' </summary>
        Private alcanceCalculoField As String

        Public Property Ccc() As CtaCot10
            Get
                Return Me.cccField
            End Get
            Set
                Me.cccField = value
            End Set
        End Property

        Public Property PeriodoDesde() As Periodo8
            Get
                Return Me.periodoDesdeField
            End Get
            Set
                Me.periodoDesdeField = value
            End Set
        End Property

        Public Property PeriodoHasta() As Periodo8
            Get
                Return Me.periodoHastaField
            End Get
            Set
                Me.periodoHastaField = value
            End Set
        End Property

        Public Property DescripcionTipoLiquidacion() As String
            Get
                Return Me.descripcionTipoLiquidacionField
            End Get
            Set
                Me.descripcionTipoLiquidacionField = value
            End Set
        End Property

        Public Property RazonSocial() As String
            Get
                Return Me.razonSocialField
            End Get
            Set
                Me.razonSocialField = value
            End Set
        End Property

        Public Property Empresario() As Ipf7
            Get
                Return Me.empresarioField
            End Get
            Set
                Me.empresarioField = value
            End Set
        End Property

        Public Property EntidadAtEp() As String
            Get
                Return Me.entidadAtEpField
            End Get
            Set
                Me.entidadAtEpField = value
            End Set
        End Property

        Public Property NumeroTrabajadores() As String
            Get
                Return Me.numeroTrabajadoresField
            End Get
            Set
                Me.numeroTrabajadoresField = value
            End Set
        End Property

        Public Property NumeroLiquidacion() As String
            Get
                Return Me.numeroLiquidacionField
            End Get
            Set
                Me.numeroLiquidacionField = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing leaves AlcanceCalculo out of the DatosLiquidacion element on output.
        ''' </summary>
        Public Property AlcanceCalculo() As String
            Get
                Return Me.alcanceCalculoField
            End Get
            Set
                Me.alcanceCalculoField = value
            End Set
        End Property

    End Class

End Namespace
