' Maps two XML documents onto plain classes so XmlSerializer can read and write them: a
' calculation result rooted at Liquidacion1, and a bank-data query rooted at
' ConsultaDatosBancarios. Each class holds read/write properties over private fields, and the
' serializer walks them from the root down. A Liquidacion1 holds account, period and date objects
' plus arrays of warnings, computed figures and workers. Each worker holds time slices, and each
' slice holds its own warnings, figures and affiliation details, while the bank-data side nests
' account entries, assigned bank data and holder the same way. No class validates or converts
' anything: coded and numeric values stay strings, so parsing and checks fall to the callers, and
' the date and account shapes exist twice because the two groups sit in different XML namespaces.
Imports System.Xml.Serialization


Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute("Liquidacion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Liquidacion1
    
    ''' <summary>
    ''' Account object read from the Ccc element. It stays Nothing when the element is absent, and a
    ''' Nothing reference is left out on writing. Elements are written in the order the properties
    ''' are declared, so moving members around changes the produced XML.
    ''' </summary>
    Private cccField As CtaCot1
    
    ''' <summary>
    ''' Same CtaCot1 shape as Ccc, but written as a CccConcertado element. Inside a parent, the
    ''' element name comes from the property name, not from the XmlRoot on the type.
    ''' </summary>
    Private cccConcertadoField As CtaCot1
    
    ''' <summary>
    ''' PeriodoDesde, PeriodoHasta, FechaControl, PeriodoPresentacion and PeriodoIngreso all reuse
    ''' Periodo1. Each is written under its own property name, with a Mes1 month and a text year
    ''' inside.
    ''' </summary>
    Private periodoDesdeField As Periodo1
    
    Private periodoHastaField As Periodo1
    
    ''' <summary>
    ''' Any string is accepted here. Only the receiving schema decides which codes are valid, so an
    ''' invalid value shows up only when the other side rejects the document.
    ''' </summary>
    Private tipoField As String
    
    Private fechaControlField As Periodo1
    
    Private periodoPresentacionField As Periodo1
    
    ''' <summary>
    ''' Held as text rather than a number, so leading zeros survive a read and write round trip
    ''' unchanged.
    ''' </summary>
    Private numeroLiquidacionField As String
    
    Private periodoIngresoField As Periodo1
    
    Private estadoField As String
    
    ''' <summary>
    ''' The date and time of the last calculation are split into two values: a Fecha1 with separate
    ''' day, month and year parts, and the HoraUltimoCalculo string, whose format nothing here
    ''' checks.
    ''' </summary>
    Private fechaUltimoCalculoField As Fecha1
    
    Private horaUltimoCalculoField As String
    
    ''' <summary>
    ''' The three arrays that follow are written as a wrapper element holding repeated item
    ''' elements. The XmlArrayItem attributes on their properties name the items Aviso,
    ''' DatoCalculado and Trabajador.
    ''' </summary>
    Private avisosField() As Aviso
    
    Private calculosLiquidacionField() As DatoCalculado
    
    Private trabajadoresField() As Trabajador1
    
    ''' <summary>
    ''' The setters store the reference given, without copying. If a caller keeps the object and
    ''' changes it later, those changes appear in whatever is serialized afterwards.
    ''' </summary>
    Public Property Ccc() As CtaCot1
        Get
            Return Me.cccField
        End Get
        Set
            Me.cccField = value
        End Set
    End Property
    
    Public Property CccConcertado() As CtaCot1
        Get
            Return Me.cccConcertadoField
        End Get
        Set
            Me.cccConcertadoField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Together with PeriodoHasta, this bounds the covered span. Nothing here checks that the start
    ''' comes before the end.
    ''' </summary>
    Public Property PeriodoDesde() As Periodo1
        Get
            Return Me.periodoDesdeField
        End Get
        Set
            Me.periodoDesdeField = value
        End Set
    End Property
    
    Public Property PeriodoHasta() As Periodo1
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
    
    Public Property FechaControl() As Periodo1
        Get
            Return Me.fechaControlField
        End Get
        Set
            Me.fechaControlField = value
        End Set
    End Property
    
    Public Property PeriodoPresentacion() As Periodo1
        Get
            Return Me.periodoPresentacionField
        End Get
        Set
            Me.periodoPresentacionField = value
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
    
    Public Property PeriodoIngreso() As Periodo1
        Get
            Return Me.periodoIngresoField
        End Get
        Set
            Me.periodoIngresoField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Free text like Tipo. The class puts no constraint on it, so callers comparing it against
    ''' expected codes must handle unexpected values themselves.
    ''' </summary>
    Public Property Estado() As String
        Get
            Return Me.estadoField
        End Get
        Set
            Me.estadoField = value
        End Set
    End Property
    
    Public Property FechaUltimoCalculo() As Fecha1
        Get
            Return Me.fechaUltimoCalculoField
        End Get
        Set
            Me.fechaUltimoCalculoField = value
        End Set
    End Property
    
    Public Property HoraUltimoCalculo() As String
        Get
            Return Me.horaUltimoCalculoField
        End Get
        Set
            Me.horaUltimoCalculoField = value
        End Set
    End Property
    
    ''' <summary>
    ''' A Nothing array leaves out the Avisos wrapper entirely, while an empty array writes an empty
    ''' wrapper. IsNullable:=False makes Nothing entries inside the array be skipped instead of
    ''' written as nil elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Aviso", IsNullable:=false)>  _
    Public Property Avisos() As Aviso()
        Get
            Return Me.avisosField
        End Get
        Set
            Me.avisosField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Document-level computed figures. DatoCalculado is also used per time slice through
    ''' Tramo1.CalculosTramo, so any change to that class affects both levels at once.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("DatoCalculado", IsNullable:=false)>  _
    Public Property CalculosLiquidacion() As DatoCalculado()
        Get
            Return Me.calculosLiquidacionField
        End Get
        Set
            Me.calculosLiquidacionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each Trabajador item maps to a Trabajador1. If a document has no Trabajadores wrapper, this
    ''' property stays Nothing after reading, so iterating it needs a Nothing check first.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Trabajador", IsNullable:=false)>  _
    Public Property Trabajadores() As Trabajador1()
        Get
            Return Me.trabajadoresField
        End Get
        Set
            Me.trabajadoresField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class CtaCot1
    
    ''' <summary>
    ''' The account code is held as three separate strings. Neither length nor digits are checked,
    ''' so a code with a missing part serializes without complaint.
    ''' </summary>
    Private regimenField As String
    
    Private provinciaField As String
    
    Private numeroField As String
    
    ''' <summary>
    ''' Each of the three parts is written as its own child element in declaration order: Regimen,
    ''' then Provincia, then Numero.
    ''' </summary>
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Periodo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute("PeriodoDesde", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Periodo1
    
    ''' <summary>
    ''' The month type Mes1 belongs to this namespace. Fecha2 on the bank-data side uses Mes2
    ''' instead, so the two cannot be assigned to each other.
    ''' </summary>
    Private mesField As Mes1
    
    ''' <summary>
    ''' Year kept as text. Comparing two periods needs parsing first, because as strings "999" sorts
    ''' after "1000".
    ''' </summary>
    Private anhoField As String
    
    Public Property Mes() As Mes1
        Get
            Return Me.mesField
        End Get
        Set
            Me.mesField = value
        End Set
    End Property
    
    ''' <summary>
    ''' A Nothing year is simply left out on writing, so a Periodo1 with only a month still
    ''' serializes.
    ''' </summary>
    Public Property Anho() As String
        Get
            Return Me.anhoField
        End Get
        Set
            Me.anhoField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute("FechaUltimoCalculo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Fecha1
    
    ''' <summary>
    ''' Day, month and year are stored apart. Nothing checks that they form a real calendar date, so
    ''' a day value of "31" next to any month is accepted as is.
    ''' </summary>
    Private diaField As String
    
    Private mesField As Mes1
    
    Private anhoField As String
    
    Public Property Dia() As String
        Get
            Return Me.diaField
        End Get
        Set
            Me.diaField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Same Mes1 type as Periodo1.Mes, so a month taken from a period can be copied straight into a
    ''' Fecha1.
    ''' </summary>
    Public Property Mes() As Mes1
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Aviso
    
    ''' <summary>
    ''' A code and description pair. It is used both at document level in Liquidacion1.Avisos and
    ''' per slice in Tramo1.Avisos, and the element name Aviso comes from the XmlArrayItem
    ''' attributes there.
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
    
    ''' <summary>
    ''' Written after CodigoAviso, following declaration order. Either field may be Nothing and is
    ''' then left out.
    ''' </summary>
    Public Property Descripcion() As String
        Get
            Return Me.descripcionField
        End Get
        Set
            Me.descripcionField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class DatoCalculado
    
    ''' <summary>
    ''' Code identifying the figure this row carries. The row holds a base plus worker, employer and
    ''' total values side by side, all for that one code.
    ''' </summary>
    Private codigoField As String
    
    ''' <summary>
    ''' All amounts are strings, kept exactly as read. Adding them directly concatenates in VB:
    ''' "10.50" + "2.25" gives "10.502.25". Parse them with the culture the document uses before
    ''' doing any arithmetic.
    ''' </summary>
    Private valorBaseField As String
    
    Private valorCuotaTrabajadorField As String
    
    Private valorCuotaEmpresarialField As String
    
    Private valorCuotaTotalField As String
    
    Public Property Codigo() As String
        Get
            Return Me.codigoField
        End Get
        Set
            Me.codigoField = value
        End Set
    End Property
    
    Public Property ValorBase() As String
        Get
            Return Me.valorBaseField
        End Get
        Set
            Me.valorBaseField = value
        End Set
    End Property
    
    Public Property ValorCuotaTrabajador() As String
        Get
            Return Me.valorCuotaTrabajadorField
        End Get
        Set
            Me.valorCuotaTrabajadorField = value
        End Set
    End Property
    
    Public Property ValorCuotaEmpresarial() As String
        Get
            Return Me.valorCuotaEmpresarialField
        End Get
        Set
            Me.valorCuotaEmpresarialField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The total is stored as sent. Nothing here derives or checks it against ValorCuotaTrabajador
    ''' or ValorCuotaEmpresarial.
    ''' </summary>
    Public Property ValorCuotaTotal() As String
        Get
            Return Me.valorCuotaTotalField
        End Get
        Set
            Me.valorCuotaTotalField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute("Trabajador", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Trabajador1
    
    ''' <summary>
    ''' Worker identifier kept as text so leading zeros are not lost.
    ''' </summary>
    Private nafField As String
    
    ''' <summary>
    ''' Nested TIpf object, written as an Ipf child element that contains TipoIpf and NumeroIpf.
    ''' </summary>
    Private ipfField As TIpf
    
    Private cafField As String
    
    ''' <summary>
    ''' Time slices for this worker. Each Tramo1 carries its own dates, day count, affiliation data,
    ''' warnings and figures.
    ''' </summary>
    Private tramosField() As Tramo1
    
    Public Property Naf() As String
        Get
            Return Me.nafField
        End Get
        Set
            Me.nafField = value
        End Set
    End Property
    
    Public Property Ipf() As TIpf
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
    ''' Written inside a Tramos wrapper with repeated Tramo items. As with the other wrapped arrays,
    ''' Nothing leaves out the wrapper and an empty array writes an empty one.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Tramo", IsNullable:=false)>  _
    Public Property Tramos() As Tramo1()
        Get
            Return Me.tramosField
        End Get
        Set
            Me.tramosField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute("Ipf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class TIpf
    
    ''' <summary>
    ''' TIpf is not marked AnonymousType, so it maps to a named schema type called TIpf, unlike most
    ''' classes here, which are local element types.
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
    
    ''' <summary>
    ''' Number kept as text alongside its TipoIpf. The class does not tie the number's format to the
    ''' type code.
    ''' </summary>
    Public Property NumeroIpf() As String
        Get
            Return Me.numeroIpfField
        End Get
        Set
            Me.numeroIpfField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute("Tramo", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Tramo1
    
    ''' <summary>
    ''' Slice start and end dates, each a Fecha1. Nothing checks that FechaDesde is on or before
    ''' FechaHasta.
    ''' </summary>
    Private fechaDesdeField As Fecha1
    
    Private fechaHastaField As Fecha1
    
    ''' <summary>
    ''' Count of days held as text. Parse it before summing across slices.
    ''' </summary>
    Private diasCotizadosField As String
    
    ''' <summary>
    ''' Nested affiliation block for this slice. It is Nothing when the element is absent, so
    ''' readers must check it before touching its members.
    ''' </summary>
    Private informacionAfiliacionField As InformacionAfiliacion
    
    Private avisosField() As Aviso
    
    Private calculosTramoField() As DatoCalculado
    
    Public Property FechaDesde() As Fecha1
        Get
            Return Me.fechaDesdeField
        End Get
        Set
            Me.fechaDesdeField = value
        End Set
    End Property
    
    Public Property FechaHasta() As Fecha1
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
    
    Public Property InformacionAfiliacion() As InformacionAfiliacion
        Get
            Return Me.informacionAfiliacionField
        End Get
        Set
            Me.informacionAfiliacionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Slice-level warnings, kept separate from Liquidacion1.Avisos. The same Aviso type and
    ''' wrapper shape are used at both levels.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Aviso", IsNullable:=false)>  _
    Public Property Avisos() As Aviso()
        Get
            Return Me.avisosField
        End Get
        Set
            Me.avisosField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Slice-level figures inside a CalculosTramo wrapper, using the same DatoCalculado rows as the
    ''' document level.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("DatoCalculado", IsNullable:=false)>  _
    Public Property CalculosTramo() As DatoCalculado()
        Get
            Return Me.calculosTramoField
        End Get
        Set
            Me.calculosTramoField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class InformacionAfiliacion
    
    ''' <summary>
    ''' Every value in this block is text, including those that read as numbers. The serializer
    ''' performs no range or format checks on any of them.
    ''' </summary>
    Private grupoCotizacionField As String
    
    Private tipoContratoField As String
    
    ''' <summary>
    ''' The coefficient is kept as a string, so its decimal format is whatever the document used.
    ''' Parse it with that culture before using it in a calculation.
    ''' </summary>
    Private coeficienteTiempoParcialField As String
    
    Private cNAEField As String
    
    Private modalidadPescaField As String
    
    ''' <summary>
    ''' Holds the single value of the Epigrafe/Ocupacion choice. Only one of the two elements can be
    ''' stored, and itemElementNameField records which one.
    ''' </summary>
    Private itemField As String
    
    ''' <summary>
    ''' Choice selector for itemField. On writing, the serializer names the element from this value;
    ''' on reading, it sets this value to the element it actually found. Set it whenever Item is
    ''' set.
    ''' </summary>
    Private itemElementNameField As ItemChoiceType
    
    Private tRLField As String
    
    Private colectivoEspecialField As String
    
    Private catProfesionalField As String
    
    Private numJornadasRealesField As String
    
    Private modalidadCotizSEAField As String
    
    Private causaBaseAdicionalField As String
    
    ''' <summary>
    ''' Monthly bases held as text. Any comparison with DatoCalculado.ValorBase needs both sides
    ''' parsed first.
    ''' </summary>
    Private baseMensualDIBACCField As String
    
    Private baseMensualDIBAATEPField As String
    
    ''' <summary>
    ''' Paired with indicadorDeActividadFieldSpecified. The value is written only when that flag is
    ''' True.
    ''' </summary>
    Private indicadorDeActividadField As IndicadorDeActividad
    
    ''' <summary>
    ''' Set to True by the serializer when the IndicadorDeActividad element is read, and left False
    ''' when it is absent. False therefore means "not present", not the type's default value.
    ''' </summary>
    Private indicadorDeActividadFieldSpecified As Boolean
    
    ''' <summary>
    ''' Peculiarity entries written inside a Peculiaridades wrapper with repeated Peculiaridad
    ''' items.
    ''' </summary>
    Private peculiaridadesField() As Peculiaridad
    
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
    ''' The two XmlElement attributes plus XmlChoiceIdentifier make Item a choice: the text appears
    ''' as either an Epigrafe or an Ocupacion element, and ItemElementName decides which.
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
    ''' XmlIgnore keeps the selector out of the XML. It exists only to drive the element name chosen
    ''' for Item.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ItemElementName() As ItemChoiceType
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
    
    ''' <summary>
    ''' Count held as text, like DiasCotizados on the slice. Parse it before any arithmetic.
    ''' </summary>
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
    
    ''' <summary>
    ''' Setting this property alone does not cause it to be written. IndicadorDeActividadSpecified
    ''' must also be True, or the element is left out.
    ''' </summary>
    Public Property IndicadorDeActividad() As IndicadorDeActividad
        Get
            Return Me.indicadorDeActividadField
        End Get
        Set
            Me.indicadorDeActividadField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore stops the flag from being written itself. The serializer still uses it, by its
    ''' name, to decide whether IndicadorDeActividad is present.
    ''' </summary>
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
    ''' As with the other wrapped arrays, a Nothing value leaves out the wrapper and an empty array
    ''' writes an empty one. Nothing entries are skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Peculiaridad", IsNullable:=false)>  _
    Public Property Peculiaridades() As Peculiaridad()
        Get
            Return Me.peculiaridadesField
        End Get
        Set
            Me.peculiaridadesField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Peculiaridad
    
    ''' <summary>
    ''' Four text values per entry, written in declaration order. Any numeric use of FraccionCuota
    ''' or ValorPec needs parsing by the caller.
    ''' </summary>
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
    
    ''' <summary>
    ''' Free text like the other members. No link to CodPec is enforced here.
    ''' </summary>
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Avisos
    
    ''' <summary>
    ''' Root-level form of the Avisos element. XmlElement puts each Aviso directly under the root,
    ''' which gives the same XML as the wrapper written by Liquidacion1.Avisos, so that fragment can
    ''' be read on its own.
    ''' </summary>
    Private avisoField() As Aviso
    
    <System.Xml.Serialization.XmlElementAttribute("Aviso")>  _
    Public Property Aviso() As Aviso()
        Get
            Return Me.avisoField
        End Get
        Set
            Me.avisoField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class CalculosLiquidacion
    
    ''' <summary>
    ''' Same pattern for CalculosLiquidacion: repeated DatoCalculado children directly under a root
    ''' of that name, matching the wrapper that Liquidacion1.CalculosLiquidacion writes.
    ''' </summary>
    Private datoCalculadoField() As DatoCalculado
    
    <System.Xml.Serialization.XmlElementAttribute("DatoCalculado")>  _
    Public Property DatoCalculado() As DatoCalculado()
        Get
            Return Me.datoCalculadoField
        End Get
        Set
            Me.datoCalculadoField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute("Trabajadores", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Trabajadores1
    
    ''' <summary>
    ''' The XmlRoot names the element Trabajadores even though the class is Trabajadores1. The root
    ''' therefore matches the wrapper written by Liquidacion1.Trabajadores.
    ''' </summary>
    Private trabajadorField() As Trabajador1
    
    <System.Xml.Serialization.XmlElementAttribute("Trabajador")>  _
    Public Property Trabajador() As Trabajador1()
        Get
            Return Me.trabajadorField
        End Get
        Set
            Me.trabajadorField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute("Tramos", [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Tramos1
    
    ''' <summary>
    ''' Root-level counterpart of the Tramos wrapper under Trabajador1, with each Tramo as a direct
    ''' child.
    ''' </summary>
    Private tramoField() As Tramo1
    
    <System.Xml.Serialization.XmlElementAttribute("Tramo")>  _
    Public Property Tramo() As Tramo1()
        Get
            Return Me.tramoField
        End Get
        Set
            Me.tramoField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class Peculiaridades
    
    ''' <summary>
    ''' Root-level counterpart of the Peculiaridades wrapper inside InformacionAfiliacion.
    ''' </summary>
    Private peculiaridadField() As Peculiaridad
    
    <System.Xml.Serialization.XmlElementAttribute("Peculiaridad")>  _
    Public Property Peculiaridad() As Peculiaridad()
        Get
            Return Me.peculiaridadField
        End Get
        Set
            Me.peculiaridadField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V120/Calculos", IsNullable:=false)>  _
Partial Public Class CalculosTramo
    
    ''' <summary>
    ''' Same DatoCalculado list as CalculosLiquidacion, but rooted under the CalculosTramo element
    ''' name to match the slice-level wrapper.
    ''' </summary>
    Private datoCalculadoField() As DatoCalculado
    
    <System.Xml.Serialization.XmlElementAttribute("DatoCalculado")>  _
    Public Property DatoCalculado() As DatoCalculado()
        Get
            Return Me.datoCalculadoField
        End Get
        Set
            Me.datoCalculadoField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios", IsNullable:=false)>  _
Partial Public Class ConsultaDatosBancarios
    
    ''' <summary>
    ''' Root of the bank-data document, in its own XML namespace. Its date and account types are
    ''' therefore Fecha2 and CtaCot2 rather than the Fecha1 and CtaCot1 used above.
    ''' </summary>
    Private autorizadoField As String
    
    Private referenciaExternaField As String
    
    Private razonSocialField As String
    
    Private entornoField As String
    
    ''' <summary>
    ''' Generation date as a Fecha2 and time as a separate string, the same split as
    ''' FechaUltimoCalculo and HoraUltimoCalculo in Liquidacion1.
    ''' </summary>
    Private fechaGeneracionField As Fecha2
    
    Private horaGeneracionField As String
    
    ''' <summary>
    ''' Account entries for this query. Each Cccs item becomes a repeated Cccs element directly
    ''' under the root, with no wrapper.
    ''' </summary>
    Private cccsField() As Cccs
    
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
    
    Public Property Entorno() As String
        Get
            Return Me.entornoField
        End Get
        Set
            Me.entornoField = value
        End Set
    End Property
    
    Public Property FechaGeneracion() As Fecha2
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
    ''' With XmlElement and no wrapper, a Nothing array writes no Cccs elements at all. Each array
    ''' entry produces one Cccs element in array order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Cccs")>  _
    Public Property Cccs() As Cccs()
        Get
            Return Me.cccsField
        End Get
        Set
            Me.cccsField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Fecha", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancari"& _ 
    "os"),  _
 System.Xml.Serialization.XmlRootAttribute("FechaGeneracion", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios", IsNullable:=false)>  _
Partial Public Class Fecha2
    
    ''' <summary>
    ''' Same day, month and year shape as Fecha1, bound to the bank-data namespace. The split
    ''' namespace literal on the type concatenates to the same text used in its XmlRoot.
    ''' </summary>
    Private diaField As String
    
    Private mesField As Mes2
    
    Private anhoField As String
    
    Public Property Dia() As String
        Get
            Return Me.diaField
        End Get
        Set
            Me.diaField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Uses Mes2, the month type for this namespace. It cannot be assigned a Mes1 from the
    ''' calculation side without conversion.
    ''' </summary>
    Public Property Mes() As Mes2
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancari"& _ 
    "os"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios", IsNullable:=false)>  _
Partial Public Class Cccs
    
    ''' <summary>
    ''' Account-level Autorizado, separate from the one on ConsultaDatosBancarios. The two values
    ''' are read and written independently.
    ''' </summary>
    Private autorizadoField As String
    
    ''' <summary>
    ''' Account code in the CtaCot2 shape, with the same three string parts as CtaCot1 but bound to
    ''' this namespace.
    ''' </summary>
    Private cccField As CtaCot2
    
    Private razonSocialField As String
    
    ''' <summary>
    ''' Assigned bank-data entries written as repeated DatosBancariosAsignados elements directly
    ''' inside this Cccs element.
    ''' </summary>
    Private datosBancariosAsignadosField() As DatosBancariosAsignados
    
    Public Property Autorizado() As String
        Get
            Return Me.autorizadoField
        End Get
        Set
            Me.autorizadoField = value
        End Set
    End Property
    
    Public Property Ccc() As CtaCot2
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
    
    ''' <summary>
    ''' Array order is kept on writing and reading. Callers that need one entry of a given TipoDato
    ''' must search the array themselves.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DatosBancariosAsignados")>  _
    Public Property DatosBancariosAsignados() As DatosBancariosAsignados()
        Get
            Return Me.datosBancariosAsignadosField
        End Get
        Set
            Me.datosBancariosAsignadosField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="CtaCot", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancari"& _ 
    "os"),  _
 System.Xml.Serialization.XmlRootAttribute("Ccc", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios", IsNullable:=false)>  _
Partial Public Class CtaCot2
    
    ''' <summary>
    ''' The account parts are held as text with no length or digit checks, mirroring CtaCot1.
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancari"& _ 
    "os"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios", IsNullable:=false)>  _
Partial Public Class DatosBancariosAsignados
    
    ''' <summary>
    ''' Text tag stored with each bank-data entry. Nothing here restricts which values appear or how
    ''' often.
    ''' </summary>
    Private tipoDatoField As String
    
    ''' <summary>
    ''' Nested bank details. It is Nothing when the element is absent, so check it before reading
    ''' IBAN or Titular.
    ''' </summary>
    Private datosBancariosField As DatosBancarios
    
    Public Property TipoDato() As String
        Get
            Return Me.tipoDatoField
        End Get
        Set
            Me.tipoDatoField = value
        End Set
    End Property
    
    Public Property DatosBancarios() As DatosBancarios
        Get
            Return Me.datosBancariosField
        End Get
        Set
            Me.datosBancariosField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancari"& _ 
    "os"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios", IsNullable:=false)>  _
Partial Public Class DatosBancarios
    
    ''' <summary>
    ''' IBAN kept as a plain string. Nothing here checks its check digits or length.
    ''' </summary>
    Private iBANField As String
    
    ''' <summary>
    ''' Holder of the account, nested as a Titular element under DatosBancarios.
    ''' </summary>
    Private titularField As Titular
    
    Public Property IBAN() As String
        Get
            Return Me.iBANField
        End Get
        Set
            Me.iBANField = value
        End Set
    End Property
    
    Public Property Titular() As Titular
        Get
            Return Me.titularField
        End Get
        Set
            Me.titularField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancari"& _ 
    "os"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ConsultaDatosBancarios", IsNullable:=false)>  _
Partial Public Class Titular
    
    ''' <summary>
    ''' Typed as Ipf, not the TIpf class used by Trabajador1.Ipf, so changes made to one class do
    ''' not carry over to the other.
    ''' </summary>
    Private ipfTitularField As Ipf
    
    ''' <summary>
    ''' Holder name kept as free text, written after IpfTitular in declaration order.
    ''' </summary>
    Private nombreTitularField As String
    
    Public Property IpfTitular() As Ipf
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

End Namespace
