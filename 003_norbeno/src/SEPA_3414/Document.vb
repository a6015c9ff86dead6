Imports System.Xml.Serialization

Namespace SEPA_3414
    ''' <summary>
    ''' pain.001.001.03 (SEPA credit transfer initiation). Only the members GeneraXML fills are
    ''' declared, in the schema's element order. CreDtTm, the header CtrlSum and the amounts are
    ''' text that GeneraXML has already formatted, so they are written as given under any culture.
    ''' </summary>
    Friend Module Esquema3414
        ''' <summary>
        ''' This namespace has its own constant, and the classes that share names with the
        ''' direct-debit schema, such as PartyIdentification32 and CashAccount16, stay apart in
        ''' SEPA_3414.
        ''' </summary>
        Public Const NS As String = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
    End Module

    <Serializable(), XmlType([Namespace]:=NS), XmlRoot("Document", [Namespace]:=NS, IsNullable:=False)>
    Public Class Document
        Public Property CstmrCdtTrfInitn As CustomerCreditTransferInitiationV03
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class CustomerCreditTransferInitiationV03
        Public Property GrpHdr As GroupHeader32
        ''' <summary>
        ''' Each block is a PmtInf sibling after GrpHdr, with no wrapper.
        ''' </summary>
        <XmlElement("PmtInf")>
        Public Property PmtInf As PaymentInstructionInformation3()
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class GroupHeader32
        Public Property MsgId As String
        ''' <summary>
        ''' A String is written verbatim, and nothing here checks its format.
        ''' </summary>
        Public Property CreDtTm As String
        Public Property NbOfTxs As String
        ''' <summary>
        ''' It is text in the header, while each block's CtrlSum is a Decimal.
        ''' </summary>
        Public Property CtrlSum As String
        ''' <summary>CtrlSum is written only while this is True.</summary>
        <XmlIgnore()>
        Public Property CtrlSumSpecified As Boolean
        Public Property InitgPty As PartyIdentification32
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PaymentInstructionInformation3
        Public Property PmtInfId As String
        ''' <summary>
        ''' It is written as its member name. Left unset it is CHK, value 0.
        ''' </summary>
        Public Property PmtMtd As PaymentMethod3Code
        ''' <summary>
        ''' When specified it is written as true or false.
        ''' </summary>
        Public Property BtchBookg As Boolean
        ''' <summary>BtchBookg is written only while this is True.</summary>
        <XmlIgnore()>
        Public Property BtchBookgSpecified As Boolean
        ''' <summary>
        ''' The count is text, as in the header.
        ''' </summary>
        Public Property NbOfTxs As String
        ''' <summary>A number (not text), so it is written with a decimal point whatever the culture.</summary>
        Public Property CtrlSum As Decimal
        ''' <summary>CtrlSum is written only while this is True.</summary>
        <XmlIgnore()>
        Public Property CtrlSumSpecified As Boolean
        Public Property PmtTpInf As PaymentTypeInformation19
        ''' <summary>
        ''' Only the date part is written.
        ''' </summary>
        <XmlElement(DataType:="date")>
        Public Property ReqdExctnDt As Date
        Public Property Dbtr As PartyIdentification32
        Public Property DbtrAcct As CashAccount16
        Public Property DbtrAgt As BranchAndFinancialInstitutionIdentification4
        ''' <summary>
        ''' There is one CdtTrfTxInf element per transfer, after DbtrAgt.
        ''' </summary>
        <XmlElement("CdtTrfTxInf")>
        Public Property CdtTrfTxInf As CreditTransferTransactionInformation10()
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Enum PaymentMethod3Code
        CHK
        TRF
        TRA
    End Enum

    ''' <summary>SvcLvl, LclInstrm and CtgyPurp each carry a code (Cd).</summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PaymentTypeInformation19
        ''' <summary>
        ''' Each member is left out while Nothing, so a block may carry any subset of the three.
        ''' </summary>
        Public Property SvcLvl As ServiceLevel8Choice
        Public Property LclInstrm As LocalInstrument2Choice
        Public Property CtgyPurp As CategoryPurpose1Choice
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class ServiceLevel8Choice
        ''' <summary>
        ''' There is a single XmlElement name and no choice identifier, so Item is always written as
        ''' Cd.
        ''' </summary>
        <XmlElement("Cd")>
        Public Property Item As String
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class LocalInstrument2Choice
        ''' <summary>
        ''' This uses the same shape: one code, written as Cd.
        ''' </summary>
        <XmlElement("Cd")>
        Public Property Item As String
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class CategoryPurpose1Choice
        ''' <summary>
        ''' This uses the same shape: one code, written as Cd.
        ''' </summary>
        <XmlElement("Cd")>
        Public Property Item As String
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class CreditTransferTransactionInformation10
        Public Property PmtId As PaymentIdentification1
        ''' <summary>
        ''' The transaction's own type information is written apart from the block's PmtTpInf.
        ''' </summary>
        Public Property PmtTpInf As PaymentTypeInformation19
        ''' <summary>
        ''' Item must be an ActiveOrHistoricCurrencyAndAmount, which comes out as InstdAmt; another
        ''' type fails on serialization.
        ''' </summary>
        Public Property Amt As AmountType3Choice
        ''' <summary>Always written: GeneraXML sets it on every transaction.</summary>
        Public Property ChrgBr As ChargeBearerType1Code
        Public Property CdtrAgt As BranchAndFinancialInstitutionIdentification4
        Public Property Cdtr As PartyIdentification32
        Public Property CdtrAcct As CashAccount16
        Public Property RmtInf As RemittanceInformation5
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PaymentIdentification1
        Public Property InstrId As String
        Public Property EndToEndId As String
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class AmountType3Choice
        <XmlElement("InstdAmt", GetType(ActiveOrHistoricCurrencyAndAmount))>
        Public Property Item As Object
    End Class

    ''' <summary>The amount's text as given, with the currency as attribute Ccy.</summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class ActiveOrHistoricCurrencyAndAmount
        ''' <summary>
        ''' Ccy goes on the InstdAmt element, and the text is whatever Value holds, with no number
        ''' formatting applied here.
        ''' </summary>
        <XmlAttribute()>
        Public Property Ccy As String
        <XmlText()>
        Public Property Value As String
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class RemittanceInformation5
        ''' <summary>
        ''' Each string is written as one Ustrd element.
        ''' </summary>
        <XmlElement("Ustrd")>
        Public Property Ustrd As String()
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PartyIdentification32
        Public Property Nm As String
        Public Property PstlAdr As PostalAddress6
        Public Property Id As Party6Choice
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PostalAddress6
        Public Property StrtNm As String
        ''' <summary>
        ''' This address has BldgNb and no AdrLine, written in the order StrtNm, BldgNb, PstCd,
        ''' TwnNm, Ctry.
        ''' </summary>
        Public Property BldgNb As String
        Public Property PstCd As String
        Public Property TwnNm As String
        Public Property Ctry As String
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class Party6Choice
        ''' <summary>
        ''' Only OrgId is mapped, so Item must hold an OrganisationIdentification4.
        ''' </summary>
        <XmlElement("OrgId", GetType(OrganisationIdentification4))>
        Public Property Item As Object
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class OrganisationIdentification4
        <XmlElement("Othr")>
        Public Property Othr As GenericOrganisationIdentification1()
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class GenericOrganisationIdentification1
        ''' <summary>
        ''' It holds only Id, so no scheme name is written.
        ''' </summary>
        Public Property Id As String
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class CashAccount16
        ''' <summary>
        ''' It holds only Id, with no currency element.
        ''' </summary>
        Public Property Id As AccountIdentification4Choice
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class AccountIdentification4Choice
        ''' <summary>
        ''' Item must be a String, and it is written as IBAN.
        ''' </summary>
        <XmlElement("IBAN", GetType(String))>
        Public Property Item As Object
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class BranchAndFinancialInstitutionIdentification4
        Public Property FinInstnId As FinancialInstitutionIdentification7
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class FinancialInstitutionIdentification7
        ''' <summary>
        ''' The BIC is plain text and is left out while Nothing.
        ''' </summary>
        Public Property BIC As String
    End Class
End Namespace
