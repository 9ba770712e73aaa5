' Maps two XML vocabularies, one in the SolicitudTrabajadoresTramos namespace and one in the
' TrabajadoresTramos namespace, onto plain classes that System.Xml.Serialization.XmlSerializer
' reads and writes. Each class only holds state: a private field per element, exposed through a
' property with no logic, so none of them checks or converts a value. Element names, namespaces,
' array wrapping and the choice between alternative elements come from the attributes, not from
' the class names. Renaming a class therefore leaves the XML unchanged, while editing an attribute
' changes it. Nesting runs from TrabajadoresTramos through Liquidacion12, LiquidacionMes3,
' Trabajador5 and Tramo4 down to InformacionAfiliacion2 and DatoSolicitado.
Option Strict Off
Option Explicit On

Namespace siltra
    ''' <summary>
    ''' Maps the schema type named Periodo in the SolicitudTrabajadoresTramos namespace. Periodo14
    ''' carries the same type name, and the differing namespaces let both exist side by side.
    ''' XmlRoot applies only when an instance is the document root, where it is written as
    ''' PeriodoDesde. Serializable lets runtime formatters copy the private fields, and
    ''' DebuggerStepThrough makes the debugger step over these accessors, as on every class below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos", IsNullable:=false)>  _
    Public Class Periodo13

        ''' <summary>
        ''' Mes13 is the month type of this namespace, while the TrabajadoresTramos classes use
        ''' Mes14, so a Periodo13 cannot stand in for a Periodo14 or the reverse.
        ''' </summary>
        Private mesField As Mes13

        ''' <summary>
        ''' Kept as text, so XmlSerializer copies the element content verbatim: leading zeros
        ''' survive, and nothing checks that the value is numeric or in range.
        ''' </summary>
        Private anhoField As String

        Public Property Mes() As Mes13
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
    ''' Holds one month entry of the SolicitudTrabajadoresTramos vocabulary: the month it refers to
    ''' and the workers listed for it. AnonymousType True marks the type as nameless in the schema,
    ''' so its shape is defined only where it is used; as a root it is written as LiquidacionMes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("LiquidacionMes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos", IsNullable:=False)>  _
    Public Class LiquidacionMes2

        ''' <summary>
        ''' Typed as the separate MesLiquidativo class rather than Periodo13, although both carry
        ''' the same Mes and Anho pair. The element name MesLiquidativo comes from the property
        ''' name.
        ''' </summary>
        Private mesLiquidativoField As MesLiquidativo

        Private trabajadoresField() As Trabajador4

        Public Property MesLiquidativo() As MesLiquidativo
            Get
                Return Me.mesLiquidativoField
            End Get
            Set
                Me.mesLiquidativoField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlArrayItem wraps the array, so a two-worker array is written as one Trabajadores
        ''' element holding two Trabajador elements. A null array omits the wrapper and an empty
        ''' array writes an empty wrapper. IsNullable False skips null entries instead of writing
        ''' them with xsi:nil. Reading a document with no wrapper leaves the property Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Trabajador", IsNullable:=False)>  _
        Public Property Trabajadores() As Trabajador4()
            Get
                Return Me.trabajadoresField
            End Get
            Set
                Me.trabajadoresField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Carries the month reference used by LiquidacionMes2. XmlRoot gives no element name, so as a
    ''' document root it is written under its class name, MesLiquidativo.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos", IsNullable:=False)>  _
    Public Class MesLiquidativo

        ''' <summary>
        ''' Uses the same Mes13 type as Periodo13, so month values can be copied field by field
        ''' between the two classes.
        ''' </summary>
        Private mesField As Mes13

        Private anhoField As String

        Public Property Mes() As Mes13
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
    ''' Identifies a worker in the SolicitudTrabajadoresTramos vocabulary by the Naf text alone.
    ''' Trabajador5 is the fuller worker of the other namespace, and the two types are unrelated.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Trabajador", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos", IsNullable:=False)>  _
    Public Class Trabajador4

        ''' <summary>
        ''' Written as a Naf element only when not Nothing; an empty string still produces an empty
        ''' element.
        ''' </summary>
        Private nafField As String

        Public Property Naf() As String
            Get
                Return Me.nafField
            End Get
            Set
                Me.nafField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Models the Trabajadores wrapper as its own element for when it is a document root. Inside
    ''' LiquidacionMes2 the same wrapper comes from the XmlArrayItem array instead, so the two
    ''' shapes stay alike only while both places are edited together.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Trabajadores", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/SolicitudTrabajadoresTramos", IsNullable:=False)>  _
    Public Class Trabajadores4

        Private trabajadorField() As Trabajador4

        ''' <summary>
        ''' XmlElement on an array writes each worker directly under Trabajadores with no further
        ''' wrapper. A null or empty array writes no Trabajador elements at all.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Trabajador")>  _
        Public Property Trabajador() As Trabajador4()
            Get
                Return Me.trabajadorField
            End Get
            Set
                Me.trabajadorField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Top-level element of the TrabajadoresTramos vocabulary, written under its class name because
    ''' XmlRoot names no element. It carries two text values and a single Liquidacion12, which holds
    ''' everything else, so one instance maps at most one Liquidacion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class TrabajadoresTramos

        ''' <summary>
        ''' Autorizado and ReferenciaExterna are plain text. XmlSerializer writes members in their
        ''' declaration order, so both precede Liquidacion, and moving properties changes the
        ''' element order in the output.
        ''' </summary>
        Private autorizadoField As String

        Private referenciaExternaField As String

        ''' <summary>
        ''' Left Nothing, the Liquidacion element and everything beneath it is omitted.
        ''' </summary>
        Private liquidacionField As Liquidacion12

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

        Public Property Liquidacion() As Liquidacion12
            Get
                Return Me.liquidacionField
            End Get
            Set
                Me.liquidacionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the contents of Liquidacion: two CtaCot15 values, three Periodo14 values, Tipo, the
    ''' collection time, summary data items and the per-month blocks. Its two lists use different
    ''' styles, wrapped DatosLiquidacion and unwrapped LiquidacionMes, so the XML shape of each list
    ''' follows its attribute, not its type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class Liquidacion12

        ''' <summary>
        ''' Ccc and CccConcertado share the CtaCot15 shape. Their element names come from the
        ''' property names, and the Ccc root name on CtaCot15 applies only when an instance is a
        ''' root.
        ''' </summary>
        Private cccField As CtaCot15

        Private cccConcertadoField As CtaCot15

        ''' <summary>
        ''' PeriodoDesde, PeriodoHasta and FechaControl all use Periodo14, so each is a Mes and Anho
        ''' pair. Nothing compares the two bounds, so a start later than the end passes through
        ''' unchanged.
        ''' </summary>
        Private periodoDesdeField As Periodo14

        Private periodoHastaField As Periodo14

        ''' <summary>
        ''' Free text; no set of allowed values is enforced here.
        ''' </summary>
        Private tipoField As String

        Private fechaControlField As Periodo14

        ''' <summary>
        ''' Holds nested FechaRecaudacion and HoraRecaudacion elements; left Nothing, the whole
        ''' group is omitted.
        ''' </summary>
        Private fechaHoraRecaudacionField As FechaHoraRecaudacion4

        Private datosLiquidacionField() As DatoSolicitado

        Private liquidacionMesField() As LiquidacionMes3

        Public Property Ccc() As CtaCot15
            Get
                Return Me.cccField
            End Get
            Set
                Me.cccField = value
            End Set
        End Property

        Public Property CccConcertado() As CtaCot15
            Get
                Return Me.cccConcertadoField
            End Get
            Set
                Me.cccConcertadoField = value
            End Set
        End Property

        Public Property PeriodoDesde() As Periodo14
            Get
                Return Me.periodoDesdeField
            End Get
            Set
                Me.periodoDesdeField = value
            End Set
        End Property

        Public Property PeriodoHasta() As Periodo14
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

        Public Property FechaControl() As Periodo14
            Get
                Return Me.fechaControlField
            End Get
            Set
                Me.fechaControlField = value
            End Set
        End Property

        Public Property FechaHoraRecaudacion() As FechaHoraRecaudacion4
            Get
                Return Me.fechaHoraRecaudacionField
            End Get
            Set
                Me.fechaHoraRecaudacionField = value
            End Set
        End Property

        ''' <summary>
        ''' Wrapped list: three items become one DatosLiquidacion element with three DatoSolicitado
        ''' children. Null omits the wrapper, an empty array writes it empty, and null entries are
        ''' skipped.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("DatoSolicitado", IsNullable:=False)>  _
        Public Property DatosLiquidacion() As DatoSolicitado()
            Get
                Return Me.datosLiquidacionField
            End Get
            Set
                Me.datosLiquidacionField = value
            End Set
        End Property

        ''' <summary>
        ''' Unwrapped list: two LiquidacionMes3 entries become two sibling LiquidacionMes elements
        ''' directly inside Liquidacion, with no container element, in array order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("LiquidacionMes")>  _
        Public Property LiquidacionMes() As LiquidacionMes3()
            Get
                Return Me.liquidacionMesField
            End Get
            Set
                Me.liquidacionMesField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Maps the schema type CtaCot of the TrabajadoresTramos namespace as three text parts; as a
    ''' root it is written as Ccc.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class CtaCot15

        ''' <summary>
        ''' Regimen, Provincia and Numero stay separate text elements, written in this order and
        ''' never joined here. Leading zeros are kept because nothing parses them.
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
    ''' Month and year pair of the TrabajadoresTramos namespace, sharing the schema type name
    ''' Periodo with Periodo13. Liquidacion12 and LiquidacionMes3 reuse it under PeriodoDesde,
    ''' PeriodoHasta, FechaControl and MesLiquidativo. The PeriodoDesde root name applies only when
    ''' it is the root.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class Periodo14

        ''' <summary>
        ''' Fecha10 uses the same Mes14 type, so a month can be copied from a Fecha10 into a
        ''' Periodo14 directly.
        ''' </summary>
        Private mesField As Mes14

        Private anhoField As String

        Public Property Mes() As Mes14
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
    ''' Groups a collection date and a time. The date is a full Fecha10 while the time stays text,
    ''' so no combined DateTime is built and no time zone is applied.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("FechaHoraRecaudacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class FechaHoraRecaudacion4

        Private fechaRecaudacionField As Fecha10

        ''' <summary>
        ''' Copied as text; its format is not checked here.
        ''' </summary>
        Private horaRecaudacionField As String

        Public Property FechaRecaudacion() As Fecha10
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
    ''' Keeps day, month and year as separate parts under schema type Fecha, used for
    ''' FechaRecaudacion and for both Tramo4 bounds. Nothing checks that the parts form a real
    ''' calendar day, so impossible combinations serialize without error.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("FechaRecaudacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class Fecha10

        ''' <summary>
        ''' Text like Anho, so padding such as a leading zero is kept exactly as given.
        ''' </summary>
        Private diaField As String

        Private mesField As Mes14

        Private anhoField As String

        Public Property Dia() As String
            Get
                Return Me.diaField
            End Get
            Set
                Me.diaField = value
            End Set
        End Property

        Public Property Mes() As Mes14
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
    ''' One requested data item: its kind, a code, an obligation indicator and a value. It is the
    ''' item type of the DatosLiquidacion, DatosMes and DatosTramo lists and of their standalone
    ''' wrapper classes. As a root it is written under its class name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class DatoSolicitado

        Private tipoDatoField As TipoDato2

        Private codigoField As String

        Private indicadorObligatoriedadField As IndicadorObligatoriedad

        ''' <summary>
        ''' Text whatever TipoDato holds, so numbers inside it are neither parsed nor formatted
        ''' here.
        ''' </summary>
        Private valorField As String

        Public Property TipoDato() As TipoDato2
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

        Public Property IndicadorObligatoriedad() As IndicadorObligatoriedad
            Get
                Return Me.indicadorObligatoriedadField
            End Get
            Set
                Me.indicadorObligatoriedadField = value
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
    End Class

    ''' <summary>
    ''' One month block under Liquidacion in the TrabajadoresTramos namespace: the month,
    ''' month-level data items, and the workers for that month.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("LiquidacionMes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class LiquidacionMes3

        ''' <summary>
        ''' Unlike LiquidacionMes2, whose month is the MesLiquidativo class, this month uses
        ''' Periodo14, so the two LiquidacionMes classes cannot share month objects.
        ''' </summary>
        Private mesLiquidativoField As Periodo14

        Private datosMesField() As DatoSolicitado

        Private trabajadoresField() As Trabajador5

        Public Property MesLiquidativo() As Periodo14
            Get
                Return Me.mesLiquidativoField
            End Get
            Set
                Me.mesLiquidativoField = value
            End Set
        End Property

        ''' <summary>
        ''' Wrapped as DatosMes with DatoSolicitado children; the same null and empty rules as
        ''' DatosLiquidacion apply.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("DatoSolicitado", IsNullable:=False)>  _
        Public Property DatosMes() As DatoSolicitado()
            Get
                Return Me.datosMesField
            End Get
            Set
                Me.datosMesField = value
            End Set
        End Property

        ''' <summary>
        ''' Wrapped as Trabajadores with Trabajador children of type Trabajador5. This Trabajador
        ''' shares its element name with Trabajador4, but the two sit in different namespaces.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Trabajador", IsNullable:=False)>  _
        Public Property Trabajadores() As Trabajador5()
            Get
                Return Me.trabajadoresField
            End Get
            Set
                Me.trabajadoresField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A worker within one month: Naf, an Ipf identifier, Caf and a list of Tramo4 entries. Its
    ''' Trabajador root name matches Trabajador4, and only the namespace tells the two apart when
    ''' reading a root element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Trabajador", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class Trabajador5

        Private nafField As String

        ''' <summary>
        ''' A nested element holding TipoIpf and NumeroIpf, not a single text value.
        ''' </summary>
        Private ipfField As TIpf1

        Private cafField As String

        Private tramosField() As Tramo4

        Public Property Naf() As String
            Get
                Return Me.nafField
            End Get
            Set
                Me.nafField = value
            End Set
        End Property

        Public Property Ipf() As TIpf1
            Get
                Return Me.ipfField
            End Get
            Set
                Me.ipfField = value
            End Set
        End Property

        Public Property Caf() As String
            Get
                Return Me.cafField
            End Get
            Set
                Me.cafField = value
            End Set
        End Property

        ''' <summary>
        ''' Wrapped: a worker with two Tramo4 entries is written as Tramos holding two Tramo
        ''' elements, in array order. Null omits Tramos, and an empty array writes it empty.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Tramo", IsNullable:=False)>  _
        Public Property Tramos() As Tramo4()
            Get
                Return Me.tramosField
            End Get
            Set
                Me.tramosField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Maps schema type TIpf as two text parts, with root name Ipf. The parts stay separate, so
    ''' TipoIpf and NumeroIpf can be read independently.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="TIpf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Ipf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class TIpf1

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
    ''' One Tramo: a FechaDesde and FechaHasta bound, a DiasCotizados value, an
    ''' InformacionAfiliacion block and data items. The bounds are two independent Fecha10 objects,
    ''' and nothing checks their order or that DiasCotizados fits the span between them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Tramo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class Tramo4

        Private fechaDesdeField As Fecha10

        Private fechaHastaField As Fecha10

        ''' <summary>
        ''' A count held as text: a value of 30 arrives and leaves as the string 30, with no
        ''' arithmetic possible until it is parsed.
        ''' </summary>
        Private diasCotizadosField As String

        Private informacionAfiliacionField As InformacionAfiliacion2

        Private datosTramoField() As DatoSolicitado

        Public Property FechaDesde() As Fecha10
            Get
                Return Me.fechaDesdeField
            End Get
            Set
                Me.fechaDesdeField = value
            End Set
        End Property

        Public Property FechaHasta() As Fecha10
            Get
                Return Me.fechaHastaField
            End Get
            Set
                Me.fechaHastaField = value
            End Set
        End Property

        Public Property DiasCotizados() As String
            Get
                Return Me.diasCotizadosField
            End Get
            Set
                Me.diasCotizadosField = value
            End Set
        End Property

        Public Property InformacionAfiliacion() As InformacionAfiliacion2
            Get
                Return Me.informacionAfiliacionField
            End Get
            Set
                Me.informacionAfiliacionField = value
            End Set
        End Property

        ''' <summary>
        ''' Wrapped as DatosTramo with DatoSolicitado children. Null omits it, and an empty array
        ''' writes an empty DatosTramo.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("DatoSolicitado", IsNullable:=False)>  _
        Public Property DatosTramo() As DatoSolicitado()
            Get
                Return Me.datosTramoField
            End Get
            Set
                Me.datosTramoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The InformacionAfiliacion block of a Tramo: mostly text values, one either-or element pair,
    ''' one optional indicator and a Peculiaridades list. Each text member is omitted when Nothing,
    ''' so only the values that were set appear in the output, in declaration order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("InformacionAfiliacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class InformacionAfiliacion2

        ''' <summary>
        ''' The text fields from GrupoCotizacion through ModalidadPesca are copied verbatim.
        ''' CoeficienteTiempoParcial in particular is not parsed, so its decimal separator is
        ''' whatever the text carries.
        ''' </summary>
        Private grupoCotizacionField As String

        Private tipoContratoField As String

        Private coeficienteTiempoParcialField As String

        Private cNAEField As String

        Private modalidadPescaField As String

        Private itemField As String

        Private itemElementNameField As ItemChoiceType2

        Private tRLField As String

        Private colectivoEspecialField As String

        Private catProfesionalField As String

        Private numJornadasRealesField As String

        Private modalidadCotizSEAField As String

        Private causaBaseAdicionalField As String

        ''' <summary>
        ''' Both BaseMensual values are kept as text, so no rounding or culture formatting is
        ''' applied in either direction.
        ''' </summary>
        Private baseMensualDIBACCField As String

        Private baseMensualDIBAATEPField As String

        ''' <summary>
        ''' IndicadorDeActividad has a Specified companion. XmlSerializer writes it only when
        ''' IndicadorDeActividadSpecified is True, and sets that flag True when it reads the
        ''' element. Assigning IndicadorDeActividad alone therefore produces no output.
        ''' </summary>
        Private indicadorDeActividadField As IndicadorDeActividad2

        Private indicadorDeActividadFieldSpecified As Boolean

        Private peculiaridadesField() As Peculiaridad2

        Public Property GrupoCotizacion() As String
            Get
                Return Me.grupoCotizacionField
            End Get
            Set
                Me.grupoCotizacionField = value
            End Set
        End Property

        Public Property TipoContrato() As String
            Get
                Return Me.tipoContratoField
            End Get
            Set
                Me.tipoContratoField = value
            End Set
        End Property

        Public Property CoeficienteTiempoParcial() As String
            Get
                Return Me.coeficienteTiempoParcialField
            End Get
            Set
                Me.coeficienteTiempoParcialField = value
            End Set
        End Property

        Public Property CNAE() As String
            Get
                Return Me.cNAEField
            End Get
            Set
                Me.cNAEField = value
            End Set
        End Property

        Public Property ModalidadPesca() As String
            Get
                Return Me.modalidadPescaField
            End Get
            Set
                Me.modalidadPescaField = value
            End Set
        End Property

        ''' <summary>
        ''' Item is written as either an Epigrafe or an Ocupacion element, never both, because
        ''' XmlChoiceIdentifier makes XmlSerializer take the element name from ItemElementName.
        ''' Setting Item without ItemElementName writes it under whichever name the enum's default
        ''' value maps to. On reading, whichever of the two appears fills Item and sets
        ''' ItemElementName to match.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Epigrafe", GetType(String)),  _
         System.Xml.Serialization.XmlElementAttribute("Ocupacion", GetType(String)),  _
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>  _
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this selector out of the XML. It only tells XmlSerializer which element
        ''' name Item uses, so it has to be set together with Item.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property ItemElementName() As ItemChoiceType2
            Get
                Return Me.itemElementNameField
            End Get
            Set
                Me.itemElementNameField = value
            End Set
        End Property

        Public Property TRL() As String
            Get
                Return Me.tRLField
            End Get
            Set
                Me.tRLField = value
            End Set
        End Property

        Public Property ColectivoEspecial() As String
            Get
                Return Me.colectivoEspecialField
            End Get
            Set
                Me.colectivoEspecialField = value
            End Set
        End Property

        Public Property CatProfesional() As String
            Get
                Return Me.catProfesionalField
            End Get
            Set
                Me.catProfesionalField = value
            End Set
        End Property

        Public Property NumJornadasReales() As String
            Get
                Return Me.numJornadasRealesField
            End Get
            Set
                Me.numJornadasRealesField = value
            End Set
        End Property

        Public Property ModalidadCotizSEA() As String
            Get
                Return Me.modalidadCotizSEAField
            End Get
            Set
                Me.modalidadCotizSEAField = value
            End Set
        End Property

        Public Property CausaBaseAdicional() As String
            Get
                Return Me.causaBaseAdicionalField
            End Get
            Set
                Me.causaBaseAdicionalField = value
            End Set
        End Property

        Public Property BaseMensualDIBACC() As String
            Get
                Return Me.baseMensualDIBACCField
            End Get
            Set
                Me.baseMensualDIBACCField = value
            End Set
        End Property

        Public Property BaseMensualDIBAATEP() As String
            Get
                Return Me.baseMensualDIBAATEPField
            End Get
            Set
                Me.baseMensualDIBAATEPField = value
            End Set
        End Property

        Public Property IndicadorDeActividad() As IndicadorDeActividad2
            Get
                Return Me.indicadorDeActividadField
            End Get
            Set
                Me.indicadorDeActividadField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property IndicadorDeActividadSpecified() As Boolean
            Get
                Return Me.indicadorDeActividadFieldSpecified
            End Get
            Set
                Me.indicadorDeActividadFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Wrapped as Peculiaridades with Peculiaridad children. Null omits the wrapper, an empty
        ''' array writes it empty, and null entries are skipped.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Peculiaridad", IsNullable:=False)>  _
        Public Property Peculiaridades() As Peculiaridad2()
            Get
                Return Me.peculiaridadesField
            End Get
            Set
                Me.peculiaridadesField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One Peculiaridad item: a code plus three text values, all copied verbatim. An item has no
    ''' identity beyond its position in the Peculiaridades array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Peculiaridad", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class Peculiaridad2

        Private codPecField As String

        Private fraccionCuotaField As String

        Private colectIncentivadoField As String

        Private valorPecField As String

        Public Property CodPec() As String
            Get
                Return Me.codPecField
            End Get
            Set
                Me.codPecField = value
            End Set
        End Property

        Public Property FraccionCuota() As String
            Get
                Return Me.fraccionCuotaField
            End Get
            Set
                Me.fraccionCuotaField = value
            End Set
        End Property

        Public Property ColectIncentivado() As String
            Get
                Return Me.colectIncentivadoField
            End Get
            Set
                Me.colectIncentivadoField = value
            End Set
        End Property

        Public Property ValorPec() As String
            Get
                Return Me.valorPecField
            End Get
            Set
                Me.valorPecField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Standalone form of the DatosLiquidacion wrapper for when it is a document root. Inside
    ''' Liquidacion12 the same shape comes from the XmlArrayItem on DatosLiquidacion, so the two
    ''' match only while both are edited together.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("DatosLiquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class DatosLiquidacion5

        Private datoSolicitadoField() As DatoSolicitado

        ''' <summary>
        ''' Each DatoSolicitado is written directly under DatosLiquidacion; a null or empty array
        ''' leaves the wrapper with no children.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DatoSolicitado")>  _
        Public Property DatoSolicitado() As DatoSolicitado()
            Get
                Return Me.datoSolicitadoField
            End Get
            Set
                Me.datoSolicitadoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Standalone form of the DatosMes wrapper for a document root; inside LiquidacionMes3 the same
    ''' shape comes from its DatosMes array property.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("DatosMes", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class DatosMes2

        Private datoSolicitadoField() As DatoSolicitado

        ''' <summary>
        ''' Items are written directly under DatosMes, in array order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DatoSolicitado")>  _
        Public Property DatoSolicitado() As DatoSolicitado()
            Get
                Return Me.datoSolicitadoField
            End Get
            Set
                Me.datoSolicitadoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Standalone Trabajadores wrapper of the TrabajadoresTramos namespace, holding Trabajador5
    ''' items. Trabajadores4 has the same root name in the other namespace, so a reader picks
    ''' between them by namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Trabajadores", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class Trabajadores5

        Private trabajadorField() As Trabajador5

        ''' <summary>
        ''' Each Trabajador5 is written directly under Trabajadores; a null or empty array writes no
        ''' Trabajador elements.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Trabajador")>  _
        Public Property Trabajador() As Trabajador5()
            Get
                Return Me.trabajadorField
            End Get
            Set
                Me.trabajadorField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Standalone Tramos wrapper for a document root; inside Trabajador5 the same shape comes from
    ''' the Tramos array property.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Tramos", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class Tramos4

        Private tramoField() As Tramo4

        ''' <summary>
        ''' Each Tramo4 is written directly under Tramos, in array order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Tramo")>  _
        Public Property Tramo() As Tramo4()
            Get
                Return Me.tramoField
            End Get
            Set
                Me.tramoField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Standalone Peculiaridades wrapper for a document root; inside InformacionAfiliacion2 the
    ''' same shape comes from its Peculiaridades array property.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("Peculiaridades", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class Peculiaridades2

        Private peculiaridadField() As Peculiaridad2

        ''' <summary>
        ''' Each Peculiaridad2 is written directly under Peculiaridades; a null or empty array
        ''' writes no items.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Peculiaridad")>  _
        Public Property Peculiaridad() As Peculiaridad2()
            Get
                Return Me.peculiaridadField
            End Get
            Set
                Me.peculiaridadField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Standalone DatosTramo wrapper for a document root; inside Tramo4 the same shape comes from
    ''' its DatosTramo array property.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos"),  _
     System.Xml.Serialization.XmlRootAttribute("DatosTramo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V110/TrabajadoresTramos", IsNullable:=False)>  _
    Public Class DatosTramo2

        Private datoSolicitadoField() As DatoSolicitado

        ''' <summary>
        ''' Items are written directly under DatosTramo, in array order; a null array writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DatoSolicitado")>  _
        Public Property DatoSolicitado() As DatoSolicitado()
            Get
                Return Me.datoSolicitadoField
            End Get
            Set
                Me.datoSolicitadoField = value
            End Set
        End Property
    End Class

End Namespace
