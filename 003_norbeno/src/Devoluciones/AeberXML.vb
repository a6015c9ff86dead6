Namespace Devoluciones

''' <summary>
''' These are distinct from the same-named enums in norbeno.SEPA_1914XML and norbeno.SEPA_3414. The
''' members are in the same order, so the integers agree, but the XML namespace here is
''' pain.002.001.03. Member names are written as element text.
''' </summary>
<Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.6.81.0")>
<System.Xml.Serialization.XmlType([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.002.001.03")>
Public Enum DocumentType3Code
    RADM
    RPIN
    FXDR
    DISP
    PUOR
    SCOR
End Enum

<Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.6.81.0")>
<System.Xml.Serialization.XmlType([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.002.001.03")>
Public Enum DocumentType5Code
    MSIN
    CNFA
    DNFA
    CINV
    CREN
    DEBN
    HIRI
    SBIN
    CMCN
    SOAC
    DISP
    BOLD
    VCHR
    AROI
    TSUT
End Enum

<Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.6.81.0")>
<System.Xml.Serialization.XmlType([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.002.001.03")>
Public Enum AddressType2Code
    ADDR
    PBOX
    HOME
    BIZZ
    MLTO
    DLVY
End Enum

<Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.6.81.0")>
<System.Xml.Serialization.XmlType([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.002.001.03")>
Public Enum Frequency1Code
    ''' <remarks/>
    YEAR
    ''' <remarks/>
    MNTH
    ''' <remarks/>
    QURT
    ''' <remarks/>
    MIAN
    ''' <remarks/>
    WEEK
    ''' <remarks/>
    DAIL
    ''' <remarks/>
    ADHO
    ''' <remarks/>
    INDA
End Enum

<Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.6.81.0")>
<System.Xml.Serialization.XmlType([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.002.001.03")>
Public Enum TransactionIndividualStatus3Code
    ''' <summary>
    ''' Individual status has no RCVD or PART; only the group status has them, so positions differ.
    ''' RJCT is 1 here and 3 in TransactionGroupStatus3Code. Convert between the two by name, not by
    ''' integer. RCVD and PART have no individual counterpart.
    ''' </summary>
    ACTC
    RJCT
    PDNG
    ACCP
    ACSP
    ACSC
    ACWC
End Enum

<Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.6.81.0")>
<System.Xml.Serialization.XmlType([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.002.001.03")>
Public Enum TransactionGroupStatus3Code
    ACTC
    RCVD
    PART
    RJCT
    PDNG
    ACCP
    ACSP
    ACSC
    ACWC
End Enum

<Serializable()>
<System.CodeDom.Compiler.GeneratedCode("xsd", "4.6.81.0")>
<System.Xml.Serialization.XmlType([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.002.001.03")>
Public Enum CashAccountType4Code
    ''' <remarks/>
    CASH
    ''' <remarks/>
    [CHAR]
    ''' <remarks/>
    COMM
    ''' <remarks/>
    TAXE
    ''' <remarks/>
    CISH
    ''' <remarks/>
    TRAS
    ''' <remarks/>
    SACC
    ''' <remarks/>
    CACC
    ''' <remarks/>
    SVGS
    ''' <remarks/>
    ONDP
    ''' <remarks/>
    MGLD
    ''' <remarks/>
    NREX
    ''' <remarks/>
    MOMA
    ''' <remarks/>
    LOAN
    ''' <remarks/>
    SLRY
    ''' <remarks/>
    ODFT
End Enum

End Namespace
