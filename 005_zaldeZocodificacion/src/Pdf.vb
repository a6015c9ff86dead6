Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Namespace Global.zaldeZo
''' <summary>Operaciones con ficheros PDF (iTextSharp).</summary>
Public Class pdf

    ''' <summary>
    ''' Une los PDF de Ficheros, en su orden, en un solo PDF. Cada página conserva su tamaño.
    ''' </summary>
    ''' <returns>El PDF unido, con Position al principio.</returns>
    Public Shared Function UnePdfsITS(Ficheros() As String) As MemoryStream
        Dim resultado As New MemoryStream
        Dim documento As New Document
        Dim copia As New PdfCopy(documento, resultado) With {.CloseStream = False}
        documento.Open()
        For Each fichero As String In Ficheros
            Dim lector As New PdfReader(fichero)
            For pagina As Integer = 1 To lector.NumberOfPages
                copia.AddPage(copia.GetImportedPage(lector, pagina))
            Next
            copia.FreeReader(lector)
            lector.Close()
        Next
        documento.Close()
        resultado.Position = 0
        Return resultado
    End Function

End Class
End Namespace
