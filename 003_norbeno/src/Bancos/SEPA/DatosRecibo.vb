' Describes one receipt of a SEPA direct debit: mandate, debtor name, address and identity, debit
' account, debit type, purpose, amount and concept, plus details of the ultimate creditor and the
' account holder. CamposOpcionales carries the account holder's name and address as a separate
' object that each receipt creates for itself.
Namespace Bancos.SEPA
Public Class DatosRecibo

    Public Property CodigoReferencia As String
    Public Property CodigoReferenciaMandato As String
    Public Property FechaMandato As Date
    Public Property NombreDeudor As String

    Public Property DireccionDeudor1 As String
    Public Property DireccionDeudor2 As String
    Public Property DireccionDeudor3 As String

    Public Property CodigoPaisDeudor As String

    Public Property TipoIdentificacionDeudor As String
    Public Property IdentificacionDeudor As String
    Public Property IdentificacionDeudorEmisorCodigo As String

    ''' <summary>
    ''' Created empty along with the receipt, so the debtor's IBAN and BIC can be assigned straight
    ''' away.
    ''' </summary>
    Public Property CuentaAdeudo As New CuentaBancaria
    Public Property TipoAdeudo As TiposAdeudosEnum
    Public Property CategoriaProposito As CategoriaPropositoEnum
    Public Property Importe As Double

    ''' <summary>
    ''' Also created with the receipt, so the optional holder fields can be filled without a null
    ''' check.
    ''' </summary>
    Public Property CamposOpcionales As New CamposOpcionales


    Public Property PropositoAdeudo As String
    Public Property Concepto As String

    Public Property Libre As String

    Public Property NombreUltimoAcreedor As String

    Public Property TipoIdentificacionUltimoAcreedor As String
    Public Property IdentificacionUltimoAcreedor As String
    Public Property IdentificacionUltimoAcreedorEmisorCodigo As String


    Public Property NombreTitularDomiciliacion As String

    Public Property TITitularDomiciliacion As String
    Public Property IdentificacionTitularDomiciliacion As String
    Public Property IdentificacionTitularDomiciliacionEmisorCodigo As String
    Public Property Libre2 As String


End Class

''' <summary>
''' Holds the account owner's name, address, town and postal code as strings.
''' </summary>
Public Class CamposOpcionales

    Public Property NombreTitularCuenta As String
    Public Property DomicilioTitularCuenta As String
    Public Property PlazaDomicilioTitularCuenta As String
    Public Property CodigoPostalTitularCuenta As String

End Class
End Namespace
