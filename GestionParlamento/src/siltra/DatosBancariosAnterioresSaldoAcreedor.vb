' Declares the previous creditor-balance block and the nested bank-detail types that every bank
' block in ResolucionDatosBancarios reuses. DatosBancarios3 holds an IBAN and a Titular3, which in
' turn holds an Ipf4 identifier and a holder name. Because the data nests three levels deep and
' XmlSerializer leaves an object Nothing whenever its element is missing, a reader must check each
' level before reaching a value such as IpfTitular.NumeroIpf.
Imports System.Xml.Serialization

Namespace siltra
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class DatosBancariosAnterioresSaldoAcreedor

    ''' <summary>
    ''' This is the only member, because the previous creditor block carries neither a period nor a
    ''' mandate.
    ''' </summary>
    Private datosBancariosField As DatosBancarios3

    Public Property DatosBancarios() As DatosBancarios3
        Get
            Return Me.datosBancariosField
        End Get
        Set(value As DatosBancarios3)
            Me.datosBancariosField = Value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute("DatosBancarios", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class DatosBancarios3

    ''' <summary>
    ''' The IBAN is held as text exactly as received; no format check or normalization is done here.
    ''' </summary>
    Private iBANField As String

    ''' <summary>
    ''' Titular3's root name is Titular, matching this property name, so standalone and nested
    ''' output use the same element name.
    ''' </summary>
    Private titularField As Titular3

    Public Property IBAN() As String
        Get
            Return Me.iBANField
        End Get
        Set(value As String)
            Me.iBANField = Value
        End Set
    End Property

    Public Property Titular() As Titular3
        Get
            Return Me.titularField
        End Get
        Set(value As Titular3)
            Me.titularField = Value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute("Titular", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class Titular3

    ''' <summary>
    ''' Ipf4 is read under the XML type name Ipf, the same name Ipf3 uses in the DCL namespace; the
    ''' numeric suffix only keeps the .NET names apart. Its root name, IpfTitular, matches this
    ''' property.
    ''' </summary>
    Private ipfTitularField As Ipf4

    Private nombreTitularField As String

    Public Property IpfTitular() As Ipf4
        Get
            Return Me.ipfTitularField
        End Get
        Set(value As Ipf4)
            Me.ipfTitularField = Value
        End Set
    End Property

    Public Property NombreTitular() As String
        Get
            Return Me.nombreTitularField
        End Get
        Set(value As String)
            Me.nombreTitularField = Value
        End Set
    End Property

End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="Ipf", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios"), _
 System.Xml.Serialization.XmlRootAttribute("IpfTitular", [Namespace]:="http://www.seg-social.es/creta/esquemas/V100/ResolucionDatosBancarios", IsNullable:=False)> _
Partial Public Class Ipf4

    ''' <summary>
    ''' Type and number are two independent strings; nothing here ties a given identifier type to a
    ''' number format.
    ''' </summary>
    Private tipoIpfField As String

    Private numeroIpfField As String

    Public Property TipoIpf() As String
        Get
            Return Me.tipoIpfField
        End Get
        Set(value As String)
            Me.tipoIpfField = Value
        End Set
    End Property

    Public Property NumeroIpf() As String
        Get
            Return Me.numeroIpfField
        End Get
        Set(value As String)
            Me.numeroIpfField = Value
        End Set
    End Property
End Class
End Namespace
