' Mail-merges the rows of a DataTable into a DOCX template with DevExpress RichEditDocumentServer
' and returns the result as bytes, either as one merged DOCX or as a PDF. For PDF, CombinaDocx
' cuts the rows into blocks of NumRegBloque. It merges each block through Combinar into a
' temporary DOCX file, and the path overload of ExportarApdf turns that file into a temporary PDF.
' The PDFs are then joined in block order with zaldeZo.pdf.UnePdfsITS. Each method rethrows a
' failure as a new Exception with the same message and the original as InnerException.
Imports System.IO
Imports DevExpress.Pdf
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraRichEdit.Import.Doc
Imports DevExpress.Office
Imports DevExpress.Office.Utils
Imports DevExpress.XtraPrinting

Namespace Utilidades
Public Class Docx

    Public Shared Function CombinaDocx(tabla As DataTable, Plantilla() As Byte, FormatoPDF As Boolean, Optional NumRegBloque As Integer = 1000) As Byte()
        Try
            If FormatoPDF Then
                'Exportacion a PDF.
                'Calculamos el numeor de bloques
                Dim NumBloques As Integer = Int(((tabla.Rows.Count - 1) / NumRegBloque))

                ' NumBloques is the last block index, so each array holds NumBloques + 1 paths:
                ' with 2500 rows and blocks of 1000, Int(2499 / 1000) = 2 gives blocks 0, 1 and 2.
                ' With no rows, Int(-0.001) floors to -1, the arrays are empty and the loop is
                ' skipped.
                Dim FicherosPDF(NumBloques) As String
                Dim FicherosDOCX(NumBloques) As String
                Dim DOC As New MemoryStream(Plantilla)
                For BlqActual = 0 To NumBloques
                    FicherosDOCX(BlqActual) = norbeno.Utilidades.ObtieneFicheroAleatorio("docx")
                    FicherosPDF(BlqActual) = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")
                    Dim fs As New System.IO.FileStream(FicherosDOCX(BlqActual), System.IO.FileMode.CreateNew, System.IO.FileAccess.Write)

                    Dim RegInicial As Integer = (BlqActual * NumRegBloque)
                    ' The last block is clamped to the final row: block 2 of 2500 rows runs from
                    ' 2000 to Math.Min(2999, 2499) = 2499.
                    Dim RegFinal As Integer = Math.Min((BlqActual * NumRegBloque) + (NumRegBloque - 1), tabla.Rows.Count - 1)

                    Debug.WriteLine(Now.ToString & " Bloque " & BlqActual.ToString & " " & RegInicial & "-" & RegFinal)

                    ' A new stream over the template is made for every block so each merge reads
                    ' the template from its first byte.
                    DOC = New System.IO.MemoryStream(Plantilla)
                    Try
                        Combinar(DOC, tabla, fs, RegInicial, RegFinal, DocumentFormat.OpenXml)
                    Finally
                        ' Closing in Finally releases the DOCX file even when the merge fails, and
                        ' must happen before ExportarApdf reopens the file by path.
                        fs.Close()
                    End Try
                    ' Forcing a collection between steps frees the previous document server's
                    ' memory before the next conversion starts.
                    GC.Collect()
                    GC.WaitForPendingFinalizers()

                    Debug.WriteLine(Now.ToString & " Bloque " & BlqActual.ToString & " " & RegInicial & "-" & RegFinal & " a pdf")

                    ExportarApdf(FicherosDOCX(BlqActual), FicherosPDF(BlqActual))

                    Debug.WriteLine(Now.ToString & " Fin Bloque " & BlqActual.ToString & " " & RegInicial & "-" & RegFinal & " a pdf")
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                Next

                'Unimos los ficheros.
                Dim ResultadoPDF As New MemoryStream
                ResultadoPDF = zaldeZo.pdf.UnePdfsITS(FicherosPDF)

                ' The bytes are copied out before the temporary files are deleted; deletion is
                ' reached only when every block and the join succeeded.
                CombinaDocx = ResultadoPDF.ToArray
                ' The temporary files are not needed once joined.
                For BlqActual = 0 To NumBloques
                    File.Delete(FicherosDOCX(BlqActual))
                    File.Delete(FicherosPDF(BlqActual))
                Next
            Else

                Dim Fichero As String
                ' Paths are drawn until one does not exist yet, so the CreateNew below does not
                ' find a file already there.
                Do
                    Fichero = norbeno.Utilidades.ObtieneFicheroAleatorio("docx")
                Loop While File.Exists(Fichero)
                Dim fs As New System.IO.FileStream(Fichero, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write)


                Try
                    ' Without PDF output the whole table, rows 0 to Count - 1, is merged in a
                    ' single pass.
                    Combinar(New System.IO.MemoryStream(Plantilla), tabla, fs, 0, tabla.Rows.Count - 1, DocumentFormat.OpenXml)
                Finally
                    fs.Close()
                End Try
                CombinaDocx = File.ReadAllBytes(Fichero)
                File.Delete(Fichero)

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function


    ''' <summary>
    ''' Loads the template in Formato, merges the records PrimerRegistro to UltimoRegistro of Datos
    ''' (zero-based, inclusive) and writes the merged document to Destino in the same format;
    ''' Destino is left open for the caller to close.
    ''' </summary>
    Public Shared Sub Combinar(Plantilla As Stream, Datos As DataTable, Destino As Stream, PrimerRegistro As Integer, UltimoRegistro As Integer, Formato As DevExpress.XtraRichEdit.DocumentFormat)

        Try
            Dim docServer As New RichEditDocumentServer

            docServer.LoadDocument(Plantilla, Formato)
            Dim mo As MailMergeOptions = docServer.CreateMailMergeOptions()
            mo.FirstRecordIndex = PrimerRegistro
            mo.LastRecordIndex = UltimoRegistro
            mo.MergeMode = MergeMode.NewSection

            docServer.Options.MailMerge.DataSource = Datos
            docServer.Options.MailMerge.ViewMergedData = True
            docServer.Options.Export.Html.EmbedImages = True
            docServer.Options.MailMerge.ActiveRecord = 0

            docServer.MailMerge(mo, Destino, Formato)
            docServer.Dispose()

            GC.Collect()
            GC.WaitForPendingFinalizers()

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Reads an OpenXml file and writes it as PDF to FicheroDestino, overwriting any existing file;
    ''' the Finally closes the output and disposes the server even if the export fails.
    ''' </summary>
    Public Shared Sub ExportarApdf(FicheroOrigen As String, FicheroDestino As String)

        Try
            Dim docServer As New RichEditDocumentServer

            docServer.LoadDocument(FicheroOrigen, DocumentFormat.OpenXml)


            docServer.Options.Export.Html.EmbedImages = True

            ' Create a stream.
            Dim stream__1 As New FileStream(FicheroDestino, FileMode.Create, FileAccess.Write)

            ' Export the document to the Pdf format.
            Try
                docServer.ExportToPdf(stream__1)
            Finally
                stream__1.Close()
                docServer.Dispose()
            End Try

            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same conversion for streams, but with compressed PDF output, and neither stream is closed
    ''' here.
    ''' </summary>
    Public Shared Sub ExportarApdf(Documento As Stream, Destino As Stream)

        Try
            Dim docServer As New RichEditDocumentServer

            docServer.LoadDocument(Documento, DocumentFormat.OpenXml)

            docServer.Options.Export.Html.EmbedImages = True

            ' Exportamos el documento a Pdf
            Dim op As New PdfExportOptions()
            op.Compressed = True
            docServer.ExportToPdf(Destino, op)

            docServer.Dispose()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub


End Class
End Namespace
