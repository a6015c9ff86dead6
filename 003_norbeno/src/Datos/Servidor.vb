Namespace Datos
''' <summary>Servidor al que se conecta el cliente (DatosConfiguracionCliente.ServidorActivo).</summary>
<Serializable()> Public Class Servidor
End Class

''' <summary>Datos de conexión a las bases de datos de una empresa.</summary>
<Serializable()> Public Class DatosConexionCliente
    Public Property BasesDatos As New List(Of BBDD)
End Class

''' <summary>Sesión iniciada por un usuario.</summary>
<Serializable()> Public Class DatosSesionCliente
End Class
End Namespace
