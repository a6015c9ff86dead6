Imports System.ServiceModel
Imports norbeno.Enumeraciones.TipoBD

Namespace Interfaces

''' <summary>
''' Funcionalidad básica de la comunicación servidor-cliente para un servicio multitenant
''' </summary>
Public Interface IServicioNR

    ''' <summary>
    ''' Obtiene los datos de conexión a la BD de una empresa.
    ''' </summary>
    ''' <param name="Peticion">Datos de la empresa cuyas credenciales quieres conocer-</param>
    ''' <param name="idGrupoBD">Conjunto de BD con distribución geográfica. Devuelve el ID del grupo de BD que se usará.</param>
    ''' <param name="ex">Si ocurre cualquier error será devuelto en esta variable.</param>
    ''' <returns>Los datos de conexión a la BD solicitada y configurada en el servicio.</returns>
    Function ObtieneDatosConexionCliente(ByVal Peticion As Datos.DatosConfiguracionCliente, ByVal idGrupoBD As Integer, ByRef ex As System.Exception) As Datos.DatosConexionCliente

    ''' <summary>
    ''' Inicia la sesión de un usuario.
    ''' </summary>
    ''' <param name="Usuario">Datos del usuario que quiere iniciar sesión.</param>
    ''' <returns>El código de la sesión asignada al usuario.</returns>
    Function IniciaSesion(ByVal Usuario As String, ByVal Contraseña As String, ByRef idGrupoBD As Integer, ByRef ex As System.Exception) As Datos.DatosSesionCliente

End Interface

''' <summary>
''' Funcionalidad básica de los servicios de la suite TSL.
''' </summary>
''' <remarks></remarks>
Public Interface IServiciotsl5

    ''' <summary>Pone en marcha el servicio.</summary>
    Sub IniciarServicio()

    ''' <summary>Detiene el servicio.</summary>
    Sub DetenerServicio()

End Interface

End Namespace
