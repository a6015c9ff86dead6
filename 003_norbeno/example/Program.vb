Imports norbeno.Bancos.SEPA

''' <summary>
''' Escribe un fichero de adeudos SEPA 19.14 (pain.008.001.02) con unos pocos recibos en la ruta
''' dada como argumento y muestra lo que ha escrito.
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        ' It needs exactly one argument, the output path; anything else prints the usage and
        ' returns 1.
        If args.Length <> 1 Then
            Console.Error.WriteLine("Uso: mono norbeno.Example.exe <fichero.xml>")
            Return 1
        End If

        ' The charge date is set seven days ahead of today.
        Dim datos As New DatosFichero With {.ReferenciaIdentificativa = "REMESA-0001", .FechaCargo = Today.AddDays(7),
                                            .Presentador = New DatosAcreedor With {.Nombre = "CLUB DEPORTIVO EJEMPLO", .NIF = "G12345674", .Sufijo = "000"}}
        ' The creditor repeats the presenter's name, NIF and suffix, and adds the address and the
        ' IBAN and BIC to be credited.
        Dim club As New DatosAcreedor With {.Nombre = "CLUB DEPORTIVO EJEMPLO", .NIF = "G12345674", .Sufijo = "000",
                                            .Direccion = "CALLE MAYOR 1", .CodigoPostal = "28001", .Municipio = "MADRID", .CodigoPais = "ES"}
        club.CuentaAbono.IBAN = "ES9121000418450200051332"
        club.CuentaAbono.BIC = "CAIXESBBXXX"
        datos.Acreedores.Add(club)

        ' Each tuple holds a debtor's name and amount, and 30 + 30 + 45.5 makes 105.5 in all.
        Dim socios = {("ANA GARCIA", 30.0), ("LUIS PEREZ", 30.0), ("MARTA LOPEZ", 45.5)}
        For n As Integer = 0 To socios.Length - 1
            ' Using n+1 numbers the receipts and mandates from 1: CUOTA-1 with MANDATO-1 up to
            ' CUOTA-3 with MANDATO-3.
            Dim recibo As New DatosRecibo With {.CodigoReferencia = "CUOTA-" & (n + 1), .CodigoReferenciaMandato = "MANDATO-" & (n + 1),
                                                .FechaMandato = #2023-01-10#, .NombreTitularDomiciliacion = socios(n).Item1, .IdentificacionDeudor = "12345678Z",
                                                .Importe = socios(n).Item2, .Concepto = "CUOTA MENSUAL"}
            ' Every receipt shares this debtor account and the same debtor ID.
            recibo.CuentaAdeudo.IBAN = "ES7921000813610123456789"
            recibo.CuentaAdeudo.BIC = "CAIXESBBXXX"
            club.DatosRecibo.Add(recibo)
        Next

        ' The file is written first and then read back whole to print it; success returns 0.
        norbeno.SEPA1914xml.Utilidades.GeneraFichero19_14xml(datos, args(0))
        Console.WriteLine(IO.File.ReadAllText(args(0)))
        Return 0
    End Function

End Module
