Imports norbeno.Datos

Namespace Bancos

''' <summary>
''' Código ISO-20022 (Version 5 , Published November 2008) para las distintas categorías de propósito de los pagos, 
''' ver http://www.iso20022.org/external_code_list.page y 
''' http://www.iso20022.org/payments_messages.page (ExternalCategoryPurposeCodes)
''' </summary>
''' <remarks></remarks>
Public Enum CategoriaPropositoEnum
    ''' <summary>
    ''' Values follow declaration order, from CASH = 0 to WHLD = 21, and CASH is also what an unset
    ''' variable holds. Inserting or reordering a member changes the integer of every member after
    ''' it.
    ''' </summary>
    CASH    'CashManagementTransfer        Transferencia de gestiones de balance de efectivo
    CCRD    'CreditCardPayment             Pago mediante tarjeta de crédito
    CORT    'TradeSettlementPayment        Asentamiento de pagos basados en transacciones de bienes o servicios
    DCRD    'DebitCardPayment              Pago mediante tarjeta de débito
    DIVI    'Dividend                      Pago de dividendos
    GOVT    'GovernmentPayment             Pago gubernamental
    HEDG    'HedgingTransfer               Datos relacionados con especificas transferencias que cubren posibles
    '                                          devaluaciones, cambios en indices, etc, de otros valores o servicios
    ICCP    'IncomeTaxCollectionCorporatePayment  pago de impuestos de empresas
    IDCP    'IncomeTaxCollectionIndividualPayment pago de impuestos de individuos
    INTC    'IntraCompanyPayment           Pagos entre empresas del mismo grupo
    INTE    'Interest                      Pago de intereses
    LOAN    'LoanMonthlyPayment            Pago de cuotas mensuales de préstamo
    PENS    'PensionPayment                Pagos de pensiones
    SALA    'SalaryPayment                 Pagos de salarios
    SECU    'Securities                    Pagos de valores
    SSBE    'SocialSecurityBenefit
    SUPP    'SupplierPayment               Pago del cliente al proveedor
    TAXS    'TaxPayment                    Pago de impuestos de principio a fin 
    TRAD    'TradeServicesPurchase         Pago por la compra de servicios relacionados con transacciones 
    '                                          entre el comprador y el vendedor
    TREA    'TreasuryPayment               Pago de los datos relacionados con una transacción de tesorería 
    '                                          (inversión de efectivo, swaps, aktien)
    VATX    'ValueAddedTaxPayment          Impuesto sobre las ventas de principio a fin 
    WHLD    'WithHolding                   Deducción de impuestos
End Enum

''' <summary>
''' Código ISO-20022 (Version 2.6 previo a la V3) para los tipos de adeudo SEPA, 
''' ver http://www.iso20022.org/external_code_list.page y 
''' http://www.iso20022.org/payments_messages.page (ExternalSequenceTypeCodes)
''' </summary>
''' <remarks></remarks>
Public Enum TiposAdeudosEnum As Integer
    ''' <summary>
    ''' The explicit values fix the integer each code converts to, whatever the declaration order.
    ''' FNAL = 0 is what an unassigned variable of this type holds. Member names are the four-letter
    ''' codes themselves, so ToString yields the code text.
    ''' </summary>
    FNAL = 0    'Final
    FRST = 1    'Primero
    OOFF = 2    'Uno-Offf (TIPO INEXISTENTE EN GESTIÓN EN METÁLICO DESDE ENTRADA EN VIGOR GESTIÓN SEPA, DIC 2013)
    RCUR = 3    'Recurrente
End Enum


End Namespace
