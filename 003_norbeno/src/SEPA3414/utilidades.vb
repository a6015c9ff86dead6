' Builds an ISO 20022 customer credit transfer initiation document from one ordering party and a
' list of beneficiaries, then writes it to a file. GeneraXML first checks every beneficiary IBAN
' and stops before building anything if any fail. It then fills a group header with the count and
' total of positive amounts. Next it builds a single payment instruction holding the debtor data,
' adds one transaction per beneficiary with a positive amount, and passes the finished Document to
' norbeno.Utilidades.Serializar.
Imports norbeno.SEPA_3414
Imports norbeno.Extensiones
Imports System.Xml.Serialization
Imports System.Xml

Namespace SEPA3414
Public Class Utilidades
    ''' <summary>
    ''' When the ordering party's BIC is UCJAES2MXXX, the first beneficiary is read by index, so the
    ''' list must not be empty in that case.
    ''' </summary>
    Public Shared Sub GeneraXML(Ordenante As Ordenante, ListaBeneficiarios As List(Of Beneficiario), FicheroXML As String, FechaEnvio As Date, FechaEjecucion As Date)

        Try
            ' Collects every beneficiary whose IBAN fails Bancos.Genericas.IBANCorrecto, so all
            ' bad IBANs are reported together rather than stopping at the first.
            Dim ben = ListaBeneficiarios.Where(Function(x) Not Bancos.Genericas.IBANCorrecto(x.IBAN)).ToList


            Dim mensajeAviso As String = ""
            If ben.Count > 0 Then
                For Each b As Beneficiario In ben
                    mensajeAviso &= "El beneficiacio " & b.NOMBRE & " Pago: " & b.IdentificacionPago & " tiene un IBAN Incorrecto." & vbCrLf
                Next
            End If

            ' One exception carries one line per invalid IBAN, and no XML file is written.
            If mensajeAviso <> "" Then Throw New Exception(mensajeAviso)


            Dim identificacionesOrdenante(0) As GenericOrganisationIdentification1
            ' The identifier is CIF followed by SUFIJO, and this same array is shared by the
            ' initiating party and the debtor.
            identificacionesOrdenante(0) = New GenericOrganisationIdentification1 With {.Id = Ordenante.CIF & Ordenante.SUFIJO}

            Dim d As Document = New Document
            d.CstmrCdtTrfInitn = New CustomerCreditTransferInitiationV03
            d.CstmrCdtTrfInitn.GrpHdr = New GroupHeader32
            ' The message id is the current local time in the culture's default string format.
            d.CstmrCdtTrfInitn.GrpHdr.MsgId = Now.ToString
            d.CstmrCdtTrfInitn.GrpHdr.CreDtTm = FechaEnvio.ToString("yyyy-MM-ddTHH:mm:ss")
            ' Amounts of zero or less are excluded here exactly as in the transaction loop, so the
            ' header agrees with the transactions emitted; for amounts 100.5, 0 and 20, NbOfTxs is
            ' "2" and CtrlSum is "120.50".
            d.CstmrCdtTrfInitn.GrpHdr.NbOfTxs = ListaBeneficiarios.Where(Function(X) X.ImporteTransferencia > 0).Count.ToString
            ' F2 follows the current culture, so a comma decimal separator is swapped for a point;
            ' "120,50" becomes "120.50".
            d.CstmrCdtTrfInitn.GrpHdr.CtrlSum = ListaBeneficiarios.Where(Function(X) X.ImporteTransferencia > 0).Sum(Function(x) x.ImporteTransferencia).ToString("F2").Replace(",", ".")
            d.CstmrCdtTrfInitn.GrpHdr.CtrlSumSpecified = True
            d.CstmrCdtTrfInitn.GrpHdr.InitgPty = New PartyIdentification32
            d.CstmrCdtTrfInitn.GrpHdr.InitgPty.Nm = Ordenante.NOMBRE
            d.CstmrCdtTrfInitn.GrpHdr.InitgPty.Id = New Party6Choice With {.Item = New OrganisationIdentification4 With {.Othr = identificacionesOrdenante}}
            d.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr = New PostalAddress6
            d.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.StrtNm = Ordenante.DOMICILIO
            ' The building number is left as Nothing when empty, so XmlSerializer omits the
            ' element.
            If Ordenante.NUMERO <> "" Then
                d.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.BldgNb = Ordenante.NUMERO
            End If
            d.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.PstCd = Ordenante.CPO
            d.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.TwnNm = Ordenante.CIUDAD
            d.CstmrCdtTrfInitn.GrpHdr.InitgPty.PstlAdr.Ctry = Ordenante.PAIS
            '' Instruccion de Pago Interior del PAGO
            Dim pi3 As PaymentInstructionInformation3
            Dim cp3List As New List(Of PaymentInstructionInformation3)
            pi3 = New PaymentInstructionInformation3
            pi3.PmtInfId = Ordenante.CIF
            pi3.PmtMtd = PaymentMethod3Code.TRF
            ' Batch booking, the per-instruction count and sum, service level SEPA and local
            ' instrument SDCL are set only for this BIC. For any other BIC they stay unset.
            If Ordenante.BIC = "UCJAES2MXXX" Then
                pi3.BtchBookg = False
                pi3.BtchBookgSpecified = True
                pi3.NbOfTxs = d.CstmrCdtTrfInitn.GrpHdr.NbOfTxs
                pi3.CtrlSum = ListaBeneficiarios.Where(Function(X) X.ImporteTransferencia > 0).Sum(Function(x) x.ImporteTransferencia)
                pi3.CtrlSumSpecified = True
                pi3.PmtTpInf = New PaymentTypeInformation19
                pi3.PmtTpInf.SvcLvl = New ServiceLevel8Choice With {.Item = "SEPA"}
                pi3.PmtTpInf.LclInstrm = New LocalInstrument2Choice With {.Item = "SDCL"}
                ' Category purpose at instruction level is taken only from the first beneficiary.
                If ListaBeneficiarios(0).Proposito IsNot Nothing AndAlso ListaBeneficiarios(0).Proposito <> "" Then
                    pi3.PmtTpInf.CtgyPurp = New CategoryPurpose1Choice
                    pi3.PmtTpInf.CtgyPurp.Item = ListaBeneficiarios(0).Proposito
                End If
            End If

            ' From here on, the debtor data is filled for every BIC.
            pi3.ReqdExctnDt = FechaEjecucion
            pi3.Dbtr = New PartyIdentification32
            pi3.Dbtr.Id = New Party6Choice
            pi3.Dbtr.Id.Item = New OrganisationIdentification4 With {.Othr = identificacionesOrdenante}
            pi3.Dbtr.Nm = Ordenante.NOMBRE
            pi3.Dbtr.PstlAdr = New PostalAddress6
            pi3.Dbtr.PstlAdr.StrtNm = Ordenante.DOMICILIO
            If Ordenante.NUMERO <> "" Then
                pi3.Dbtr.PstlAdr.BldgNb = Ordenante.NUMERO
            End If
            pi3.Dbtr.PstlAdr.PstCd = Ordenante.CPO
            pi3.Dbtr.PstlAdr.TwnNm = Ordenante.CIUDAD
            pi3.Dbtr.PstlAdr.Ctry = Ordenante.PAIS
            pi3.DbtrAcct = New CashAccount16
            pi3.DbtrAcct.Id = New AccountIdentification4Choice With {.Item = Ordenante.IBAN}
            pi3.DbtrAgt = New BranchAndFinancialInstitutionIdentification4
            pi3.DbtrAgt.FinInstnId = New FinancialInstitutionIdentification7
            pi3.DbtrAgt.FinInstnId.BIC = Ordenante.BIC
            ' Credito del pago
            Dim ctp10 As CreditTransferTransactionInformation10
            Dim ctp10List As New List(Of CreditTransferTransactionInformation10)
            For Each bfpactivo In ListaBeneficiarios
                If bfpactivo.ImporteTransferencia > 0 Then
                    ctp10 = New CreditTransferTransactionInformation10
                    ctp10.PmtId = New PaymentIdentification1
                    ' Trim, pad to 35 and cut to 35 gives exactly 35 characters: "ABC" becomes ABC
                    ' plus 32 spaces, and longer ids are truncated. InstrId and EndToEndId end up
                    ' identical.
                    ctp10.PmtId.InstrId = bfpactivo.IdentificacionPago.Trim.PadRight(35, " "c).Substring(0, 35)
                    ctp10.PmtId.EndToEndId = bfpactivo.IdentificacionPago.Trim.PadRight(35, " "c).Substring(0, 35)
                    If bfpactivo.IdentificacionPagoFichero <> "" Then
                        ctp10.RmtInf = New RemittanceInformation5
                        ctp10.RmtInf.Ustrd = New String() {bfpactivo.IdentificacionPagoFichero}
                    End If

                    ' In Visual Basic, Nothing <> "" is False, so a missing purpose behaves like
                    ' an empty one. Service level and SDCL are added per transaction only when
                    ' ENELMISMODIA is set.
                    If bfpactivo.Proposito <> "" Then
                        ctp10.PmtTpInf = New PaymentTypeInformation19
                        If Ordenante.ENELMISMODIA Then
                            ctp10.PmtTpInf.SvcLvl = New ServiceLevel8Choice With {.Item = "SEPA"}
                            ctp10.PmtTpInf.LclInstrm = New LocalInstrument2Choice With {.Item = "SDCL"}
                        End If
                        ctp10.PmtTpInf.CtgyPurp = New CategoryPurpose1Choice
                        ctp10.PmtTpInf.CtgyPurp.Item = bfpactivo.Proposito
                    End If
                    ' Same decimal-point normalisation as the header; 1234.5 gives "1234,50" under
                    ' a comma culture and then "1234.50".
                    Dim ImporteB As String = bfpactivo.ImporteTransferencia.ToString("F2").Replace(",", ".")
                    ctp10.Amt = New AmountType3Choice
                    ctp10.Amt.Item = New ActiveOrHistoricCurrencyAndAmount With {.Ccy = "EUR", .Value = ImporteB}
                    ' Charges are assigned to the debtor.
                    ctp10.ChrgBr = ChargeBearerType1Code.DEBT
                    ctp10.CdtrAgt = New BranchAndFinancialInstitutionIdentification4
                    ' The creditor agent's institution identification is created but given no BIC.
                    ctp10.CdtrAgt.FinInstnId = New FinancialInstitutionIdentification7

                    ctp10.Cdtr = New PartyIdentification32

                    ' The extension receives the accented letters, their plain replacements in the
                    ' same order, and the set of allowed characters.
                    ctp10.Cdtr.Nm = (bfpactivo.NOMBRE).ConvierteAAlfanumerico("ÁÉÍÓÚáéíóúÑñÜü", "AEIOUaeiouNnUu", "ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyz0123456789,.")
                    ctp10.CdtrAcct = New CashAccount16
                    ctp10.CdtrAcct.Id = New AccountIdentification4Choice With {.Item = bfpactivo.IBAN}
                    ctp10List.Add(ctp10)
                End If
            Next

            ' Every transaction goes into this one payment instruction, which is the only entry in
            ' PmtInf.
            pi3.CdtTrfTxInf = ctp10List.ToArray
            cp3List.Add(pi3)
            d.CstmrCdtTrfInitn.PmtInf = cp3List.ToArray
            ' Serializar el XML
            Global.norbeno.Utilidades.Serializar(d, FicheroXML)
        Catch ex As Exception
            ' Any failure, including the IBAN report, reaches the caller as a plain Exception with
            ' the same message and the original as inner exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub


End Class

End Namespace
