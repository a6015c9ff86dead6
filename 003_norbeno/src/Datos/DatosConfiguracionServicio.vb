' Builds the service configuration by deserializing a file, then may overwrite Version with the
' version of a process assembly found beside the executable. It then records the configuration
' file's folder in Directorios. Directorios only groups folder paths.
Imports System.Reflection
Imports System.IO

Namespace Datos
<Serializable()> Public Class DatosConfiguracionServicio

    Public Property NombreServicio As String
    Public Property PuertoNR As Integer
    Public Property BasesDatos As New List(Of BBDD)
    Public Property Detener As Boolean
    Public Property Directorios As New Directorios
    Public Property Version As String
    Public Property NumeroBDConfiguracion As Integer

    Public Shared Function CargaConfiguracion(FicheroConfiguracion As String, DllProcesos As String) As DatosConfiguracionServicio
        ' This instance is discarded and replaced by the deserialized one.
        Dim DatosConfiguracionServicio As New DatosConfiguracionServicio

        ' Recuperar la configuración del fichero
        DatosConfiguracionServicio = Utilidades.DeserializaFichero(FicheroConfiguracion, GetType(DatosConfiguracionServicio))

        ' Skipped when the name is empty or no such file exists under Application.StartupPath, so
        ' Version keeps the value read from the file.
        If DllProcesos <> "" AndAlso File.Exists(Path.Combine(Application.StartupPath, DllProcesos)) Then
            ' If loading fails, the exception is swallowed and Version keeps its value from the
            ' file.
            Try
                Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(Application.StartupPath, DllProcesos))
                DatosConfiguracionServicio.Version = asm.GetName.Version.ToString
            Catch
            End Try
        End If

        ' Always overwrites the stored value. For example, "C:\cfg\servicio.xml" gives "C:\cfg".
        DatosConfiguracionServicio.Directorios.DirectorioConfiguraciones = Path.GetDirectoryName(FicheroConfiguracion)
        Return DatosConfiguracionServicio

    End Function

End Class
<Serializable()> Public Class Directorios
    Public Property Temporal As String
    Public Property Flags As String
    Public Property Plantillas As String
    Public Property Logs As String
    Public Property Datos As String
    Public Property DatosLocales As String
    Public Property DirectorioConfiguraciones As String

End Class
End Namespace
