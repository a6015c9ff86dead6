Imports System.Xml.Serialization

Namespace SEPA_1914XML
    ''' <summary>
    ''' pain.008.001.02 (SEPA direct debit initiation): the root, the group header and the parties.
    ''' Only the members GeneraFichero19_14xml fills are declared, in the schema's element order.
    ''' </summary>
    Friend Module Esquema1914
        ''' <summary>
        ''' Every type here names this namespace in its XmlType, so all elements under Document
        ''' share it.
        ''' </summary>
        Public Const NS As String = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"
    End Module

    <Serializable(), XmlType([Namespace]:=NS), XmlRoot("Document", [Namespace]:=NS, IsNullable:=False)>
    Public Class Document
        Public Property CstmrDrctDbtInitn As CustomerDirectDebitInitiationV02
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class CustomerDirectDebitInitiationV02
        Public Property GrpHdr As GroupHeader39
        ''' <summary>
        ''' Each block becomes a PmtInf sibling after GrpHdr, with no wrapping element.
        ''' </summary>
        <XmlElement("PmtInf")>
        Public Property PmtInf As PaymentInstructionInformation4()
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class GroupHeader39
        Public Property MsgId As String
        ''' <summary>
        ''' With no DataType, CreDtTm is written as an xs:dateTime that carries both date and time.
        ''' </summary>
        Public Property CreDtTm As Date
        ''' <summary>
        ''' The transaction count travels as text.
        ''' </summary>
        Public Property NbOfTxs As String
        ''' <summary>
        ''' As a Decimal it is written with a point as separator in any culture.
        ''' </summary>
        Public Property CtrlSum As Decimal
        ''' <summary>CtrlSum is written only while this is True.</summary>
        <XmlIgnore()>
        Public Property CtrlSumSpecified As Boolean
        Public Property InitgPty As PartyIdentification32
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PartyIdentification32
        ''' <summary>
        ''' Each member is left out while Nothing, so a party can carry only Nm.
        ''' </summary>
        Public Property Nm As String
        Public Property PstlAdr As PostalAddress6
        Public Property Id As Party6Choice
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PostalAddress6
        Public Property StrtNm As String
        Public Property PstCd As String
        Public Property TwnNm As String
        Public Property Ctry As String
        ''' <summary>
        ''' Each line is a separate AdrLine element, written after Ctry.
        ''' </summary>
        <XmlElement("AdrLine")>
        Public Property AdrLine As String()
    End Class

    ''' <summary>An organisation (OrgId) or a person (PrvtId), told apart by the type of Item.</summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class Party6Choice
        ''' <summary>
        ''' The runtime type of Item picks the element: an OrganisationIdentification4 writes OrgId
        ''' and a PersonIdentification5 writes PrvtId. Any other type fails on serialization.
        ''' </summary>
        <XmlElement("OrgId", GetType(OrganisationIdentification4)),
         XmlElement("PrvtId", GetType(PersonIdentification5))>
        Public Property Item As Object
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class OrganisationIdentification4
        ''' <summary>
        ''' Each entry is its own Othr element.
        ''' </summary>
        <XmlElement("Othr")>
        Public Property Othr As GenericOrganisationIdentification1()
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class GenericOrganisationIdentification1
        Public Property Id As String
        Public Property SchmeNm As OrganisationIdentificationSchemeName1Choice
    End Class

    ''' <summary>Item is written as Cd or as Prtry, as ItemElementName says.</summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class OrganisationIdentificationSchemeName1Choice
        ''' <summary>
        ''' The element name comes from ItemElementName, which is Cd, the first enum member, when
        ''' left unset.
        ''' </summary>
        <XmlElement("Cd", GetType(String)), XmlElement("Prtry", GetType(String)),
         XmlChoiceIdentifier("ItemElementName")>
        Public Property Item As String
        <XmlIgnore()>
        Public Property ItemElementName As ItemChoiceType
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PersonIdentification5
        <XmlElement("Othr")>
        Public Property Othr As GenericPersonIdentification1()
    End Class

    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class GenericPersonIdentification1
        Public Property Id As String
        Public Property SchmeNm As PersonIdentificationSchemeName1Choice
    End Class

    ''' <summary>Item is written as Cd or as Prtry, as ItemElementName says.</summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Class PersonIdentificationSchemeName1Choice
        ''' <summary>
        ''' As with the organisation scheme, an unset ItemElementName writes Cd.
        ''' </summary>
        <XmlElement("Cd", GetType(String)), XmlElement("Prtry", GetType(String)),
         XmlChoiceIdentifier("ItemElementName")>
        Public Property Item As String
        <XmlIgnore()>
        Public Property ItemElementName As ItemChoiceType1
    End Class

    ''' <summary>The element names a choice's Item can take; the member name is the element name.</summary>
    <Serializable(), XmlType([Namespace]:=NS, IncludeInSchema:=False)>
    Public Enum ItemChoiceType
        ''' <summary>
        ''' Cd and Prtry match the two names in each choice's XmlElement attributes, and renaming a
        ''' member breaks that match.
        ''' </summary>
        Cd
        Prtry
    End Enum

    ''' <summary>
    ''' Each choice class uses its own enum with the same two names, so the enums are not
    ''' interchangeable.
    ''' </summary>
    <Serializable(), XmlType([Namespace]:=NS, IncludeInSchema:=False)>
    Public Enum ItemChoiceType1
        Cd
        Prtry
    End Enum

    ''' <summary>
    ''' These carry the same two element names as the other choice enums.
    ''' </summary>
    <Serializable(), XmlType([Namespace]:=NS, IncludeInSchema:=False)>
    Public Enum ItemChoiceType5
        Cd
        Prtry
    End Enum

    <Serializable(), XmlType([Namespace]:=NS, IncludeInSchema:=False)>
    Public Enum ItemChoiceType6
        Cd
        Prtry
    End Enum

    <Serializable(), XmlType([Namespace]:=NS, IncludeInSchema:=False)>
    Public Enum ItemChoiceType8
        Cd
        Prtry
    End Enum

    ''' <summary>
    ''' The code is written by member name. FRST is value 0, so an unset SeqTp holds FRST.
    ''' </summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Enum SequenceType1Code
        FRST
        RCUR
        FNAL
        OOFF
    End Enum

    ''' <summary>
    ''' DD is the only member, so every value written is DD.
    ''' </summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Enum PaymentMethod2Code
        DD
    End Enum

    ''' <summary>
    ''' DEBT is value 0, the value of an unset field of this type.
    ''' </summary>
    <Serializable(), XmlType([Namespace]:=NS)>
    Public Enum ChargeBearerType1Code
        DEBT
        CRED
        SHAR
        SLEV
    End Enum
End Namespace
