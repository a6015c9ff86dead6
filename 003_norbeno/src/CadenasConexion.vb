Imports System.Data.Common
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

''' <summary>
''' Cadenas de conexión de cada tipo de base de datos (Datos.BBDD.Tipo) a partir de los datos de
''' una Datos.BBDD. Los valores van por el constructor de cadenas de cada proveedor, que los
''' entrecomilla cuando hace falta. Un puerto 0 deja el del proveedor.
''' </summary>
Public Module bbdd

    Public Function GeneraConnectionStringMySQL(Servidor As String, DataBase As String, Usuario As String, Password As String,
                                                Puerto As Integer, SegundosTimeout As Integer, Pooling As Boolean, SSL As Boolean,
                                                FicheroCertificado As String, PasswordCertificado As String) As String
        Dim cs As New MySqlConnectionStringBuilder With {
            .Server = Servidor, .Database = DataBase, .UserID = Usuario, .Password = Password,
            .ConnectionTimeout = CUInt(SegundosTimeout), .Pooling = Pooling,
            .SslMode = If(SSL, MySqlSslMode.Required, MySqlSslMode.None)}
        If Puerto > 0 Then cs.Port = CUInt(Puerto)
        If FicheroCertificado <> "" Then
            cs.CertificateFile = FicheroCertificado
            cs.CertificatePassword = PasswordCertificado
        End If
        Return cs.ConnectionString
    End Function

    ''' <summary>Una instancia de SQL Server LocalDB, con la cuenta de Windows.</summary>
    Public Function GeneraConnectionStringLocalDB(Servidor As String, DataBase As String) As String
        Dim instancia As String = If(Servidor.StartsWith("(localdb)", StringComparison.OrdinalIgnoreCase), Servidor, "(localdb)\" & Servidor)
        Return New SqlConnectionStringBuilder With {.DataSource = instancia, .InitialCatalog = DataBase, .IntegratedSecurity = True}.ConnectionString
    End Function

    Public Function GeneraConnectionStringSQLServer(Servidor As String, DataBase As String, Usuario As String, Password As String, Puerto As Integer) As String
        Return New SqlConnectionStringBuilder With {
            .DataSource = Servidor & If(Puerto > 0, "," & Puerto, ""), .InitialCatalog = DataBase,
            .UserID = Usuario, .Password = Password}.ConnectionString
    End Function

    ''' <summary>
    ''' Oracle por servicio (DataBase es el nombre del servicio). Con SSL el protocolo es TCPS y la
    ''' cartera (wallet) se lee de la carpeta de FicheroCertificado; una cartera de apertura
    ''' automática no pide PasswordCertificado.
    ''' </summary>
    Public Function GeneraConnectionStringOracle(Servidor As String, DataBase As String, Usuario As String, Password As String,
                                                 Puerto As Integer, SegundosTimeout As Integer, Pooling As Boolean, SSL As Boolean,
                                                 FicheroCertificado As String, PasswordCertificado As String) As String
        Dim cartera As String = ""
        If SSL AndAlso FicheroCertificado <> "" Then
            cartera = "(SECURITY=(MY_WALLET_DIRECTORY=" & IO.Path.GetDirectoryName(FicheroCertificado) & "))"
        End If
        Dim cs As New DbConnectionStringBuilder
        cs("Data Source") = "(DESCRIPTION=(ADDRESS=(PROTOCOL=" & If(SSL, "TCPS", "TCP") & ")(HOST=" & Servidor &
                            ")(PORT=" & If(Puerto > 0, Puerto, 1521) & "))(CONNECT_DATA=(SERVICE_NAME=" & DataBase & "))" & cartera & ")"
        cs("User Id") = Usuario
        cs("Password") = Password
        cs("Connection Timeout") = SegundosTimeout
        cs("Pooling") = Pooling
        Return cs.ConnectionString
    End Function

End Module
