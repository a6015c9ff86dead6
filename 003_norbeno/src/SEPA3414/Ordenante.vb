' Holds the ordering party of a SEPA3414 transfer: tax id, name, postal address, IBAN, BIC and
' SUFIJO, with ENELMISMODIA starting as False.
Namespace SEPA3414
    Public Class Ordenante
        Public Property CIF As String
        Public Property NOMBRE As String
        Public Property DOMICILIO As String
        Public Property NUMERO As String
        Public Property CPO As String
        Public Property CIUDAD As String
        Public Property PAIS As String
        Public Property IBAN As String
        Public Property BIC As String
        Public Property SUFIJO As String

        Public Property ENELMISMODIA As Boolean = False
    End Class
End Namespace
