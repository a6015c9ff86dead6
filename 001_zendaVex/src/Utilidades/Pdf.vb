' Converts a document in any format RichEditDocumentServer can load into a compressed PDF. The
' path overload opens the source for reading and creates or overwrites the destination, then hands
' both streams to the stream overload, which loads, exports and disposes the server.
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
Public Class Pdf

    Public Shared Sub DocumentoApdf(DocumentoOrigen As String, TipoDocumentoOrigen As DocumentFormat, PdfDestino As String)
        Try
            ' Using closes both files even when the conversion fails; the stream overload never
            ' closes the streams it is given.
            Using stream1 As New FileStream(DocumentoOrigen, FileMode.Open, FileAccess.Read), stream2 As New FileStream(PdfDestino, FileMode.Create, FileAccess.ReadWrite)

                DocumentoApdf(stream1, TipoDocumentoOrigen, stream2)

            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    Public Shared Sub DocumentoApdf(DocumentoOrigen As Stream, TipoDocumentoOrigen As DocumentFormat, PdfDestino As Stream)
        Try
            Dim docServer As New RichEditDocumentServer

            docServer.LoadDocument(DocumentoOrigen, TipoDocumentoOrigen)

            docServer.Options.Export.Html.EmbedImages = True

            ' Exportamos el documento a Pdf
            Dim op As New PdfExportOptions()
            op.Compressed = True
            docServer.ExportToPdf(PdfDestino, op)

            docServer.Dispose()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub


End Class
End Namespace
