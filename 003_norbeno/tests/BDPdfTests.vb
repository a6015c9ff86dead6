Imports System.Data.Common
Imports System.Data.SqlClient
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MySql.Data.MySqlClient

Public Class BDPdfTests

    <Fact>
    Public Sub CadenasDeConexion_DeCadaTipo()
        ' The password contains ';' to check that it is escaped and parses back whole. The two
        ' Boolean arguments come back as pooling off and SSL mode Required.
        Dim my As New MySqlConnectionStringBuilder(norbeno.bbdd.GeneraConnectionStringMySQL("srv", "bd", "usu", "p;w", 3307, 60, False, True, "/c/cert.pfx", "pc"))
        Assert.Equal({"srv", "bd", "usu", "p;w", "/c/cert.pfx", "pc"}, {my.Server, my.Database, my.UserID, my.Password, my.CertificateFile, my.CertificatePassword})
        Assert.Equal({3307UI, 60UI}, {my.Port, my.ConnectionTimeout})
        Assert.False(my.Pooling)
        Assert.Equal(MySqlSslMode.Required, my.SslMode)

        Dim local As New SqlConnectionStringBuilder(norbeno.bbdd.GeneraConnectionStringLocalDB("MSSQLLocalDB", "bd"))
        ' The instance name gains the "(localdb)\" prefix, and the connection uses integrated
        ' security.
        Assert.Equal({"(localdb)\MSSQLLocalDB", "bd"}, {local.DataSource, local.InitialCatalog})
        Assert.True(local.IntegratedSecurity)

        Dim sql As New SqlConnectionStringBuilder(norbeno.bbdd.GeneraConnectionStringSQLServer("srv", "bd", "usu", "pw", 1435))
        ' The port is appended to the server after a comma, which is SQL Server's host,port form.
        Assert.Equal({"srv,1435", "bd", "usu", "pw"}, {sql.DataSource, sql.InitialCatalog, sql.UserID, sql.Password})
        Assert.False(sql.IntegratedSecurity)

        ' The generic builder only splits the key/value pairs. Port 0 comes out as 1521 in the
        ' descriptor, the wallet file is reduced to its folder, and the True flag selects TCPS.
        Dim ora As New DbConnectionStringBuilder With {.ConnectionString = norbeno.bbdd.GeneraConnectionStringOracle("srv", "SERV", "usu", "p;w", 0, 30, True, True, "/w/cwallet.sso", "")}
        Assert.Equal("(DESCRIPTION=(ADDRESS=(PROTOCOL=TCPS)(HOST=srv)(PORT=1521))(CONNECT_DATA=(SERVICE_NAME=SERV))(SECURITY=(MY_WALLET_DIRECTORY=/w)))", ora("Data Source"))
        Assert.Equal({"usu", "p;w", "30", "True"}, {ora("User Id"), ora("Password"), ora("Connection Timeout"), ora("Pooling")})
    End Sub

    Private Shared Sub HazPdf(Fichero As String, Ancho As Single, Paginas As Integer)
        ' The page width varies and the height is fixed at 400, so widths alone identify which
        ' source each page came from.
        Dim d As New Document(New Rectangle(Ancho, 400))
        Using fs As New FileStream(Fichero, FileMode.Create)
            PdfWriter.GetInstance(d, fs)
            d.Open()
            For p As Integer = 1 To Paginas
                ' Open already starts the first page, so a new page is only needed from the second
                ' one on.
                If p > 1 Then d.NewPage()
                d.Add(New Paragraph("Pagina " & p))
            Next
            d.Close()
        End Using
    End Sub

    <Fact>
    Public Sub UnePdfsITS_UneLasPaginasEnOrden()
        Using t As New CarpetaTemporal
            HazPdf(t.Fichero("a.pdf"), 300, 2)
            HazPdf(t.Fichero("b.pdf"), 500, 1)
            ' b is passed before a to show that the output follows the array order. The expected
            ' widths 500, 300, 300 are one page of b followed by two pages of a.
            Dim r As New PdfReader(zaldeZo.pdf.UnePdfsITS({t.Fichero("b.pdf"), t.Fichero("a.pdf")}).ToArray)
            Assert.Equal({500.0F, 300.0F, 300.0F}, Enumerable.Range(1, r.NumberOfPages).Select(Function(i) r.GetPageSize(i).Width).ToArray)
        End Using
    End Sub

End Class
