' Maps the XML documents of several query responses onto plain classes so that
' System.Xml.Serialization.XmlSerializer can read and write them: a bank-data holder identifier, a
' settlement-status query and a query of rectified workers. Each response root
' (ConsultaEstadoLiquidaciones, ConsultaTrabajadoresRectificados) owns child objects through
' properties, and the serializer walks that tree, turning each property into an element named
' after it. Classes with the same XML type name in different schema namespaces carry numeric
' suffixes (Periodo2, Periodo3, Fecha3, Fecha4) so they can live side by side in .NET. No class
' holds logic or shared state; every value is stored only in its own private field.
Namespace siltra
''' <summary>
''' Ipf is bound to the ConsultaDatosBancarios V100 namespace, while Ipf1 has the same two members
''' in the ConsultaEstadoLiquidaciones V120 namespace. They cannot stand in for each other: an
''' XmlSerializer built for Ipf expects a root IpfTitular element in the V100 namespace, so reading
''' an IpfTitular from a V120 document with it fails with an InvalidOperationException. Because the
''' XmlTypeAttribute gives no TypeName, the XML type name is the class name, Ipf. The root element
''' name IpfTitular applies only when an Ipf is serialized on its own.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute("IpfTitular", Namespace:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios", IsNullable:=False)> _
Public Class Ipf

    ''' <summary>
    ''' Backing fields like this one are what SerializableAttribute copies in runtime serialization.
    ''' XmlSerializer instead goes through the public properties, so both the getter and the setter
    ''' must stay public for the value to round-trip.
    ''' </summary>
    Private tipoIpfField As String

    Private numeroIpfField As String

    ''' <summary>
    ''' With no XmlElementAttribute, the element is written as TipoIpf and qualified with the
    ''' class's XmlType namespace. Renaming the property renames the element, and documents from the
    ''' service would then no longer bind to it.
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class ConsultaEstadoLiquidaciones

    ''' <summary>
    ''' Root object of a settlement-status response. The anonymous XmlType means the schema declares
    ''' this type inline under its element, so no named XML type exists for it. Elements are written
    ''' in the order the properties are declared. Any element missing from an incoming document
    ''' leaves its field as Nothing, so callers must check each nested object before reading through
    ''' it.
    ''' </summary>
    Private autorizadoField As String

    Private referenciaExternaField As String

    Private razonSocialField As String

    ''' <summary>
    ''' PeriodoPresentacion and FechaGeneracion point to separate objects. Periodo2 holds a month
    ''' and a year, while Fecha3 adds a day, so only the generation date carries a day.
    ''' </summary>
    Private periodoPresentacionField As Periodo2

    Private fechaGeneracionField As Fecha3

    ''' <summary>
    ''' The time is kept as raw text. XmlSerializer does not parse it into a TimeSpan or DateTime,
    ''' so the text passes through unchanged and any parsing is left to the caller.
    ''' </summary>
    Private horaGeneracionField As String

    ''' <summary>
    ''' Holds the repeated settlement entries. Nothing means the Liquidaciones wrapper element was
    ''' absent, while an empty array means it was present but had no Liquidacion children.
    ''' </summary>
    Private liquidacionesField() As Liquidacion2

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

    Public Property RazonSocial() As String
        Get
            Return Me.razonSocialField
        End Get
        Set
            Me.razonSocialField = value
        End Set
    End Property

    Public Property PeriodoPresentacion() As Periodo2
        Get
            Return Me.periodoPresentacionField
        End Get
        Set
            Me.periodoPresentacionField = value
        End Set
    End Property

    Public Property FechaGeneracion() As Fecha3
        Get
            Return Me.fechaGeneracionField
        End Get
        Set
            Me.fechaGeneracionField = value
        End Set
    End Property

    Public Property HoraGeneracion() As String
        Get
            Return Me.horaGeneracionField
        End Get
        Set
            Me.horaGeneracionField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlArrayItemAttribute makes the array appear as a Liquidaciones wrapper element with one
    ''' Liquidacion child per entry, for example two entries giving
    ''' &lt;Liquidaciones&gt;&lt;Liquidacion/&gt;&lt;Liquidacion/&gt;&lt;/Liquidaciones&gt;. With
    ''' IsNullable:=False, Nothing entries in the array are skipped rather than written as nil
    ''' elements, so the number of children can be lower than the array length.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Liquidacion", IsNullable:=False)> _
    Public Property Liquidaciones() As Liquidacion2()
        Get
            Return Me.liquidacionesField
        End Get
        Set
            Me.liquidacionesField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute("PeriodoPresentacion", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class Periodo2

    ''' <summary>
    ''' Periodo2 maps to the XML type named Periodo in the V120 settlement-status namespace. The
    ''' same class serves PeriodoPresentacion, the settlement's PeriodoDesde, PeriodoHasta and
    ''' FechaControl, and the PeriodoPE range. The root name PeriodoPresentacion is used only when a
    ''' Periodo2 is serialized as the document root.
    ''' </summary>
    Private mesField As Mes3

    ''' <summary>
    ''' The year is a string, so the text is kept exactly as received, including any leading zeros
    ''' or padding. Comparing two periods therefore means parsing Anho first; comparing it as a
    ''' string orders values by characters, not by number.
    ''' </summary>
    Private anhoField As String

    Public Property Mes() As Mes3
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute("FechaGeneracion", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class Fecha3

    ''' <summary>
    ''' Fecha3 maps to the XML type Fecha. It shares the Mes3 month type with Periodo2, so a month
    ''' read from a date and a month read from a period are of the same .NET type.
    ''' </summary>
    Private diaField As String

    Private mesField As Mes3

    Private anhoField As String

    ''' <summary>
    ''' The day stays as text. For example, a Dia element containing 05 is kept as "05", not as the
    ''' number 5, and callers that build a DateTime must parse Dia, Mes and Anho themselves.
    ''' </summary>
    Public Property Dia() As String
        Get
            Return Me.diaField
        End Get
        Set
            Me.diaField = value
        End Set
    End Property

    Public Property Mes() As Mes3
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute("Liquidacion", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class Liquidacion2

    ''' <summary>
    ''' One settlement inside ConsultaEstadoLiquidaciones.Liquidaciones. It carries its own
    ''' Autorizado and RazonSocial, separate from the response-level values, and nests the status,
    ''' the contribution accounts and the receipts. Each nested object is Nothing when its element
    ''' is missing.
    ''' </summary>
    Private autorizadoField As String

    ''' <summary>
    ''' Ccc and CccConcertado both use CtaCot3, so each contribution account is split into Regimen,
    ''' Provincia and Numero parts rather than stored as one string. Putting the account back
    ''' together is up to the caller.
    ''' </summary>
    Private cccField As CtaCot3

    Private razonSocialField As String

    Private cccConcertadoField As CtaCot3

    Private periodoDesdeField As Periodo2

    Private periodoHastaField As Periodo2

    Private tipoField As String

    ''' <summary>
    ''' Despite its name, FechaControl is a Periodo2, so it holds only Mes and Anho and has no day.
    ''' The matching member in Liquidacion3 is named PeriodoControl.
    ''' </summary>
    Private fechaControlField As Periodo2

    Private numeroLiquidacionField As String

    ''' <summary>
    ''' The property that exposes this field has the same name as its type, Estado. Inside this
    ''' class, the bare name Estado therefore refers to the property, and the type has to be
    ''' qualified (siltra.Estado) wherever the two would be confused.
    ''' </summary>
    Private estadoField As Estado

    Private numTraCalculadosField As String

    Private numTraNoCalculadosField As String

    ''' <summary>
    ''' Importe and the two worker counts are strings, so XmlSerializer does no numeric or
    ''' culture-based conversion on them. Callers must pick a parsing rule before doing any
    ''' arithmetic, for example before adding NumTraCalculados to NumTraNoCalculados.
    ''' </summary>
    Private importeField As String

    ''' <summary>
    ''' Receipts of this settlement. Nothing means the Recibos wrapper element was absent.
    ''' </summary>
    Private recibosField() As Recibo

    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set
            Me.autorizadoField = value
        End Set
    End Property

    Public Property Ccc() As CtaCot3
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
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

    Public Property CccConcertado() As CtaCot3
        Get
            Return Me.cccConcertadoField
        End Get
        Set
            Me.cccConcertadoField = value
        End Set
    End Property

    Public Property PeriodoDesde() As Periodo2
        Get
            Return Me.periodoDesdeField
        End Get
        Set
            Me.periodoDesdeField = value
        End Set
    End Property

    Public Property PeriodoHasta() As Periodo2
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

    Public Property FechaControl() As Periodo2
        Get
            Return Me.fechaControlField
        End Get
        Set
            Me.fechaControlField = value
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

    Public Property Estado() As Estado
        Get
            Return Me.estadoField
        End Get
        Set
            Me.estadoField = value
        End Set
    End Property

    Public Property NumTraCalculados() As String
        Get
            Return Me.numTraCalculadosField
        End Get
        Set
            Me.numTraCalculadosField = value
        End Set
    End Property

    Public Property NumTraNoCalculados() As String
        Get
            Return Me.numTraNoCalculadosField
        End Get
        Set
            Me.numTraNoCalculadosField = value
        End Set
    End Property

    Public Property Importe() As String
        Get
            Return Me.importeField
        End Get
        Set
            Me.importeField = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps the receipts as &lt;Recibos&gt;&lt;Recibo/&gt;…&lt;/Recibos&gt;, in the same way
    ''' Liquidaciones wraps settlements. Nothing entries in the array are left out of the output.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Recibo", IsNullable:=False)> _
    Public Property Recibos() As Recibo()
        Get
            Return Me.recibosField
        End Get
        Set
            Me.recibosField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute("Ccc", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class CtaCot3

    ''' <summary>
    ''' CtaCot3 is the V120 settlement-status binding of the XML type CtaCot. CtaCot4 has the same
    ''' three parts but belongs to the rectified-workers namespace, so the two cannot be exchanged.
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class Estado

    ''' <summary>
    ''' A code and its description for a settlement's status. Both are strings, so any matching on
    ''' CodigoE is a plain text comparison and is case-sensitive unless the caller chooses
    ''' otherwise.
    ''' </summary>
    Private codigoEField As String

    Private descripcionEField As String

    Public Property CodigoE() As String
        Get
            Return Me.codigoEField
        End Get
        Set
            Me.codigoEField = value
        End Set
    End Property

    Public Property DescripcionE() As String
        Get
            Return Me.descripcionEField
        End Get
        Set
            Me.descripcionEField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class Recibo

    ''' <summary>
    ''' One receipt of a settlement. It holds its type, its payment mode, one payment-detail object
    ''' in Item, and its own amount and generation date and time. FechaGeneracionRecibo reuses
    ''' Fecha3, so it splits the date the same way as the response's FechaGeneracion.
    ''' </summary>
    Private tipoReciboField As TipoRecibo

    Private modalidadPagoField As ModalidadPago

    ''' <summary>
    ''' Declared as Object because the element can be one of two types. The two XmlElementAttribute
    ''' entries on Item decide which type it holds.
    ''' </summary>
    Private itemField As Object

    Private importeReciboField As String

    Private fechaGeneracionReciboField As Fecha3

    Private horaGeneracionReciboField As String

    Public Property TipoRecibo() As TipoRecibo
        Get
            Return Me.tipoReciboField
        End Get
        Set
            Me.tipoReciboField = value
        End Set
    End Property

    Public Property ModalidadPago() As ModalidadPago
        Get
            Return Me.modalidadPagoField
        End Get
        Set
            Me.modalidadPagoField = value
        End Set
    End Property

    ''' <summary>
    ''' The two attributes form a choice. On reading, a CabeceraPagoElectronico element gives a
    ''' CabeceraPagoElectronico instance and a DatosBancarios element gives a DatosBancarios1
    ''' instance. On writing, the runtime type of Item picks the element name, and any other type
    ''' makes serialization throw an InvalidOperationException. Callers must test the type with
    ''' TypeOf before casting, and should expect Nothing when neither element is present.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CabeceraPagoElectronico", GetType(CabeceraPagoElectronico)), _
     System.Xml.Serialization.XmlElementAttribute("DatosBancarios", GetType(DatosBancarios1))> _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property

    Public Property ImporteRecibo() As String
        Get
            Return Me.importeReciboField
        End Get
        Set
            Me.importeReciboField = value
        End Set
    End Property

    ''' <summary>
    ''' Same date layout as the response-level FechaGeneracion, and HoraGeneracionRecibo likewise
    ''' stays as unparsed text.
    ''' </summary>
    Public Property FechaGeneracionRecibo() As Fecha3
        Get
            Return Me.fechaGeneracionReciboField
        End Get
        Set
            Me.fechaGeneracionReciboField = value
        End Set
    End Property

    Public Property HoraGeneracionRecibo() As String
        Get
            Return Me.horaGeneracionReciboField
        End Get
        Set
            Me.horaGeneracionReciboField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class TipoRecibo

    ''' <summary>
    ''' A receipt type given as a code with its name. Both are kept as received.
    ''' </summary>
    Private codigoReciboField As String

    Private denominacionReciboField As String

    Public Property CodigoRecibo() As String
        Get
            Return Me.codigoReciboField
        End Get
        Set
            Me.codigoReciboField = value
        End Set
    End Property

    Public Property DenominacionRecibo() As String
        Get
            Return Me.denominacionReciboField
        End Get
        Set
            Me.denominacionReciboField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class ModalidadPago

    ''' <summary>
    ''' A payment mode given as a code with its description. Both are kept as text.
    ''' </summary>
    Private codigoMPField As String

    Private descripcionMPField As String

    Public Property CodigoMP() As String
        Get
            Return Me.codigoMPField
        End Get
        Set
            Me.codigoMPField = value
        End Set
    End Property

    Public Property DescripcionMP() As String
        Get
            Return Me.descripcionMPField
        End Get
        Set
            Me.descripcionMPField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class CabeceraPagoElectronico

    ''' <summary>
    ''' One of the two possible contents of Recibo.Item. It groups a period range with issuer,
    ''' reference, identification and amount strings. ImportePE is a separate string from
    ''' Recibo.ImporteRecibo, and nothing here checks that the two agree.
    ''' </summary>
    Private periodoPEField As PeriodoPE

    Private emisoraPEField As String

    Private numeroReferenciaPEField As String

    Private identificacionPEField As String

    Private importePEField As String

    Public Property PeriodoPE() As PeriodoPE
        Get
            Return Me.periodoPEField
        End Get
        Set
            Me.periodoPEField = value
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class PeriodoPE

    ''' <summary>
    ''' A from/to range built from two Periodo2 values. Nothing here checks that PeriodoDesde comes
    ''' before PeriodoHasta, and either end may be Nothing if its element is missing.
    ''' </summary>
    Private periodoDesdeField As Periodo2

    Private periodoHastaField As Periodo2

    Public Property PeriodoDesde() As Periodo2
        Get
            Return Me.periodoDesdeField
        End Get
        Set
            Me.periodoDesdeField = value
        End Set
    End Property

    Public Property PeriodoHasta() As Periodo2
        Get
            Return Me.periodoHastaField
        End Get
        Set
            Me.periodoHastaField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute("DatosBancarios", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class DatosBancarios1

    ''' <summary>
    ''' The other possible content of Recibo.Item. Its root and element name DatosBancarios map to
    ''' the class DatosBancarios1. IBAN is kept as received, with no check on its format or check
    ''' digits.
    ''' </summary>
    Private iBANField As String

    Private titularField As Titular1

    Public Property IBAN() As String
        Get
            Return Me.iBANField
        End Get
        Set
            Me.iBANField = value
        End Set
    End Property

    Public Property Titular As Titular1
        Get
            Return Me.titularField
        End Get
        Set
            Me.titularField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute("Titular", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class Titular1

    ''' <summary>
    ''' The account holder, given as an identifier (Ipf1) and a name. This binding is used only by
    ''' the V120 settlement-status schema.
    ''' </summary>
    Private ipfTitularField As Ipf1

    Private nombreTitularField As String

    Public Property IpfTitular As Ipf1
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Ipf", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute("IpfTitular", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class Ipf1

    ''' <summary>
    ''' Ipf1 maps to the XML type Ipf in the V120 namespace, alongside the V100 Ipf class declared
    ''' above. Both tipo and número stay as unvalidated text.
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class Liquidaciones

    ''' <summary>
    ''' When a Liquidaciones instance is serialized as the root, it writes a Liquidaciones element
    ''' with one Liquidacion child per array entry. That is the same XML shape the
    ''' ConsultaEstadoLiquidaciones.Liquidaciones property produces from a bare Liquidacion2 array.
    ''' </summary>
    Private liquidacionField() As Liquidacion2

    ''' <summary>
    ''' XmlElementAttribute on an array writes the items directly as repeated Liquidacion children
    ''' with no extra wrapper, because the class element itself is the wrapper. Unlike
    ''' XmlArrayItemAttribute with IsNullable:=False, this attribute does not state how Nothing
    ''' entries are handled.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Liquidacion")> _
    Public Property Liquidacion() As Liquidacion2()
        Get
            Return Me.liquidacionField
        End Get
        Set
            Me.liquidacionField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaEstadoLiquidaciones", IsNullable:=False)> _
Partial Public Class Recibos

    ''' <summary>
    ''' Holds the same flat Recibo list as Liquidacion2.Recibos, with the class element acting as
    ''' the wrapper. The property is named Recibo but holds an array of Recibo objects.
    ''' </summary>
    Private reciboField() As Recibo

    <System.Xml.Serialization.XmlElementAttribute("Recibo")> _
    Public Property Recibo As Recibo()
        Get
            Return Me.reciboField
        End Get
        Set
            Me.reciboField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)> _
Partial Public Class ConsultaTrabajadoresRectificados

    ''' <summary>
    ''' Root object of a rectified-workers response, bound to its own V120 namespace. Unlike the
    ''' settlement-status response, it holds a single settlement rather than an array, and it ends
    ''' with a footer text. Its date uses Fecha4, so these dates cannot be assigned to or from the
    ''' Fecha3 objects of the other response.
    ''' </summary>
    Private autorizadoField As String

    Private referenciaExternaField As String

    Private fechaGeneracionField As Fecha4

    Private horaGeneracionField As String

    ''' <summary>
    ''' A single Liquidacion3, not an array. A document with more than one Liquidacion element would
    ''' not map onto this shape.
    ''' </summary>
    Private liquidacionField As Liquidacion3

    Private textoPieInformeField As String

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

    Public Property FechaGeneracion() As Fecha4
        Get
            Return Me.fechaGeneracionField
        End Get
        Set
            Me.fechaGeneracionField = value
        End Set
    End Property

    Public Property HoraGeneracion() As String
        Get
            Return Me.horaGeneracionField
        End Get
        Set
            Me.horaGeneracionField = value
        End Set
    End Property

    Public Property Liquidacion As Liquidacion3
        Get
            Return Me.liquidacionField
        End Get
        Set
            Me.liquidacionField = value
        End Set
    End Property

    Public Property TextoPieInforme() As String
        Get
            Return Me.textoPieInformeField
        End Get
        Set
            Me.textoPieInformeField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"), _
 System.Xml.Serialization.XmlRootAttribute("FechaGeneracion", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)> _
Partial Public Class Fecha4

    ''' <summary>
    ''' Fecha4 is the rectified-workers binding of the XML type Fecha. It uses Mes4, the same month
    ''' type as Periodo3, and its day and year stay as text.
    ''' </summary>
    Private diaField As String

    Private mesField As Mes4

    Private anhoField As String

    Public Property Dia() As String
        Get
            Return Me.diaField
        End Get
        Set
            Me.diaField = value
        End Set
    End Property

    Public Property Mes() As Mes4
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"), _
 System.Xml.Serialization.XmlRootAttribute("Liquidacion", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)> _
Partial Public Class Liquidacion3

    ''' <summary>
    ''' The settlement being rectified. It holds its accounts and periods, the previous and latest
    ''' rectification summaries, and arrays of notices and workers. Every member is Nothing when its
    ''' element is missing.
    ''' </summary>
    Private cccField As CtaCot4

    Private cccConcertadoField As CtaCot4

    Private periodoDesdeField As Periodo3

    Private periodoHastaField As Periodo3

    Private tipoField As String

    Private periodoControlField As Periodo3

    Private numeroLiquidacionField As String

    Private razonSocialField As String

    ''' <summary>
    ''' Ant and Ult share the RectificacionNRL type, so the two summaries can be compared field by
    ''' field. Because every field is a string, comparing them numerically means parsing them first.
    ''' </summary>
    Private rectificacionNRLAntField As RectificacionNRL

    Private rectificacionNRLUltField As RectificacionNRL

    ''' <summary>
    ''' Notices and workers are separate arrays. Each one is Nothing when its wrapper element is
    ''' absent and empty when the wrapper is present with no children.
    ''' </summary>
    Private avisosField() As Aviso1

    Private trabajadoresField() As Trabajador2

    Public Property Ccc() As CtaCot4
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
        End Set
    End Property

    Public Property CccConcertado() As CtaCot4
        Get
            Return Me.cccConcertadoField
        End Get
        Set
            Me.cccConcertadoField = value
        End Set
    End Property

    Public Property PeriodoDesde() As Periodo3
        Get
            Return Me.periodoDesdeField
        End Get
        Set
            Me.periodoDesdeField = value
        End Set
    End Property

    Public Property PeriodoHasta() As Periodo3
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

    Public Property PeriodoControl() As Periodo3
        Get
            Return Me.periodoControlField
        End Get
        Set
            Me.periodoControlField = value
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

    Public Property RazonSocial() As String
        Get
            Return Me.razonSocialField
        End Get
        Set
            Me.razonSocialField = value
        End Set
    End Property

    Public Property RectificacionNRLAnt() As RectificacionNRL
        Get
            Return Me.rectificacionNRLAntField
        End Get
        Set
            Me.rectificacionNRLAntField = value
        End Set
    End Property

    Public Property RectificacionNRLUlt() As RectificacionNRL
        Get
            Return Me.rectificacionNRLUltField
        End Get
        Set
            Me.rectificacionNRLUltField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as an Avisos wrapper holding Aviso children, with Nothing entries skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Aviso", IsNullable:=False)> _
    Public Property Avisos() As Aviso1()
        Get
            Return Me.avisosField
        End Get
        Set
            Me.avisosField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as a Trabajadores wrapper holding Trabajador children, with Nothing entries skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Trabajador", IsNullable:=False)> _
    Public Property Trabajadores() As Trabajador2()
        Get
            Return Me.trabajadoresField
        End Get
        Set
            Me.trabajadoresField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"), _
 System.Xml.Serialization.XmlRootAttribute("Ccc", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)> _
Partial Public Class CtaCot4

    ''' <summary>
    ''' The rectified-workers counterpart of CtaCot3, with the account again split into three text
    ''' parts.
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"), _
 System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)> _
Partial Public Class Periodo3

    ''' <summary>
    ''' Periodo3 maps to the XML type Periodo in the rectified-workers namespace. It serves
    ''' PeriodoDesde, PeriodoHasta and PeriodoControl, and the root name PeriodoDesde matters only
    ''' when it is serialized alone.
    ''' </summary>
    Private mesField As Mes4

    Private anhoField As String

    Public Property Mes() As Mes4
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"), _
 System.Xml.Serialization.XmlRootAttribute("RectificacionNRLAnt", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)> _
Partial Public Class RectificacionNRL

    ''' <summary>
    ''' A named (not anonymous) XML type, RectificacionNRL. Its number, total amount and worker
    ''' count are all kept as strings, so no conversion or validation happens during
    ''' deserialization.
    ''' </summary>
    Private numeroNRLField As String

    Private importeTotalNRLField As String

    Private numeroTrabajadoresNRLField As String

    Public Property NumeroNRL() As String
        Get
            Return Me.numeroNRLField
        End Get
        Set
            Me.numeroNRLField = value
        End Set
    End Property

    Public Property ImporteTotalNRL() As String
        Get
            Return Me.importeTotalNRLField
        End Get
        Set
            Me.importeTotalNRLField = value
        End Set
    End Property

    Public Property NumeroTrabajadoresNRL() As String
        Get
            Return Me.numeroTrabajadoresNRLField
        End Get
        Set
            Me.numeroTrabajadoresNRLField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados"), _
 System.Xml.Serialization.XmlRootAttribute("Aviso", Namespace:="http://www.seg-social.es/creta/esquemas/V120/ConsultaTrabajadoresRectificados", IsNullable:=False)> _
Partial Public Class Aviso1

    ''' <summary>
    ''' One notice attached to a rectified settlement, given as a code and a description text. Both
    ''' are kept exactly as received.
    ''' </summary>
    Private codigoAvisoField As String

    Private descripcionField As String

    Public Property CodigoAviso() As String
        Get
            Return Me.codigoAvisoField
        End Get
        Set
            Me.codigoAvisoField = value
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
End Namespace
