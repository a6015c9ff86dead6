Imports System
Imports System.IO
Imports System.IO.Compression

Public Class zip


    ''' <summary>Extrae todos los ficheros de un .zip en memoria, a disco.</summary>
    ''' <param name="FicheroZIP">Ruta completa al archivo .zip que contiene los ficheros a extraer.</param>
    ''' <param name="RutaDestino">Ruta del directorio donde se van a almacenar los ficheros extraidos.</param>
    ''' <param name="EliminaDirectorioDestino">Si su valor es true se va a borrar la estructura de directorios 
    ''' de destino previamente, en caso de que esta ya exista.</param>
    ''' <remarks></remarks>
    Public Shared Sub ExtraeTodoDeZip(ByVal FicheroZIP As MemoryStream, _
                                      ByVal RutaDestino As String, _
                                      Optional ByVal EliminaDirectorioDestino As Boolean = False)
        ' The trailing backslash makes the concatenation below form a child path. It also makes
        ' the prefix check reject a sibling such as C:\out2 when the destination is C:\out.
        If Not RutaDestino.EndsWith("\") Then RutaDestino &= "\"
        If System.IO.Directory.Exists(RutaDestino) And EliminaDirectorioDestino Then
            'Elimina el directorio de destino
            System.IO.Directory.Delete(RutaDestino, True)
        End If

        'Existe el directorio de destino?
        If Not System.IO.Directory.Exists(RutaDestino) Then
            Utilidades.CreaEstructuraDirectorio(RutaDestino)
        End If

        'Variables para tratar el archivo zip  
        Dim destinoCompleto As String = Path.GetFullPath(RutaDestino)
        Dim z As ZipArchive = New ZipArchive(FicheroZIP, ZipArchiveMode.Read)
        For Each zae As ZipArchiveEntry In z.Entries
            Dim fich As String = Path.GetFullPath(RutaDestino & zae.FullName.Replace("/", "\"))
            ' Entry names with .. or an absolute path resolve outside the destination and stop
            ' extraction. Files already written for earlier entries remain on disk.
            If Not fich.StartsWith(destinoCompleto, StringComparison.OrdinalIgnoreCase) Then
                Throw New IOException("La entrada '" & zae.FullName & "' del archivo zip queda fuera del directorio de destino.")
            End If
            If Not Directory.Exists(Path.GetDirectoryName(fich)) Then
                Utilidades.CreaEstructuraDirectorio(Path.GetDirectoryName(fich))
            End If
            ' Directory entries end in / and only get their directory created.
            If Not zae.FullName.EndsWith("/") Then
                ' ExtractToFile does not overwrite. A file already present throws IOException
                ' unless the destination directory was deleted first.
                zae.ExtractToFile(fich)
            End If
        Next
    End Sub


    ''' <summary>Extrae el único archivo incluido dentro de un archivo .zip en memoria. No extrae a disco.
    ''' Salta un error si no encuentra como mínimo 1 archivo dentro del zip.</summary>
    ''' <param name="ficheroZip">Un array de bytes que contiene el archivo comprimido en formato .zip</param>
    ''' <returns>Un array de bytes que contiene el contenido del archivo extraído.</returns>
    ''' <remarks></remarks>
    Public Shared Function ExtraerFicheroUnicoDeZip(ByVal ficheroZip() As Byte, ByRef nombreArchivoDentroZip As String) As Byte()
        Dim sArchivo As Stream
        Dim archivo As ZipArchive = New ZipArchive(New MemoryStream(ficheroZip))
        ' Exactly one entry is required. An empty zip is rejected, and so is one holding a folder
        ' entry plus a file. Name omits any folder path, and the ByRef name is set only on
        ' success.
        If archivo.Entries.Count = 1 Then
            nombreArchivoDentroZip = archivo.Entries.First.Name
            sArchivo = archivo.Entries.First.Open
        Else
            Throw New Exception("Se esperaba que el archivo zip tuviera un único fichero dentro, pero la cantidad es distinta. Se aborta la operación.")
        End If
        Dim mStream As MemoryStream = New MemoryStream
        sArchivo.CopyTo(mStream)
        sArchivo.Dispose()
        Return mStream.ToArray
    End Function

    ''' <summary>Extrae el contenido de varios archivos incluidos dentro de un archivo .zip en memoria. No extrae a disco.</summary>
    ''' <param name="ficheroZip">Un array de bytes que contiene el archivo comprimido en formato .zip</param>
    ''' <returns>Un diccionario que contiene como clave el nombre del archivo, y el MemoryStream del archivo extraído como valor</returns>
    ''' <remarks></remarks>
    Public Shared Function ExtraerFicherosDeZip(ByVal ficheroZip() As Byte) As Dictionary(Of String, MemoryStream)
        Dim colDev As Dictionary(Of String, MemoryStream) = New Dictionary(Of String, MemoryStream)

        Dim archivo As ZipArchive = New ZipArchive(New MemoryStream(ficheroZip))
        For Each actual As ZipArchiveEntry In archivo.Entries
            Dim mStream As MemoryStream = New MemoryStream
            Using sArchivo As Stream = actual.Open
                sArchivo.CopyTo(mStream)
            End Using
            mStream.Position = 0
            ' Keys are full entry paths, so a name repeated in the archive makes Add throw.
            ' Position is reset so callers read from the start. Callers own the returned streams.
            colDev.Add(actual.FullName, mStream)
        Next
        Return colDev
    End Function

End Class
