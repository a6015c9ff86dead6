Imports System.IO.Compression
Imports System.Threading.Tasks
Imports norbeno

Public Class ZipXhtmlTests

    Private Shared Function HazZip(ParamArray Entradas() As String) As Byte()
        Using ms As New MemoryStream
            ' leaveOpen keeps the MemoryStream usable after the archive is disposed. Disposal
            ' writes the zip's central directory, so the bytes are only read after the inner Using
            ' ends.
            Using z As New ZipArchive(ms, ZipArchiveMode.Create, True)
                For Each nombre As String In Entradas
                    Using w As New StreamWriter(z.CreateEntry(nombre).Open)
                        w.Write("contenido de " & nombre)
                    End Using
                Next
            End Using
            Return ms.ToArray
        End Using
    End Function

    <Fact>
    Public Sub Zip_ExtraeUnoVariosYTodoADisco()
        Dim nombre As String = Nothing
        ' nombre is filled with the entry's file name without its folder, uno.txt.
        Dim unico As Byte() = zip.ExtraerFicheroUnicoDeZip(HazZip("d/uno.txt"), nombre)
        Assert.Equal("uno.txt", nombre)
        Assert.Equal("contenido de d/uno.txt", Encoding.UTF8.GetString(unico))
        ' An archive with more than one entry cannot give a single file.
        Assert.Throws(Of Exception)(Function() zip.ExtraerFicheroUnicoDeZip(HazZip("a.txt", "b.txt"), nombre))

        Dim varios = zip.ExtraerFicherosDeZip(HazZip("a.txt", "d/b.txt"))
        ' The dictionary is keyed by the full entry path, in archive order.
        Assert.Equal({"a.txt", "d/b.txt"}, varios.Keys.ToArray)
        Assert.Equal("contenido de d/b.txt", New StreamReader(varios("d/b.txt")).ReadToEnd)

        Using t As New CarpetaTemporal
            ' Folders inside the entries, d/e, are created under the destination.
            zip.ExtraeTodoDeZip(New MemoryStream(HazZip("a.txt", "d/e/b.txt")), t.Fichero("salida"))
            Assert.Equal("contenido de d/e/b.txt", File.ReadAllText(Path.Combine(t.Ruta, "salida", "d", "e", "b.txt")))
            Assert.True(File.Exists(Path.Combine(t.Ruta, "salida", "a.txt")))
            ' Una entrada que sale de la carpeta de destino detiene la extracción.
            Assert.Throws(Of IOException)(Sub() zip.ExtraeTodoDeZip(New MemoryStream(HazZip("../fuera.txt")), t.Fichero("otra")))
            ' Nothing is written next to the destination folder.
            Assert.False(File.Exists(t.Fichero("fuera.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub CrearXHTML_RepiteBloquesYSustituyeParametros()
        Dim plantilla As String = "<html>" & vbCrLf & "<!--TSL4:#FILA#-->" & vbCrLf & "<p>$001-$002</p>" & vbCrLf &
                                  "<!--TSL4:FIN-#FILA#-->" & vbCrLf & "<!--TSL4:#PIE#-->" & vbCrLf & "<i>$001</i>" & vbCrLf &
                                  "<!--TSL4:FIN-#PIE#-->" & vbCrLf & "</html>"
        ' The blocks are emitted in array order, so FILA appears twice, with PIE between.
        ' Parameters without a Codigo fill $001 and $002 by position, which gives a-b.
        Dim bloques As BloquesXHTML() = {
            New BloquesXHTML With {.NombreBloque = "FILA", .Parametros = {New ParametroXHTML With {.Valor = "a"}, New ParametroXHTML With {.Valor = "b"}}},
            New BloquesXHTML With {.NombreBloque = "PIE", .Parametros = {New ParametroXHTML With {.Codigo = "$001", .Valor = "fin"}}},
            New BloquesXHTML With {.NombreBloque = "FILA", .Parametros = {New ParametroXHTML With {.Codigo = "$002", .Valor = "c"}}}}
        Using t As New CarpetaTemporal
            xhtml.CrearXHTML(Encoding.UTF8.GetBytes(plantilla), t.Fichero("r.xhtml"), bloques)
            ' Marker lines are excluded from the comparison, so only the expanded content is
            ' checked.
            Dim lineas As String() = File.ReadAllLines(t.Fichero("r.xhtml")).Where(Function(l) Not l.StartsWith("<!--")).ToArray
            ' Un parámetro sin valor ($001 del último bloque) queda en cuatro espacios.
            Assert.Equal({"<html>", "<p>a-b</p>", "<i>fin</i>", "<p>    -c</p>", "</html>"}, lineas)
        End Using
    End Sub

    <Theory>
    <InlineData("<html>" & vbCrLf & "<p>sin bloques</p>")>
    <InlineData("<html>" & vbCrLf & "<!--TSL4:#FILA#-->" & vbCrLf & "<p>$001</p>")>
    Public Sub CrearXHTML_PlantillaSinMarcaDeBloqueOSinCierreDaError(Plantilla As String)
        Using t As New CarpetaTemporal
            ' Si la lectura siguiera tras el final no acabaría nunca: se espera con un límite.
            Dim tarea As Task = Task.Run(Sub() xhtml.CrearXHTML(Encoding.UTF8.GetBytes(Plantilla), t.Fichero("r.xhtml"), {}))
            ' Wait wraps the thrown exception in an AggregateException. If the time runs out, Wait
            ' returns False instead and the assertion fails.
            Dim ex = Assert.Throws(Of AggregateException)(Function() tarea.Wait(TimeSpan.FromSeconds(10)))
            ' The error names the marker prefix that was not found.
            Assert.Contains("<!--TSL4:", ex.InnerException.Message)
        End Using
    End Sub

End Class
