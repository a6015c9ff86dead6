' Maps a local instrument to XML as either a Cd or a Prtry element holding one string.
' ItemElementName picks the tag, so Utilidades setting Cd with "CORE" produces <Cd>CORE</Cd>.
Imports System.Xml.Serialization

Namespace SEPA_1914XML
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:iso:std:iso:20022:tech:xsd:pain.008.001.02")>
    Public Class LocalInstrument2Choice

        Private itemField As String

        Private itemElementNameField As ItemChoiceType5

        ''' <summary>
        ''' XmlChoiceIdentifier links Item to ItemElementName. The selector's ItemChoiceType5 value
        ''' decides which of the two listed tags is written.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Cd", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("Prtry", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")>
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set(value As String)
                Me.itemField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the selector out of the XML, because it only chooses the tag for Item.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property ItemElementName() As ItemChoiceType5
            Get
                Return Me.itemElementNameField
            End Get
            Set(value As ItemChoiceType5)
                Me.itemElementNameField = value
            End Set
        End Property
    End Class
End Namespace
