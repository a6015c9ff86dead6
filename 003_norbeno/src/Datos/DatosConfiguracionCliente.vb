' Plain serializable data for the client: the active server, the service name and paths, and the
' executable name.
Namespace Datos
<Serializable()> Public Class DatosConfiguracionCliente

    ''' <summary>
    ''' New instances create both nested objects, so their fields can be set right away.
    ''' </summary>
    Public Property ServidorActivo As New Servidor
    Public Property ConstantesCliente As New ConstantesCliente
    Public Property NombreEjecutable As String


End Class

<Serializable()> Public Class ConstantesCliente
    Public Property NombreServicio As String
    Public Property RutaAplicacion As String
    Public Property RutaDatos As String
    Public Property RutaTmp As String
End Class


End Namespace
