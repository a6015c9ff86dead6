' Builds a SEPA direct-debit initiation document from a DatosFichero and writes it to a file as
' XML. The header names the presenter, and each entry of Datos.Acreedores becomes one
' payment-information block holding one transaction per receipt. The receipt count and amount
' total are gathered across blocks in i and TotalRemesa and are set on the header only after the
' loop. The finished object tree goes to norbeno.Utilidades.Serializar at the very end, so an
' exception raised while building means the XML is never written.
Imports norbeno.Bancos.SEPA
Imports norbeno.SEPA_1914XML

Namespace SEPA1914xml
    Public Class Utilidades
        ''' <summary>
        ''' With Sobreescribir True, an existing FicheroXML is deleted before any data is read, so a
        ''' later failure leaves no file at that path. With Sobreescribir False, an existing file
        ''' stops the call before anything is built.
        ''' </summary>
        Public Shared Sub GeneraFichero19_14xml(ByVal Datos As DatosFichero, ByVal FicheroXML As String, Optional ByVal Sobreescribir As Boolean = True)
            ' i counts receipts over all creditors and TotalRemesa adds up the rounded block sums;
            ' both feed the header after the loop.
            Dim i As Integer
            Dim TotalRemesa As Decimal

            Try
                If Sobreescribir Then
                    If IO.File.Exists(FicheroXML) Then IO.File.Delete(FicheroXML)
                Else
                    If IO.File.Exists(FicheroXML) Then Throw New Exception("Fichero " & FicheroXML & " existente")
                End If

                Dim miD As New SEPA_1914XML.Document
                miD.CstmrDrctDbtInitn = New SEPA_1914XML.CustomerDirectDebitInitiationV02

                ' Cabecera del fichero
                miD.CstmrDrctDbtInitn.GrpHdr = New SEPA_1914XML.GroupHeader39
                ' The file reference is reused below in every block's PmtInfId.
                miD.CstmrDrctDbtInitn.GrpHdr.MsgId = Datos.ReferenciaIdentificativa.ToString
                ' The time the file is created, to the second.
                miD.CstmrDrctDbtInitn.GrpHdr.CreDtTm = CDate(Now.ToString("s"))

                ' The flag is raised here, but CtrlSum gets its value only after every block is
                ' built.
                miD.CstmrDrctDbtInitn.GrpHdr.CtrlSumSpecified = True
                miD.CstmrDrctDbtInitn.GrpHdr.InitgPty = New SEPA_1914XML.PartyIdentification32
                miD.CstmrDrctDbtInitn.GrpHdr.InitgPty.Nm = Datos.Presentador.Nombre
                miD.CstmrDrctDbtInitn.GrpHdr.InitgPty.Id = New SEPA_1914XML.Party6Choice

                ' The presenter gets a single identification: its NIF and Sufijo go through
                ' CalcularIdentificadorSEPA with "ES", and the scheme is given with the Cd choice
                ' as "CORE".
                Dim identificacionesPresentador(0) As SEPA_1914XML.GenericOrganisationIdentification1
                Dim OrganisationIdentificationSchemeName1Choice As New OrganisationIdentificationSchemeName1Choice
                OrganisationIdentificationSchemeName1Choice.Item = "CORE"
                OrganisationIdentificationSchemeName1Choice.ItemElementName = ItemChoiceType.Cd
                identificacionesPresentador(0) = New SEPA_1914XML.GenericOrganisationIdentification1 With {.Id = Bancos.Genericas.CalcularIdentificadorSEPA(Datos.Presentador.NIF, "ES", Datos.Presentador.Sufijo), .SchmeNm = OrganisationIdentificationSchemeName1Choice}
                miD.CstmrDrctDbtInitn.GrpHdr.InitgPty.Id.Item = New SEPA_1914XML.OrganisationIdentification4 With {.Othr = identificacionesPresentador}


                Dim tablaOrdenantes As New List(Of SEPA_1914XML.PaymentInstructionInformation4)
                Dim oPaymentInstructionInformation As SEPA_1914XML.PaymentInstructionInformation4
                Dim AcreedorActivo As New Bancos.SEPA.DatosAcreedor
                ' Each creditor produces one block. With no creditors the header ends up with
                ' NbOfTxs "0", CtrlSum 0 and an empty PmtInf array.
                For Each AcreedorActivo In Datos.Acreedores
                    oPaymentInstructionInformation = New SEPA_1914XML.PaymentInstructionInformation4
                    ' The id is built from the presenter's NIF with the fixed suffix "000",
                    ' followed by the file reference and, from the second block on, the block's
                    ' number, so that each block's id is unique.
                    oPaymentInstructionInformation.PmtInfId = Bancos.Genericas.CalcularIdentificadorSEPA(Datos.Presentador.NIF, "ES", "000") & "-" & Datos.ReferenciaIdentificativa.ToString
                    ' Worked ids: while the first block is built the list is empty, so its id ends
                    ' in "-REF". For the second block Count is 1, giving "-REF-2", and the third
                    ' gets "-REF-3".
                    If tablaOrdenantes.Count > 0 Then oPaymentInstructionInformation.PmtInfId &= "-" & (tablaOrdenantes.Count + 1).ToString

                    oPaymentInstructionInformation.PmtMtd = PaymentMethod2Code.DD
                    oPaymentInstructionInformation.BtchBookg = True
                    oPaymentInstructionInformation.BtchBookgSpecified = True
                    ' NbOfTxs is a String, so the Integer count is converted: for 3 receipts the
                    ' value is "3".
                    oPaymentInstructionInformation.NbOfTxs = AcreedorActivo.DatosRecibo.Count
                    ' The sum of the amounts as each is written, rounded one by one.
                    ' MidpointRounding.AwayFromZero rounds 12.345 to 12.35, where the default
                    ' banker's rounding would give 12.34.
                    oPaymentInstructionInformation.CtrlSum = Math.Round(AcreedorActivo.DatosRecibo.Sum(Function(x) Math.Round(x.Importe, 2, MidpointRounding.AwayFromZero)), 2, MidpointRounding.AwayFromZero)
                    oPaymentInstructionInformation.CtrlSumSpecified = True

                    i += AcreedorActivo.DatosRecibo.Count
                    ' TotalRemesa adds up values that are already rounded, so the header total
                    ' always equals the sum of the block totals. For example, two blocks of 10.005
                    ' each become 10.01 + 10.01 = 20.02.
                    TotalRemesa += oPaymentInstructionInformation.CtrlSum

                    oPaymentInstructionInformation.PmtTpInf = New SEPA_1914XML.PaymentTypeInformation20
                    ' Every block gets the same payment type: local instrument CORE, sequence RCUR
                    ' (SeqTpSpecified makes it be written) and category purpose TRAD.
                    oPaymentInstructionInformation.PmtTpInf.LclInstrm = New SEPA_1914XML.LocalInstrument2Choice With {.ItemElementName = ItemChoiceType5.Cd, .Item = "CORE"}
                    oPaymentInstructionInformation.PmtTpInf.SeqTpSpecified = True
                    oPaymentInstructionInformation.PmtTpInf.SeqTp = SequenceType1Code.RCUR
                    oPaymentInstructionInformation.PmtTpInf.CtgyPurp = New SEPA_1914XML.CategoryPurpose1Choice With {.ItemElementName = ItemChoiceType6.Cd, .Item = "TRAD"}

                    ' All blocks share one collection date, FechaCargo, and only its date part is
                    ' serialized.
                    oPaymentInstructionInformation.ReqdColltnDt = Datos.FechaCargo
                    oPaymentInstructionInformation.Cdtr = New SEPA_1914XML.PartyIdentification32
                    oPaymentInstructionInformation.Cdtr.Nm = AcreedorActivo.Nombre
                    oPaymentInstructionInformation.Cdtr.PstlAdr = New SEPA_1914XML.PostalAddress6
                    oPaymentInstructionInformation.Cdtr.PstlAdr.StrtNm = AcreedorActivo.Direccion
                    oPaymentInstructionInformation.Cdtr.PstlAdr.PstCd = AcreedorActivo.CodigoPostal
                    oPaymentInstructionInformation.Cdtr.PstlAdr.TwnNm = AcreedorActivo.Municipio
                    oPaymentInstructionInformation.Cdtr.PstlAdr.Ctry = AcreedorActivo.CodigoPais
                    oPaymentInstructionInformation.CdtrAcct = New SEPA_1914XML.CashAccount16
                    ' The creditor's account is given only by IBAN, in EUR, and its bank only by
                    ' BIC.
                    oPaymentInstructionInformation.CdtrAcct.Id = New SEPA_1914XML.AccountIdentification4Choice With {.Item = AcreedorActivo.CuentaAbono.IBAN}
                    oPaymentInstructionInformation.CdtrAcct.Ccy = "EUR"
                    oPaymentInstructionInformation.CdtrAgt = New SEPA_1914XML.BranchAndFinancialInstitutionIdentification4
                    oPaymentInstructionInformation.CdtrAgt.FinInstnId = New SEPA_1914XML.FinancialInstitutionIdentification7 With {.BIC = AcreedorActivo.CuentaAbono.BIC}

                    ' SLEV is written only because ChrgBrSpecified is set right after it.
                    oPaymentInstructionInformation.ChrgBr = SEPA_1914XML.ChargeBearerType1Code.SLEV
                    oPaymentInstructionInformation.ChrgBrSpecified = True
                    oPaymentInstructionInformation.CdtrSchmeId = New SEPA_1914XML.PartyIdentification32
                    oPaymentInstructionInformation.CdtrSchmeId.Id = New SEPA_1914XML.Party6Choice

                    ' The creditor scheme id uses the Prtry choice with "SEPA", unlike the
                    ' presenter's Cd "CORE". The id comes from the creditor's own NIF and Sufijo.
                    Dim identificacionesAcreedor(0) As SEPA_1914XML.GenericOrganisationIdentification1
                    Dim OrganisationIdentificationSchemeName1Choice2 As New OrganisationIdentificationSchemeName1Choice
                    OrganisationIdentificationSchemeName1Choice2.Item = "SEPA"
                    OrganisationIdentificationSchemeName1Choice2.ItemElementName = ItemChoiceType.Prtry
                    identificacionesAcreedor(0) = New SEPA_1914XML.GenericOrganisationIdentification1 With {.Id = Bancos.Genericas.CalcularIdentificadorSEPA(AcreedorActivo.NIF, "ES", AcreedorActivo.Sufijo), .SchmeNm = OrganisationIdentificationSchemeName1Choice2}
                    oPaymentInstructionInformation.CdtrSchmeId.Id.Item = New SEPA_1914XML.OrganisationIdentification4 With {.Othr = identificacionesAcreedor}

                    Dim tablaRecibos As New List(Of SEPA_1914XML.DirectDebitTransactionInformation9)
                    Dim oDirectDebitTransactionInformation As SEPA_1914XML.DirectDebitTransactionInformation9
                    ' Contador has no initializer, so VB keeps its value across passes of the
                    ' outer loop. Receipts are therefore numbered across all creditors: if the
                    ' first creditor has 3 receipts, the second creditor's first receipt is
                    ' numbered 4.
                    Dim Contador As Integer
                    Dim ReciboActivo As Bancos.SEPA.DatosRecibo
                    For Each ReciboActivo In AcreedorActivo.DatosRecibo
                        Contador += 1
                        oDirectDebitTransactionInformation = New SEPA_1914XML.DirectDebitTransactionInformation9
                        ' The "hh" format is a 12-hour clock, so 14:05:09 becomes "020509".
                        ' Contador 7 is padded to "0007", and counts above 9999 come out longer
                        ' than four digits. Now is read again for every receipt, so InstrId
                        ' timestamps can differ within one block.
                        oDirectDebitTransactionInformation.PmtId = New SEPA_1914XML.PaymentIdentification1 With {.InstrId = Now.ToString("yyyyMMddhhmmss") & "-" & Contador.ToString.PadLeft(4, "0"), .EndToEndId = ReciboActivo.CodigoReferencia}
                        ' Each amount is rounded on its own, as in the block CtrlSum.
                        oDirectDebitTransactionInformation.InstdAmt = New SEPA_1914XML.ActiveOrHistoricCurrencyAndAmount With {.Ccy = "EUR", .Value = Math.Round(ReciboActivo.Importe, 2, MidpointRounding.AwayFromZero)}
                        ' The mandate is given by reference and signing date, and is always marked
                        ' as not amended.
                        oDirectDebitTransactionInformation.DrctDbtTx = New SEPA_1914XML.DirectDebitTransaction6 With {.MndtRltdInf = New SEPA_1914XML.MandateRelatedInformation6 With {.MndtId = ReciboActivo.CodigoReferenciaMandato,
                                                                                                                                                                                            .DtOfSgntr = ReciboActivo.FechaMandato,
                                                                                                                                                                                            .DtOfSgntrSpecified = True, .AmdmntInd = False}}

                        oDirectDebitTransactionInformation.DbtrAgt = New SEPA_1914XML.BranchAndFinancialInstitutionIdentification4 With {.FinInstnId = New FinancialInstitutionIdentification7 With {.BIC = ReciboActivo.CuentaAdeudo.BIC}}

                        oDirectDebitTransactionInformation.Dbtr = New SEPA_1914XML.PartyIdentification32
                        oDirectDebitTransactionInformation.Dbtr.Nm = ReciboActivo.NombreTitularDomiciliacion
                        ' Nm is assigned before this check. A receipt whose holder name fails it
                        ' aborts the whole file with an exception that names the receipt's
                        ' CodigoReferencia.
                        If Extensiones.StringExtensions.NothingAVacio(ReciboActivo.NombreTitularDomiciliacion) = "" Then Throw New Exception("El recibo " & ReciboActivo.CodigoReferencia & " No tiene nombre del titular de la cuenta.")

                        oDirectDebitTransactionInformation.Dbtr.PstlAdr = New SEPA_1914XML.PostalAddress6
                        ' Every debtor's country is fixed to "ES".
                        oDirectDebitTransactionInformation.Dbtr.PstlAdr.Ctry = "ES"
                        ' The address lines are written only if the first line is non-empty. The
                        ' array grows to the highest line that is present, so lines "A", "" and
                        ' "C" give {"A", Nothing, "C"}.
                        If ReciboActivo.DireccionDeudor1 <> "" Then
                            Dim linea(0) As String
                            linea(0) = ReciboActivo.DireccionDeudor1
                            If ReciboActivo.DireccionDeudor2 <> "" Then
                                ReDim Preserve linea(1)
                                linea(1) = ReciboActivo.DireccionDeudor2
                            End If
                            If ReciboActivo.DireccionDeudor3 <> "" Then
                                ReDim Preserve linea(2)
                                linea(2) = ReciboActivo.DireccionDeudor3
                            End If
                            oDirectDebitTransactionInformation.Dbtr.PstlAdr.AdrLine = linea
                        End If
                        oDirectDebitTransactionInformation.Dbtr.Id = New SEPA_1914XML.Party6Choice
                        Dim identificacionesDeudor(0) As SEPA_1914XML.GenericPersonIdentification1
                        Dim esquemaDeudor As New PersonIdentificationSchemeName1Choice
                        esquemaDeudor.Item = "CORE"
                        esquemaDeudor.ItemElementName = ItemChoiceType1.Cd
                        identificacionesDeudor(0) = New SEPA_1914XML.GenericPersonIdentification1
                        ' With no debtor identification the debtor's Id is left out, as it would
                        ' carry the scheme name without the mandatory id.
                        If ReciboActivo.IdentificacionDeudor <> "" Then
                            ' The debtor id is built with the creditor's Sufijo, not with a value
                            ' taken from the receipt.
                            identificacionesDeudor(0).Id = Bancos.Genericas.CalcularIdentificadorSEPA(ReciboActivo.IdentificacionDeudor, "ES", AcreedorActivo.Sufijo)
                        End If
                        identificacionesDeudor(0).SchmeNm = esquemaDeudor
                        oDirectDebitTransactionInformation.Dbtr.Id.Item = New SEPA_1914XML.PersonIdentification5 With {.Othr = identificacionesDeudor}
                        If ReciboActivo.IdentificacionDeudor = "" Then oDirectDebitTransactionInformation.Dbtr.Id = Nothing

                        oDirectDebitTransactionInformation.DbtrAcct = New SEPA_1914XML.CashAccount16
                        oDirectDebitTransactionInformation.DbtrAcct.Id = New SEPA_1914XML.AccountIdentification4Choice With {.Item = ReciboActivo.CuentaAdeudo.IBAN}
                        ' Every receipt carries purpose code CASH and one unstructured remittance
                        ' line taken from Concepto.
                        oDirectDebitTransactionInformation.Purp = New SEPA_1914XML.Purpose2Choice With {.ItemElementName = ItemChoiceType8.Cd, .Item = "CASH"}
                        Dim lineas(0) As String
                        lineas(0) = ReciboActivo.Concepto
                        oDirectDebitTransactionInformation.RmtInf = New SEPA_1914XML.RemittanceInformation5 With {.Ustrd = lineas}
                        tablaRecibos.Add(oDirectDebitTransactionInformation)
                    Next

                    oPaymentInstructionInformation.DrctDbtTxInf = tablaRecibos.ToArray
                    tablaOrdenantes.Add(oPaymentInstructionInformation)
                Next

                ' i now holds the receipt count over all blocks, for example 3 + 2 = "5" for two
                ' creditors.
                miD.CstmrDrctDbtInitn.GrpHdr.NbOfTxs = CStr(i)
                ' Rounding again leaves the value unchanged, because it is a sum of two-decimal
                ' amounts.
                miD.CstmrDrctDbtInitn.GrpHdr.CtrlSum = Math.Round(TotalRemesa, 2, MidpointRounding.AwayFromZero)
                miD.CstmrDrctDbtInitn.PmtInf = tablaOrdenantes.ToArray
                norbeno.Utilidades.Serializar(miD, FicheroXML)
            Catch ex As Exception
                ' The message is kept and the original exception becomes InnerException, but the
                ' outer stack trace starts here.
                Throw New Exception(ex.Message, ex)
            End Try
        End Sub
    End Class
End Namespace
