' Holds one beneficiary of a SEPA3414 transfer: tax id, account, name, purpose and payment ids,
' with the amount kept as a Double.
Namespace SEPA3414
    Public Class Beneficiario
        Public Property CIF As String
        Public Property ImporteTransferencia As Double
        Public Property IdentificacionPago As String
        Public Property IdentificacionPagoFichero As String
        Public Property IBAN As String
        Public Property BIC As String
        Public Property NOMBRE As String
        Public Property Proposito As String
    End Class
End Namespace
