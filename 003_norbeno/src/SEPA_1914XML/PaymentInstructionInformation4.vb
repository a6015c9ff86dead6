' Carries one payment-information block of a pain.008.001.02 direct-debit document for
' XmlSerializer. Each property reads and writes one private field, and each element takes the
' property's name. The optional value-type elements BtchBookg, CtrlSum and ChrgBr are written only
' when their Specified flag is True, and null references are left out. The serializer writes
' elements in the order the properties are declared, so reordering them changes the XML.
Imports System.Xml.Serialization

Namespace SEPA_1914XML
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")>
    Public Class PaymentInstructionInformation4

        Private pmtInfIdField As String

        Private pmtMtdField As PaymentMethod2Code

        Private btchBookgField As Boolean

        ''' <summary>
        ''' This flag is paired with btchBookgField, so a False booking value can still be written
        ''' on purpose.
        ''' </summary>
        Private btchBookgFieldSpecified As Boolean

        ''' <summary>
        ''' The transaction count is kept as text, not as a number.
        ''' </summary>
        Private nbOfTxsField As String

        Private ctrlSumField As Decimal

        Private ctrlSumFieldSpecified As Boolean

        Private pmtTpInfField As PaymentTypeInformation20

        ''' <summary>
        ''' Only the date part of this value reaches the XML.
        ''' </summary>
        Private reqdColltnDtField As Date

        Private cdtrField As PartyIdentification32

        Private cdtrAcctField As CashAccount16

        Private cdtrAgtField As BranchAndFinancialInstitutionIdentification4

        Private cdtrAgtAcctField As CashAccount16

        Private ultmtCdtrField As PartyIdentification32

        Private chrgBrField As ChargeBearerType1Code

        Private chrgBrFieldSpecified As Boolean

        Private chrgsAcctField As CashAccount16

        Private chrgsAcctAgtField As BranchAndFinancialInstitutionIdentification4

        Private cdtrSchmeIdField As PartyIdentification32

        ''' <summary>
        ''' Holds the block's transactions, which are written as repeated elements.
        ''' </summary>
        Private drctDbtTxInfField() As DirectDebitTransactionInformation9

        Public Property PmtInfId() As String
            Get
                Return Me.pmtInfIdField
            End Get
            Set(value As String)
                Me.pmtInfIdField = value
            End Set
        End Property

        ''' <summary>
        ''' PmtMtd is an enum with no Specified flag, so it is always written, even when it still
        ''' holds its default value.
        ''' </summary>
        Public Property PmtMtd() As PaymentMethod2Code
            Get
                Return Me.pmtMtdField
            End Get
            Set(value As PaymentMethod2Code)
                Me.pmtMtdField = value
            End Set
        End Property

        ''' <summary>
        ''' BtchBookg is written only while BtchBookgSpecified is True; with the flag set, a False
        ''' value still appears as false.
        ''' </summary>
        Public Property BtchBookg() As Boolean
            Get
                Return Me.btchBookgField
            End Get
            Set(value As Boolean)
                Me.btchBookgField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML; the serializer only reads it to decide whether
        ''' BtchBookg is written.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property BtchBookgSpecified() As Boolean
            Get
                Return Me.btchBookgFieldSpecified
            End Get
            Set(value As Boolean)
                Me.btchBookgFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The count is typed as String, so callers convert it: Utilidades assigns an Integer 3,
        ''' which is stored as "3".
        ''' </summary>
        Public Property NbOfTxs() As String
            Get
                Return Me.nbOfTxsField
            End Get
            Set(value As String)
                Me.nbOfTxsField = value
            End Set
        End Property

        ''' <summary>
        ''' CtrlSum is a Decimal, so amounts such as 10.01 keep exact cents, and it is written only
        ''' while CtrlSumSpecified is True.
        ''' </summary>
        Public Property CtrlSum() As Decimal
            Get
                Return Me.ctrlSumField
            End Get
            Set(value As Decimal)
                Me.ctrlSumField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML; the serializer reads it to decide whether
        ''' CtrlSum is written.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property CtrlSumSpecified() As Boolean
            Get
                Return Me.ctrlSumFieldSpecified
            End Get
            Set(value As Boolean)
                Me.ctrlSumFieldSpecified = value
            End Set
        End Property

        Public Property PmtTpInf() As PaymentTypeInformation20
            Get
                Return Me.pmtTpInfField
            End Get
            Set(value As PaymentTypeInformation20)
                Me.pmtTpInfField = value
            End Set
        End Property

        ''' <summary>
        ''' DataType "date" makes the serializer write only the date part and drop the time. Because
        ''' Date is a value type with no Specified flag, the element is always written, even when it
        ''' was never set.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
        Public Property ReqdColltnDt() As Date
            Get
                Return Me.reqdColltnDtField
            End Get
            Set(value As Date)
                Me.reqdColltnDtField = value
            End Set
        End Property

        Public Property Cdtr() As PartyIdentification32
            Get
                Return Me.cdtrField
            End Get
            Set(value As PartyIdentification32)
                Me.cdtrField = value
            End Set
        End Property

        Public Property CdtrAcct() As CashAccount16
            Get
                Return Me.cdtrAcctField
            End Get
            Set(value As CashAccount16)
                Me.cdtrAcctField = value
            End Set
        End Property

        Public Property CdtrAgt() As BranchAndFinancialInstitutionIdentification4
            Get
                Return Me.cdtrAgtField
            End Get
            Set(value As BranchAndFinancialInstitutionIdentification4)
                Me.cdtrAgtField = value
            End Set
        End Property

        ''' <summary>
        ''' Utilidades never sets CdtrAgtAcct, UltmtCdtr, ChrgsAcct or ChrgsAcctAgt, so they stay
        ''' Nothing and their elements are left out.
        ''' </summary>
        Public Property CdtrAgtAcct() As CashAccount16
            Get
                Return Me.cdtrAgtAcctField
            End Get
            Set(value As CashAccount16)
                Me.cdtrAgtAcctField = value
            End Set
        End Property

        Public Property UltmtCdtr() As PartyIdentification32
            Get
                Return Me.ultmtCdtrField
            End Get
            Set(value As PartyIdentification32)
                Me.ultmtCdtrField = value
            End Set
        End Property

        ''' <summary>
        ''' The ChrgBr enum is written only while ChrgBrSpecified is True.
        ''' </summary>
        Public Property ChrgBr() As ChargeBearerType1Code
            Get
                Return Me.chrgBrField
            End Get
            Set(value As ChargeBearerType1Code)
                Me.chrgBrField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML; the serializer reads it to decide whether
        ''' ChrgBr is written.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ChrgBrSpecified() As Boolean
            Get
                Return Me.chrgBrFieldSpecified
            End Get
            Set(value As Boolean)
                Me.chrgBrFieldSpecified = value
            End Set
        End Property

        Public Property ChrgsAcct() As CashAccount16
            Get
                Return Me.chrgsAcctField
            End Get
            Set(value As CashAccount16)
                Me.chrgsAcctField = value
            End Set
        End Property

        Public Property ChrgsAcctAgt() As BranchAndFinancialInstitutionIdentification4
            Get
                Return Me.chrgsAcctAgtField
            End Get
            Set(value As BranchAndFinancialInstitutionIdentification4)
                Me.chrgsAcctAgtField = value
            End Set
        End Property

        Public Property CdtrSchmeId() As PartyIdentification32
            Get
                Return Me.cdtrSchmeIdField
            End Get
            Set(value As PartyIdentification32)
                Me.cdtrSchmeIdField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlElement on the array writes each transaction as its own DrctDbtTxInf element directly
        ''' inside the block, with no wrapping element. A Nothing array writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DrctDbtTxInf")>
        Public Property DrctDbtTxInf() As DirectDebitTransactionInformation9()
            Get
                Return Me.drctDbtTxInfField
            End Get
            Set(value As DirectDebitTransactionInformation9())
                Me.drctDbtTxInfField = value
            End Set
        End Property
    End Class
End Namespace
