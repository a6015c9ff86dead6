Imports System.Data
Imports System.Text
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports iTextSharp.text.pdf
Imports zendaVex.Utilidades

''' <summary>
''' Mail merge and PDF export of Utilidades.Docx and Utilidades.Pdf, on a template made here.
''' </summary>
Public Class DocumentosTests

    ' "Hola «Nombre»" as a simple field, then «Ciudad» as a complex one.
    Private Shared Function Plantilla() As Byte()
        ' ToArray is taken after the Using block because disposing the document is what writes the
        ' package into ms; MemoryStream.ToArray still works once the stream is closed.
        Dim ms As New MemoryStream
        Using d = WordprocessingDocument.Create(ms, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            ' The second paragraph builds its field from runs: Begin, the code, Separate, the
            ' shown text, End. Its code carries doubled spaces and a \* MERGEFORMAT switch, so the
            ' merge has to pick out the name Ciudad past both.
            d.AddMainDocumentPart().Document = New Document(New Body(
                New Paragraph(New Run(New Text("Hola ") With {.Space = DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve}),
                              New SimpleField(New Run(New Text("«Nombre»"))) With {.Instruction = " MERGEFIELD Nombre "}),
                New Paragraph(New Run(New FieldChar With {.FieldCharType = FieldCharValues.Begin}),
                              New Run(New FieldCode(" MERGEFIELD  Ciudad  \* MERGEFORMAT ")),
                              New Run(New FieldChar With {.FieldCharType = FieldCharValues.Separate}),
                              New Run(New Text("«Ciudad»")),
                              New Run(New FieldChar With {.FieldCharType = FieldCharValues.End})),
                New SectionProperties()))
        End Using
        Return ms.ToArray
    End Function

    ''' <summary>
    ''' The column names match the two merge fields, and three rows should give three merged copies.
    ''' </summary>
    Private Shared Function Tabla() As DataTable
        Dim t As New DataTable
        t.Columns.Add("Nombre")
        t.Columns.Add("Ciudad")
        t.Rows.Add("Ana", "Bilbao")
        t.Rows.Add("Luis", "Soria")
        t.Rows.Add("Eva", "Lugo")
        Return t
    End Function

    ' The lines of each page, joined by "|": iTextSharp writes each line as a "(text)Tj" string.
    Private Shared Function Paginas(Pdf As Byte()) As String()
        Dim r As New PdfReader(Pdf)
        ' The lazy group stops at the first ")" that is followed by Tj. The content bytes are read
        ' as code page 1252, one character per byte.
        Return Enumerable.Range(1, r.NumberOfPages).Select(Function(i) String.Join("|",
            Regex.Matches(Encoding.GetEncoding(1252).GetString(r.GetPageContent(i)), "\((.*?)\)\s*Tj").Cast(Of Match).Select(Function(m) m.Groups(1).Value))).ToArray
    End Function

    <Fact>
    Public Sub CombinaDocx_UnaSeccionPorFila()
        ' secciones starts with one empty entry. Each paragraph adds its text and "|", and a
        ' paragraph whose properties carry SectionProperties closes the entry and opens a new one.
        ' "Hola Ana|" then "Bilbao|" with a break make the first entry; Eva's last paragraph has
        ' no break, so the list ends at three entries, not four.
        Dim secciones As New List(Of String) From {""}
        ' False asks for a Word document back; the next test passes True and reads PDF pages.
        Using d = WordprocessingDocument.Open(New MemoryStream(Docx.CombinaDocx(Tabla(), Plantilla(), False)), False)
            For Each p In d.MainDocumentPart.Document.Body.Elements(Of Paragraph)()
                secciones(secciones.Count - 1) &= p.InnerText & "|"
                If p.ParagraphProperties?.SectionProperties IsNot Nothing Then secciones.Add("")
            Next
        End Using
        Assert.Equal({"Hola Ana|Bilbao|", "Hola Luis|Soria|", "Hola Eva|Lugo|"}, secciones)
    End Sub

    <Fact>
    Public Sub CombinaDocx_PdfPorBloques_LasFilasEnOrden()
        ' With NumRegBloque 2 the rows are handled in blocks, yet the pages must still read Ana,
        ' Luis, Eva, one page per row.
        Assert.Equal({"Hola Ana|Bilbao", "Hola Luis|Soria", "Hola Eva|Lugo"}, Paginas(Docx.CombinaDocx(Tabla(), Plantilla(), True, NumRegBloque:=2)))
    End Sub

    <Fact>
    Public Sub DocumentoApdf_DeUnDocx()
        ' The PDF path is the docx path with its extension changed, and the Finally removes both
        ' files even if conversion fails.
        Dim docx = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".docx")
        Dim pdf = Path.ChangeExtension(docx, "pdf")
        Try
            File.WriteAllBytes(docx, Plantilla())
            Utilidades.Pdf.DocumentoApdf(docx, DevExpress.XtraRichEdit.DocumentFormat.OpenXml, pdf)
            ' No merge happens here, so the placeholder texts come out as written, and both
            ' paragraphs share one page.
            Assert.Equal({"Hola «Nombre»|«Ciudad»"}, Paginas(File.ReadAllBytes(pdf)))
        Finally
            File.Delete(docx)
            File.Delete(pdf)
        End Try
    End Sub

End Class
