''' <summary>Carpeta temporal propia de cada prueba, borrada al terminar.</summary>
Public Class CarpetaTemporal
    Implements IDisposable

    ''' <summary>
    ''' Each instance creates its own uniquely named folder under the temporary directory.
    ''' </summary>
    Public ReadOnly Ruta As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "norbenoTests", Guid.NewGuid.ToString("N"))).FullName

    Public Function Fichero(Nombre As String) As String
        Return Path.Combine(Ruta, Nombre)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes everything the test wrote inside the folder.
        Directory.Delete(Ruta, True)
    End Sub
End Class
