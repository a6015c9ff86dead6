Imports System.Xml.Serialization

Namespace SEPA_1914XML
    ''' <summary>
    ''' pain.008.001.02: one receipt of a payment block, with the types it is made of and those of
    ''' PaymentInstructionInformation4. Only the members GeneraFichero19_14xml fills, in schema order.
    ''' </summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class DirectDebitTransactionInformation9
        ''' <summary>
        ''' None of these members sets an Order, so the element order comes from the order of
        ''' declaration; insert a new member at its place in the schema.
        ''' </summary>
        Public Property PmtId As PaymentIdentification1
        ''' <summary>
        ''' XmlSerializer writes the Decimal with invariant formatting, so the amount uses a point
        ''' whatever the culture.
        ''' </summary>
        Public Property InstdAmt As ActiveOrHistoricCurrencyAndAmount
        Public Property DrctDbtTx As DirectDebitTransaction6
        Public Property DbtrAgt As BranchAndFinancialInstitutionIdentification4
        ''' <summary>
        ''' Dbtr reuses the party type of the group header: a name plus an optional address and ID.
        ''' </summary>
        Public Property Dbtr As PartyIdentification32
        ''' <summary>
        ''' DbtrAcct holds the debtor's IBAN; a member left as Nothing is not written.
        ''' </summary>
        Public Property DbtrAcct As CashAccount16
        Public Property Purp As Purpose2Choice
        Public Property RmtInf As RemittanceInformation5
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PaymentIdentification1
        ''' <summary>
        ''' Both are plain text, and either one is left out while Nothing.
        ''' </summary>
        Public Property InstrId As String
        Public Property EndToEndId As String
    End Class

    ''' <summary>An amount written as its text, with the currency as attribute Ccy.</summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class ActiveOrHistoricCurrencyAndAmount
        ''' <summary>
        ''' Ccy goes on the InstdAmt element as an attribute and Value becomes its text, giving one
        ''' element with no children.
        ''' </summary>
        <XmlAttribute()>
        Public Property Ccy As String
        <XmlText()>
        Public Property Value As Decimal
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class DirectDebitTransaction6
        Public Property MndtRltdInf As MandateRelatedInformation6
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class MandateRelatedInformation6
        Public Property MndtId As String
        ''' <summary>
        ''' DataType date writes only the calendar date and drops the time part.
        ''' </summary>
        <XmlElement(DataType:="date")>
        Public Property DtOfSgntr As Date
        ''' <summary>DtOfSgntr is written only while this is True.</summary>
        <XmlIgnore()>
        Public Property DtOfSgntrSpecified As Boolean
        ''' <summary>
        ''' AmdmntInd has no Specified partner, so it is always written, as false when never set.
        ''' </summary>
        Public Property AmdmntInd As Boolean
    End Class

    ''' <summary>Item is written as Cd or as Prtry, as ItemElementName says.</summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class Purpose2Choice
        ''' <summary>
        ''' XmlChoiceIdentifier takes the element name from ItemElementName. Left unset, that is Cd,
        ''' the enum's first member, so Item is written as Cd unless Prtry is chosen.
        ''' </summary>
        <XmlElement("Cd", GetType(String)), XmlElement("Prtry", GetType(String)),
         XmlChoiceIdentifier("ItemElementName")>
        Public Property Item As String
        <XmlIgnore()>
        Public Property ItemElementName As ItemChoiceType8
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class RemittanceInformation5
        ''' <summary>
        ''' Each string becomes its own Ustrd element with no wrapper, and a Nothing array writes
        ''' none.
        ''' </summary>
        <XmlElement("Ustrd")>
        Public Property Ustrd As String()
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PaymentTypeInformation20
        Public Property LclInstrm As LocalInstrument2Choice
        ''' <summary>
        ''' SeqTp is written as its member name, such as RCUR.
        ''' </summary>
        Public Property SeqTp As SequenceType1Code
        ''' <summary>SeqTp is written only while this is True.</summary>
        <XmlIgnore()>
        Public Property SeqTpSpecified As Boolean
        Public Property CtgyPurp As CategoryPurpose1Choice
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class CashAccount16
        ''' <summary>
        ''' Ccy follows Id and is left out while Nothing.
        ''' </summary>
        Public Property Id As AccountIdentification4Choice
        Public Property Ccy As String
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class AccountIdentification4Choice
        ''' <summary>
        ''' Only the IBAN element is mapped, so Item must hold a String; another type fails when
        ''' serialized.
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
        Public Property BIC As String
    End Class
End Namespace
