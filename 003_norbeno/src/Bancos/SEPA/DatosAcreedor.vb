' Groups a SEPA direct-debit creditor's identity, payee account, procedure, collection date and
' address together with the receipts to collect, and only holds data.
Namespace Bancos.SEPA
Public Class DatosAcreedor

    Public Property Nombre As String
    Public Property NIF As String

    Public Property Sufijo As String
    ''' <summary>
    ''' Starts as an empty CuentaBancaria, so its IBAN and BIC can be set without creating the
    ''' account first.
    ''' </summary>
    Public Property CuentaAbono As New CuentaBancaria
    Public Property Procedimiento As String
    Public Property FechaCobro As Date


    Public Property Direccion As String
    Public Property CodigoPostal As String
    Public Property Municipio As String
    Public Property Provincia As String
    Public Property CodigoPais As String

    ''' <summary>
    ''' Begins as an empty list, and each DatosRecibo added to it is collected under this creditor.
    ''' </summary>
    Public Property DatosRecibo As New List(Of DatosRecibo)


    ' 21/08/2017
    ' cuando son desde workflow
    Public Property Libre1 As String
    Public Property Libre2 As String


    ' razones sociales (otra empresa)
    Public Property DOMICILIO As String
    Public Property NUMERO As String
    Public Property CPO As String
    Public Property CIUDAD As String
    Public Property PAIS As String


End Class
End Namespace
