' Holds a SEPA bank account and derives its Spanish bank code from the IBAN.
Imports norbeno.Extensiones

Namespace Bancos.SEPA
Public Class CuentaBancaria

    Public Property BIC As String

    Public Property IBAN As String

    Public ReadOnly Property EntidadBancariaEspaña As String
        Get
            ' Only a 24-character IBAN starting with ES qualifies, and characters 4 to 7 come
            ' right after the country code and check digits; any other IBAN gives an empty string.
            If IBAN.NothingAVacio.Length = 24 AndAlso IBAN.Substring(0, 2) = "ES" Then
                Return IBAN.Substring(4, 4)
            End If
            Return ""
        End Get
    End Property

End Class
End Namespace
