' Forms the root of the bank-details resolution document. It gathers header strings, a Fecha6
' modification date, the CtaCot7 account, the company name, up to four bank-detail blocks
' (previous and current, for creditor balance and for charge account), a footer and the
' CodificacionesInformaticas trailer. XmlSerializer writes the sixteen members as child elements
' in declaration order and leaves out those that are Nothing, and reading fills only the ones
' present. Nothing here enforces which bank blocks appear together, so a caller must check each
' for Nothing.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class ResolucionDatosBancarios

    Private autorizadoField As String

    Private referenciaExternaField As String

    Private tipoResolucionField As String

    ''' <summary>
    ''' TituloCabecera is an array of lines that XmlArrayItem writes as a TituloCabecera element
    ''' with one Linea child per entry, the same shape the TituloCabecera class produces with
    ''' XmlElement.
    ''' </summary>
    Private tituloCabeceraField() As String

    ''' <summary>
    ''' TipoMovimiento is paired with a free-text description, and nothing keeps the two consistent.
    ''' </summary>
    Private tipoMovimientoField As TipoMovimiento1

    Private descripcionTipoMovimientoField As String

    Private textoCabeceraField As String

    ''' <summary>
    ''' Fecha6 declares the root name FechaModificacion, matching this property.
    ''' </summary>
    Private fechaModificacionField As Fecha6

    ''' <summary>
    ''' Uses CtaCot7 rather than CtaCot6, so the Ccc children bind in this document's namespace.
    ''' </summary>
    Private cccField As CtaCot7

    Private razonSocialField As String

    ''' <summary>
    ''' The four bank blocks differ in content: the previous creditor block has only DatosBancarios,
    ''' the current one adds an effect period, the previous charge block adds a mandate reference,
    ''' and the current charge block has both.
    ''' </summary>
    Private datosBancariosAnterioresSaldoAcreedorField As DatosBancariosAnterioresSaldoAcreedor

    Private datosBancariosActualesSaldoAcreedorField As DatosBancariosActualesSaldoAcreedor

    Private datosBancariosAnterioresCargoCuentaField As DatosBancariosAnterioresCargoCuenta

    Private datosBancariosActualesCargoCuentaField As DatosBancariosActualesCargoCuenta

    Private textoPieField As String

    Private codificacionesInformaticasField As CodificacionesInformaticas

    ''' <summary>
    ''' Autorizado, ReferenciaExterna and TipoResolucion are plain strings with no checks; empty
    ''' text is written as an empty element, while Nothing is omitted.
    ''' </summary>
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

    Public Property TipoResolucion() As String
        Get
            Return Me.tipoResolucionField
        End Get
        Set(value As String)
            Me.tipoResolucionField = value
        End Set
    End Property

    ''' <summary>
    ''' With IsNullable set to False, a Nothing entry is not written as an xsi:nil Linea.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Linea", IsNullable:=False)> _
    Public Property TituloCabecera() As String()
        Get
            Return Me.tituloCabeceraField
        End Get
        Set(value As String())
            Me.tituloCabeceraField = Value
        End Set
    End Property

    Public Property TipoMovimiento() As TipoMovimiento1
        Get
            Return Me.tipoMovimientoField
        End Get
        Set(value As TipoMovimiento1)
            Me.tipoMovimientoField = Value
        End Set
    End Property

    Public Property DescripcionTipoMovimiento() As String
        Get
            Return Me.descripcionTipoMovimientoField
        End Get
        Set(value As String)
            Me.descripcionTipoMovimientoField = Value
        End Set
    End Property

    Public Property TextoCabecera() As String
        Get
            Return Me.textoCabeceraField
        End Get
        Set(value As String)
            Me.textoCabeceraField = Value
        End Set
    End Property

    Public Property FechaModificacion() As Fecha6
        Get
            Return Me.fechaModificacionField
        End Get
        Set(value As Fecha6)
            Me.fechaModificacionField = Value
        End Set
    End Property

    Public Property Ccc() As CtaCot7
        Get
            Return Me.cccField
        End Get
        Set(value As CtaCot7)
            Me.cccField = Value
        End Set
    End Property

    Public Property RazonSocial() As String
        Get
            Return Me.razonSocialField
        End Get
        Set(value As String)
            Me.razonSocialField = Value
        End Set
    End Property

    Public Property DatosBancariosAnterioresSaldoAcreedor() As DatosBancariosAnterioresSaldoAcreedor
        Get
            Return Me.datosBancariosAnterioresSaldoAcreedorField
        End Get
        Set(value As DatosBancariosAnterioresSaldoAcreedor)
            Me.datosBancariosAnterioresSaldoAcreedorField = Value
        End Set
    End Property

    Public Property DatosBancariosActualesSaldoAcreedor() As DatosBancariosActualesSaldoAcreedor
        Get
            Return Me.datosBancariosActualesSaldoAcreedorField
        End Get
        Set(value As DatosBancariosActualesSaldoAcreedor)
            Me.datosBancariosActualesSaldoAcreedorField = Value
        End Set
    End Property

    Public Property DatosBancariosAnterioresCargoCuenta() As DatosBancariosAnterioresCargoCuenta
        Get
            Return Me.datosBancariosAnterioresCargoCuentaField
        End Get
        Set(value As DatosBancariosAnterioresCargoCuenta)
            Me.datosBancariosAnterioresCargoCuentaField = Value
        End Set
    End Property

    Public Property DatosBancariosActualesCargoCuenta() As DatosBancariosActualesCargoCuenta
        Get
            Return Me.datosBancariosActualesCargoCuentaField
        End Get
        Set(value As DatosBancariosActualesCargoCuenta)
            Me.datosBancariosActualesCargoCuentaField = Value
        End Set
    End Property

    Public Property TextoPie() As String
        Get
            Return Me.textoPieField
        End Get
        Set(value As String)
            Me.textoPieField = Value
        End Set
    End Property

    ''' <summary>
    ''' CodificacionesInformaticas is declared last, so it is the final child written.
    ''' </summary>
    Public Property CodificacionesInformaticas() As CodificacionesInformaticas
        Get
            Return Me.codificacionesInformaticasField
        End Get
        Set(value As CodificacionesInformaticas)
            Me.codificacionesInformaticasField = Value
        End Set
    End Property
End Class
End Namespace
