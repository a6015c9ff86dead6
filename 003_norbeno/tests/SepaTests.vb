Imports System.Globalization
Imports System.Threading
Imports System.Xml.Linq
Imports norbeno.Bancos
Imports norbeno.Bancos.SEPA
Imports norbeno.SEPA3414

Public Class SepaTests

    ''' <summary>
    ''' pain.008 is the direct-debit message, and pain.001 below is the credit-transfer message.
    ''' </summary>
    Private Shared ReadOnly Pain008 As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"
    Private Shared ReadOnly Pain001 As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"

    ''' <summary>
    ''' Each amount becomes one receipt. Count is read before Add, so the references run R0, R1 and
    ''' so on, and all receipts share mandate M1 and one debtor account.
    ''' </summary>
    Private Shared Function Acreedor(NIF As String, ParamArray Importes() As Double) As DatosAcreedor
        Dim a As New DatosAcreedor With {.Nombre = "Acreedor " & NIF, .NIF = NIF, .Sufijo = "001", .Direccion = "Calle 1",
                                         .CodigoPostal = "28001", .Municipio = "Madrid", .CodigoPais = "ES"}
        a.CuentaAbono.IBAN = "ES9121000418450200051332" : a.CuentaAbono.BIC = "CAIXESBBXXX"
        For Each importe As Double In Importes
            Dim r As New DatosRecibo With {.CodigoReferencia = "R" & a.DatosRecibo.Count, .CodigoReferenciaMandato = "M1",
                                           .FechaMandato = #2020-01-15#, .NombreTitularDomiciliacion = "Titular", .Importe = importe,
                                           .Concepto = "Cuota", .DireccionDeudor1 = "Calle 2"}
            r.CuentaAdeudo.IBAN = "ES7921000813610123456789" : r.CuentaAdeudo.BIC = "CAIXESBBXXX"
            a.DatosRecibo.Add(r)
        Next
        Return a
    End Function

    <Fact>
    Public Sub Fichero19_14_CuentaSumaYBloquesConSusTotales()
        Dim datos As DatosFichero = Fichero19_14("REF1")
        ' Two creditors give two PmtInf blocks: 10.1 + 20.2 = 30.3 and 5 + 0.01 = 5.01. Together
        ' they make four transactions totalling 35.31.
        datos.Acreedores.Add(Acreedor("B12345674", 10.1, 20.2))
        datos.Acreedores.Add(Acreedor("A58818501", 5, 0.01))
        Using t As New CarpetaTemporal
            norbeno.SEPA1914xml.Utilidades.GeneraFichero19_14xml(datos, t.Fichero("q.xml"))
            Dim x As XDocument = XDocument.Load(t.Fichero("q.xml"))
            Assert.Equal(Pain008 + "Document", x.Root.Name)
            Dim cab As XElement = x.Root.Element(Pain008 + "CstmrDrctDbtInitn").Element(Pain008 + "GrpHdr")
            Assert.Equal("4", cab.Element(Pain008 + "NbOfTxs").Value)
            ' The amounts are written with a point, so they are parsed with the invariant culture.
            Dim importes = x.Descendants(Pain008 + "InstdAmt").Select(Function(e) Decimal.Parse(e.Value, CultureInfo.InvariantCulture))
            Assert.Equal({10.1D, 20.2D, 5D, 0.01D}, importes.ToArray)
            Assert.Equal(35.31D, Decimal.Parse(cab.Element(Pain008 + "CtrlSum").Value, CultureInfo.InvariantCulture))

            Dim bloques = x.Descendants(Pain008 + "PmtInf").ToArray
            ' The element order inside the block is checked exactly. The two DrctDbtTxInf entries
            ' are this creditor's two receipts.
            Assert.Equal("PmtInfId PmtMtd BtchBookg NbOfTxs CtrlSum PmtTpInf ReqdColltnDt Cdtr CdtrAcct CdtrAgt ChrgBr CdtrSchmeId DrctDbtTxInf DrctDbtTxInf",
                         String.Join(" ", bloques(0).Elements.Select(Function(e) e.Name.LocalName)))
            Assert.Equal({"30.3", "5.01"}, bloques.Select(Function(b) b.Element(Pain008 + "CtrlSum").Value).ToArray)
            Assert.Equal("true", bloques(1).Element(Pain008 + "BtchBookg").Value)
            ' The scheme identifier is ES, then check digits 30, then the suffix 001, then the
            ' NIF. Last is used because the identifier sits in nested Id elements.
            Assert.Equal("ES30001A58818501", bloques(1).Element(Pain008 + "CdtrSchmeId").Descendants(Pain008 + "Id").Last.Value)
            ' Cada bloque lleva su propio identificador.
            Assert.Equal(2, bloques.Select(Function(b) b.Element(Pain008 + "PmtInfId").Value).Distinct.Count)
            ' Sin identificación del deudor no se escribe su Id.
            Assert.Empty(x.Descendants(Pain008 + "Dbtr").Elements(Pain008 + "Id"))

            ' The file from the first call still exists, so refusing to overwrite it must raise an
            ' error.
            Dim ex = Assert.Throws(Of Exception)(Sub() norbeno.SEPA1914xml.Utilidades.GeneraFichero19_14xml(datos, t.Fichero("q.xml"), Sobreescribir:=False))
            Assert.Contains("existente", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub Fichero19_14_SumasDeLosImportesRedondeados()
        Dim datos As DatosFichero = Fichero19_14("REF2")
        ' 10.125 is exact in Double, so this is a true midpoint. It rounds up to 10.13, not to
        ' 10.12.
        datos.Acreedores.Add(Acreedor("B12345674", 10.125, 10.125))
        Using t As New CarpetaTemporal
            norbeno.SEPA1914xml.Utilidades.GeneraFichero19_14xml(datos, t.Fichero("r.xml"))
            Dim x As XDocument = XDocument.Load(t.Fichero("r.xml"))
            Assert.Equal({"10.13", "10.13"}, x.Descendants(Pain008 + "InstdAmt").Select(Function(e) e.Value).ToArray)
            ' Both CtrlSum values are 20.26, the sum of the rounded amounts, rather than the
            ' rounded 20.25 sum of the raw ones.
            Assert.Equal({"20.26", "20.26"}, x.Descendants(Pain008 + "CtrlSum").Select(Function(e) e.Value).ToArray)
        End Using
    End Sub

    Private Shared Function Fichero19_14(Referencia As String) As DatosFichero
        Return New DatosFichero With {.ReferenciaIdentificativa = Referencia, .FechaCargo = #2024-03-05#,
                                      .Presentador = New DatosAcreedor With {.Nombre = "Presentador", .NIF = "B12345674", .Sufijo = "000"}}
    End Function

    ''' <summary>
    ''' By default the IBAN is valid, and the payment id is "P-" plus the name, which is what the
    ''' error messages quote.
    ''' </summary>
    Private Shared Function Beneficiario(Nombre As String, Importe As Double, Optional IBAN As String = "ES7921000813610123456789") As Beneficiario
        Return New Beneficiario With {.NOMBRE = Nombre, .ImporteTransferencia = Importe, .IBAN = IBAN, .IdentificacionPago = "P-" & Nombre}
    End Function

    <Fact>
    Public Sub Fichero34_14_ImportesConPuntoYNombresSinEñesEnCulturaEspañola()
        Dim ordenante As New Ordenante With {.CIF = "B12345674", .SUFIJO = "000", .NOMBRE = "Ordenante", .PAIS = "ES",
                                             .IBAN = "ES9121000418450200051332", .BIC = "CAIXESBBXXX"}
        ' The thread culture is saved and restored in Finally, so a failing call cannot leave
        ' other tests running in es-ES.
        Dim cultura As CultureInfo = Thread.CurrentThread.CurrentCulture
        Using t As New CarpetaTemporal
            Try
                ' es-ES uses a decimal comma, which checks that the amounts are still written with
                ' a point.
                Thread.CurrentThread.CurrentCulture = New CultureInfo("es-ES")
                ' The beneficiary with amount 0 is left out. That gives NbOfTxs 2 and CtrlSum
                ' 1000.50 + 20 = 1020.50.
                SEPA3414.Utilidades.GeneraXML(ordenante, New List(Of Beneficiario) From {Beneficiario("Uno", 1000.5), Beneficiario("Cero", 0), Beneficiario("José Núñez-PEÑA", 20)},
                                     t.Fichero("t.xml"), #2024-03-05 10:20:30#, #2024-03-06#)
            Finally
                Thread.CurrentThread.CurrentCulture = cultura
            End Try
            Dim x As XDocument = XDocument.Load(t.Fichero("t.xml"))
            Assert.Equal(Pain001 + "Document", x.Root.Name)
            Dim cab As XElement = x.Root.Element(Pain001 + "CstmrCdtTrfInitn").Element(Pain001 + "GrpHdr")
            ' The creation time comes from the fourth argument, written without fractions of a
            ' second.
            Assert.Equal("2024-03-05T10:20:30", cab.Element(Pain001 + "CreDtTm").Value)
            Assert.Equal("2", cab.Element(Pain001 + "NbOfTxs").Value)
            Assert.Equal("1020.50", cab.Element(Pain001 + "CtrlSum").Value)
            Assert.Equal({"1000.50", "20.00"}, x.Descendants(Pain001 + "InstdAmt").Select(Function(e) e.Value).ToArray)
            Assert.Equal(2, x.Descendants(Pain001 + "CdtTrfTxInf").Count)
            ' Accents are removed, Ñ becomes N, and the hyphen becomes a space.
            Assert.Equal({"Uno", "Jose Nunez PENA"}, x.Descendants(Pain001 + "Cdtr").Select(Function(e) e.Element(Pain001 + "Nm").Value).ToArray)

            ' The second IBAN has check digits 00, and the third has spaces. Both are rejected.
            Dim ex = Assert.Throws(Of Exception)(Sub() SEPA3414.Utilidades.GeneraXML(ordenante, New List(Of Beneficiario) From {Beneficiario("Uno", 1), Beneficiario("Malo", 2, "ES0021000418450200051332"),
                                                                                                                               Beneficiario("Espacios", 3, "ES79 2100 0813 6101 2345 6789")},
                                                                                  t.Fichero("m.xml"), Now, Now))
            ' All bad beneficiaries are reported together in one message, and the valid one is not
            ' named.
            Assert.Contains("Malo Pago: P-Malo tiene un IBAN Incorrecto", ex.Message)
            Assert.Contains("Espacios Pago: P-Espacios tiene un IBAN Incorrecto", ex.Message)
            Assert.DoesNotContain("Uno", ex.Message)
            ' Failed validation leaves no output file behind.
            Assert.False(File.Exists(t.Fichero("m.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub Genericas_IdentificadorDeAcreedorEIBAN()
        ' The identifier is country, then two check digits, then suffix 000, then the NIF.
        Assert.Equal("ES11000B12345674", Genericas.CalcularIdentificadorSEPA("B12345674", "ES", "000"))
        ' A correct IBAN written with spaces is rejected, and Nothing gives False instead of
        ' throwing.
        Assert.False(Genericas.IBANCorrecto("ES91 2100 0418 4502 0005 1332"))
        Assert.True(Genericas.IBANCorrecto("GB82WEST12345698765432"))
        Assert.False(Genericas.IBANCorrecto("ES9121000418450200051333"))
        Assert.False(Genericas.IBANCorrecto(Nothing))
    End Sub

End Class
