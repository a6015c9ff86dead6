Imports System.Xml.Serialization

Namespace SEPA_3414

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.001.001.03")> _
Public Enum AddressType2Code
    ''' <remarks/>
    ADDR
    ''' <remarks/>
    PBOX
    ''' <remarks/>
    HOME
    ''' <remarks/>
    BIZZ
    ''' <remarks/>
    MLTO
    ''' <remarks/>
    DLVY
End Enum

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.001.001.03")> _
Public Enum Authorisation1Code
    ''' <summary>
    ''' XmlSerializer writes the member name as the element text, so each name must stay the exact
    ''' pain.001.001.03 code. These enums share names with the pain.008 ones in norbeno.SEPA_1914XML.
    ''' They are still distinct types, bound to another XML namespace.
    ''' </summary>
    AUTH
    FDET
    FSUM
    ILEV
End Enum

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.001.001.03")> _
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

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.001.001.03")> _
Public Enum ChargeBearerType1Code
    ''' <remarks/>
    DEBT
    ''' <remarks/>
    CRED
    ''' <remarks/>
    SHAR
    ''' <remarks/>
    SLEV
End Enum

End Namespace
