' Holds the connection settings for one database: its type, server, name, port, credentials, file,
' timeout, pooling, SSL certificate and an identifier. DataContract with IsReference keeps a
' shared instance as one object when serialized.
Imports System.Runtime.Serialization
Imports MySql.Data.MySqlClient

Namespace Datos
<Serializable()>
<DataContract(IsReference:=True)>
Public Class BBDD

    Public Property Tipo As norbeno.Enumeraciones.TipoBD
    Public Property Servidor As String
    Public Property DataBase As String
    Public Property Puerto As Integer
    Public Property Usuario As String
    Public Property Password As String

    Public Property Fichero As String
    ''' <summary>
    ''' Only new instances start at 300 seconds; any other value must be set explicitly.
    ''' </summary>
    Public Property SegundosTimeout As Integer = 300
    Public Property Pooling As Boolean
    Public Property SSL As Boolean
    Public Property FicheroCertificado As String
    Public Property PasswordCertificado As String
    Public Property id As String

End Class
End Namespace
