Imports System.Xml.Serialization

' The ISO 20022 customer credit transfer message (pain.001.001.03) that the SEPA 34.14 standard
' file carries: only the elements that GeneraXML fills, in the schema's order.
Namespace Global.norbeno.SEPA_3414

    ''' <summary>
    ''' XmlSerializer writes the root as "Document" in the pain.001.001.03 namespace. Every type
    ''' below carries the same namespace through XmlType, so all child elements are written in it
    ''' too.
    ''' </summary>
    <XmlRoot("Document", [Namespace]:=Document.EspacioNombres, IsNullable:=False)>
    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class Document
        ''' <summary>
        ''' The constant is shared by every XmlRoot and XmlType attribute here, so changing it moves
        ''' the whole message to another namespace.
        ''' </summary>
        Public Const EspacioNombres As String = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
        Public Property CstmrCdtTrfInitn As CustomerCreditTransferInitiationV03
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class CustomerCreditTransferInitiationV03
        Public Property GrpHdr As GroupHeader32
        ''' <summary>
        ''' Each array entry becomes its own PmtInf element directly under CstmrCdtTrfInitn, with no
        ''' wrapping element. A Nothing array writes none.
        ''' </summary>
        <XmlElement("PmtInf")> Public Property PmtInf As PaymentInstructionInformation3()
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class GroupHeader32
        Public Property MsgId As String
        ''' <summary>
        ''' Timestamps and counts are strings, so the serializer writes exactly the text the caller
        ''' puts in them.
        ''' </summary>
        Public Property CreDtTm As String
        Public Property NbOfTxs As String
        Public Property CtrlSum As String
        ''' <summary>
        ''' By the XmlSerializer naming rule, CtrlSum is written only when CtrlSumSpecified is True.
        ''' Left False, CtrlSum is omitted even if set.
        ''' </summary>
        <XmlIgnore()> Public Property CtrlSumSpecified As Boolean
        Public Property InitgPty As PartyIdentification32
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class PartyIdentification32
        Public Property Nm As String
        Public Property PstlAdr As PostalAddress6
        Public Property Id As Party6Choice
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class PostalAddress6
        Public Property StrtNm As String
        Public Property BldgNb As String
        Public Property PstCd As String
        Public Property TwnNm As String
        Public Property Ctry As String
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class Party6Choice
        ''' <summary>
        ''' The choice is held as Object. Only an OrganisationIdentification4 value is mapped,
        ''' written as OrgId; any other type makes serialization fail.
        ''' </summary>
        <XmlElement("OrgId", GetType(OrganisationIdentification4))> Public Property Item As Object
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class OrganisationIdentification4
        ''' <summary>
        ''' Each Othr entry is written as its own Othr element under OrgId.
        ''' </summary>
        <XmlElement("Othr")> Public Property Othr As GenericOrganisationIdentification1()
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class GenericOrganisationIdentification1
        Public Property Id As String
    End Class

    ''' <summary>
    ''' Enum members are written by name, so TRF serializes as the text "TRF".
    ''' </summary>
    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Enum PaymentMethod3Code
        CHK
        TRF
        TRA
    End Enum

    ''' <summary>
    ''' The member order matters: an unset ChargeBearerType1Code field holds the first member, DEBT.
    ''' </summary>
    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Enum ChargeBearerType1Code
        DEBT
        CRED
        SHAR
        SLEV
    End Enum

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class PaymentInstructionInformation3
        Public Property PmtInfId As String
        Public Property PmtMtd As PaymentMethod3Code
        ''' <summary>
        ''' BtchBookg is a plain Boolean with no Specified member, so it is always written, as
        ''' "true" or "false".
        ''' </summary>
        Public Property BtchBookg As Boolean
        ''' <summary>
        ''' DataType date writes only yyyy-MM-dd; any time part of the value is dropped.
        ''' </summary>
        <XmlElement(DataType:="date")> Public Property ReqdExctnDt As Date
        Public Property Dbtr As PartyIdentification32
        Public Property DbtrAcct As CashAccount16
        Public Property DbtrAgt As BranchAndFinancialInstitutionIdentification4
        ''' <summary>
        ''' The transfers of one payment block are written as repeated CdtTrfTxInf elements after
        ''' DbtrAgt, in schema order.
        ''' </summary>
        <XmlElement("CdtTrfTxInf")> Public Property CdtTrfTxInf As CreditTransferTransactionInformation10()
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class CashAccount16
        Public Property Id As AccountIdentification4Choice
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class AccountIdentification4Choice
        ''' <summary>
        ''' The account choice only maps a String, written as IBAN.
        ''' </summary>
        <XmlElement("IBAN", GetType(String))> Public Property Item As Object
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class BranchAndFinancialInstitutionIdentification4
        Public Property FinInstnId As FinancialInstitutionIdentification7
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class FinancialInstitutionIdentification7
        Public Property BIC As String
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class CreditTransferTransactionInformation10
        Public Property PmtId As PaymentIdentification1
        Public Property PmtTpInf As PaymentTypeInformation19
        Public Property Amt As AmountType3Choice
        ''' <summary>
        ''' ChrgBr is always written; if never set, it serializes as DEBT.
        ''' </summary>
        Public Property ChrgBr As ChargeBearerType1Code
        Public Property CdtrAgt As BranchAndFinancialInstitutionIdentification4
        Public Property Cdtr As PartyIdentification32
        Public Property CdtrAcct As CashAccount16
        Public Property RmtInf As RemittanceInformation5
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class PaymentIdentification1
        Public Property InstrId As String
        Public Property EndToEndId As String
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class PaymentTypeInformation19
        Public Property SvcLvl As ServiceLevel8Choice
        Public Property LclInstrm As LocalInstrument2Choice
        Public Property CtgyPurp As CategoryPurpose1Choice
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class ServiceLevel8Choice
        ''' <summary>
        ''' Service level, local instrument and category purpose each accept only a Cd string.
        ''' </summary>
        <XmlElement("Cd", GetType(String))> Public Property Item As Object
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class LocalInstrument2Choice
        <XmlElement("Cd", GetType(String))> Public Property Item As Object
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class CategoryPurpose1Choice
        <XmlElement("Cd", GetType(String))> Public Property Item As Object
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class AmountType3Choice
        ''' <summary>
        ''' The amount choice accepts only an ActiveOrHistoricCurrencyAndAmount, written as
        ''' InstdAmt.
        ''' </summary>
        <XmlElement("InstdAmt", GetType(ActiveOrHistoricCurrencyAndAmount))> Public Property Item As Object
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class ActiveOrHistoricCurrencyAndAmount
        ''' <summary>
        ''' Ccy becomes an attribute and Value the element text. With Ccy "EUR" and Value "1300.50",
        ''' the output is &lt;InstdAmt Ccy="EUR"&gt;1300.50&lt;/InstdAmt&gt;.
        ''' </summary>
        <XmlAttribute()> Public Property Ccy As String
        <XmlText()> Public Property Value As String
    End Class

    <XmlType([Namespace]:=Document.EspacioNombres)>
    Public Class RemittanceInformation5
        ''' <summary>
        ''' Each string of the array is written as a separate Ustrd element.
        ''' </summary>
        <XmlElement("Ustrd")> Public Property Ustrd As String()
    End Class

End Namespace
