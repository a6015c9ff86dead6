// Stand-in for the DevExpress office components (spreadsheet, rich text) that 001_zendaVex uses.
// The spreadsheet part is compile-only (see Xaml.cs): only the WPF containers call it.
// The rich-text server works for what Utilidades/Docx.vb and Utilidades/Pdf.vb call: it loads DOCX
// (DocumentFormat.OpenXml) and plain text, mail-merges the rows of a DataTable into the MERGEFIELD
// fields for real, and exports to PDF (iTextSharp) as plain text only: each paragraph a line, each
// section a page. It renders no layout, fonts or pictures.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;
using IT = iTextSharp.text;

namespace DevExpress.Spreadsheet
{
    public enum DocumentFormat { Undefined, Xlsx, Xls, Xlsm, Csv, Text }

    public class Cell { public void SetValue(object value) { } }
    public class CellRange { public Cell this[int rowIndex, int columnIndex] => new Cell(); }

    public class Worksheet
    {
        public string Name { get; set; }
        public CellRange Cells { get; } = new CellRange();
        public void CopyFrom(Worksheet source) { }
    }

    public class WorksheetCollection : IEnumerable<Worksheet>
    {
        private readonly List<Worksheet> sheets = new List<Worksheet> { new Worksheet { Name = "Sheet1" } };
        public Worksheet this[int index] => sheets[index];
        public Worksheet Add() { var w = new Worksheet { Name = "Sheet" + (sheets.Count + 1) }; sheets.Add(w); return w; }
        public IEnumerator<Worksheet> GetEnumerator() => sheets.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Workbook
    {
        public WorksheetCollection Worksheets { get; } = new WorksheetCollection();
        public bool LoadDocument(Stream stream, DocumentFormat format) => true;
        public void SaveDocument(string fileName, DocumentFormat format) { }
    }
}

namespace DevExpress.XtraRichEdit
{
    public enum DocumentFormat { Undefined, PlainText, Rtf, Html, OpenXml, Mht, WordML, OpenDocument, ePub, Doc }

    public class MailMergeSettings
    {
        public object DataSource { get; set; }
        public bool ViewMergedData { get; set; }
        public int ActiveRecord { get; set; }
    }
    public class HtmlExportSettings { public bool EmbedImages { get; set; } }
    public class ExportSettings { public HtmlExportSettings Html { get; } = new HtmlExportSettings(); }
    public class RichEditDocumentServerOptions
    {
        public MailMergeSettings MailMerge { get; } = new MailMergeSettings();
        public ExportSettings Export { get; } = new ExportSettings();
    }

    public class RichEditDocumentServer : IDisposable
    {
        private byte[] docx; // the loaded document, kept as a DOCX package

        public RichEditDocumentServerOptions Options { get; } = new RichEditDocumentServerOptions();

        public void LoadDocument(Stream stream, DocumentFormat format)
        {
            var copy = new MemoryStream();
            if (format == DocumentFormat.OpenXml)
            {
                stream.CopyTo(copy);
                using (WordprocessingDocument.Open(new MemoryStream(copy.ToArray()), false)) { } // throws if it is no DOCX
            }
            else if (format == DocumentFormat.PlainText)
            {
                string[] lines = new StreamReader(stream).ReadToEnd().Split(new[] { "\r\n", "\n" }, StringSplitOptions.None);
                using (var d = WordprocessingDocument.Create(copy, WordprocessingDocumentType.Document))
                    d.AddMainDocumentPart().Document = new W.Document(new W.Body(lines.Select(l => new W.Paragraph(new W.Run(Text(l))))));
            }
            else throw new NotSupportedException("This stand-in loads DOCX and plain text, not " + format + ".");
            docx = copy.ToArray();
        }

        public void LoadDocument(string fileName, DocumentFormat format)
        {
            using (var stream = File.OpenRead(fileName)) LoadDocument(stream, format);
        }

        public API.Native.MailMergeOptions CreateMailMergeOptions() => new API.Native.MailMergeOptions();

        // Each record from FirstRecordIndex to LastRecordIndex (clamped to the table's last row) gets a
        // copy of the template's body whose MERGEFIELD fields hold that row's values.
        public void MailMerge(API.Native.MailMergeOptions options, Stream output, DocumentFormat format)
        {
            if (format != DocumentFormat.OpenXml) throw new NotSupportedException("This stand-in merges to DOCX, not " + format + ".");
            var table = Options.MailMerge.DataSource as DataTable ?? throw new NotSupportedException("This stand-in merges a DataTable only.");
            var merged = new MemoryStream();
            merged.Write(docx, 0, docx.Length);
            using (var d = WordprocessingDocument.Open(merged, true))
            {
                W.Body body = d.MainDocumentPart.Document.Body;
                var last = (W.SectionProperties)body.Elements<W.SectionProperties>().LastOrDefault()?.CloneNode(true) ?? new W.SectionProperties();
                var template = body.ChildElements.Where(e => !(e is W.SectionProperties)).Select(e => e.CloneNode(true)).ToList();
                body.RemoveAllChildren();
                int end = Math.Min(options.LastRecordIndex, table.Rows.Count - 1);
                for (int i = options.FirstRecordIndex; i <= end; i++)
                {
                    foreach (OpenXmlElement e in template)
                        body.AppendChild(Fill(e.CloneNode(true), table.Rows[i]));
                    if (options.MergeMode == API.Native.MergeMode.NewSection && i < end)
                        EndSection(body, last);
                }
                body.AppendChild(last);
                d.MainDocumentPart.Document.Save();
            }
            byte[] result = merged.ToArray();
            output.Write(result, 0, result.Length);
        }

        // A section ends at a paragraph holding a w:sectPr in its w:pPr.
        private static void EndSection(W.Body body, W.SectionProperties sectPr)
        {
            var p = body.LastChild as W.Paragraph;
            if (p == null || p.ParagraphProperties?.SectionProperties != null) p = body.AppendChild(new W.Paragraph());
            if (p.ParagraphProperties == null) p.ParagraphProperties = new W.ParagraphProperties();
            p.ParagraphProperties.SectionProperties = (W.SectionProperties)sectPr.CloneNode(true);
        }

        // Replaces the simple (w:fldSimple) and complex (w:fldChar ... w:instrText ... w:fldChar) MERGEFIELD
        // fields of e by a run holding the row's value.
        private static OpenXmlElement Fill(OpenXmlElement e, DataRow row)
        {
            foreach (W.SimpleField f in e.Descendants<W.SimpleField>().ToList())
            {
                string name = FieldName(f.Instruction?.Value);
                if (name == null) continue;
                var run = new W.Run();
                W.RunProperties format = f.Descendants<W.RunProperties>().FirstOrDefault();
                if (format != null) run.AppendChild(format.CloneNode(true));
                run.AppendChild(Text(Value(row, name)));
                f.Parent.ReplaceChild(run, f);
            }
            List<W.Run> runs = e.Descendants<W.Run>().ToList();
            for (int i = 0; i < runs.Count; i++)
            {
                if (CharType(runs[i]) != W.FieldCharValues.Begin) continue;
                int depth = 0, j = i;
                bool inCode = true;
                var code = new StringBuilder();
                for (; j < runs.Count; j++)
                {
                    W.FieldCharValues? type = CharType(runs[j]);
                    if (type == W.FieldCharValues.Begin) depth++;
                    else if (type == W.FieldCharValues.End && --depth == 0) break;
                    else if (type == W.FieldCharValues.Separate && depth == 1) inCode = false;
                    if (depth == 1 && inCode) code.Append(string.Concat(runs[j].Elements<W.FieldCode>().Select(c => c.Text)));
                }
                string name = FieldName(code.ToString());
                if (name == null || j == runs.Count) continue;
                // The run that begins the field keeps its formatting and takes the value; the rest goes.
                runs[i].RemoveAllChildren<W.FieldChar>();
                runs[i].AppendChild(Text(Value(row, name)));
                for (int k = i + 1; k <= j; k++) runs[k].Remove();
                i = j;
            }
            return e;
        }

        private static W.FieldCharValues? CharType(W.Run run) => run.GetFirstChild<W.FieldChar>()?.FieldCharType?.Value;

        // "MERGEFIELD Name \* MERGEFORMAT" or MERGEFIELD "Name with spaces": the name; null for other fields.
        private static string FieldName(string code)
        {
            Match m = Regex.Match(code ?? "", @"^\s*MERGEFIELD\s+(?:""([^""]*)""|(\S+))", RegexOptions.IgnoreCase | RegexOptions.CultureInvariant);
            return !m.Success ? null : m.Groups[1].Success ? m.Groups[1].Value : m.Groups[2].Value;
        }

        private static string Value(DataRow row, string column) => row.Table.Columns.Contains(column) ? Convert.ToString(row[column]) : "";

        private static W.Text Text(string text) => new W.Text(text) { Space = SpaceProcessingModeValues.Preserve };

        // Not a renderer: each paragraph becomes a line of plain text, and each section starts a new page.
        public void ExportToPdf(Stream stream, XtraPrinting.PdfExportOptions options = null)
        {
            var pdf = new IT.Document();
            IT.pdf.PdfWriter.GetInstance(pdf, stream).CloseStream = false;
            pdf.Open();
            using (var d = WordprocessingDocument.Open(new MemoryStream(docx), false))
                foreach (W.Paragraph p in d.MainDocumentPart.Document.Body.Descendants<W.Paragraph>())
                {
                    string line = string.Concat(p.Descendants().Select(e => e is W.Text t ? t.Text : e is W.TabChar ? " " : e is W.Break ? "\n" : ""));
                    pdf.Add(new IT.Paragraph(line.Length == 0 ? " " : line));
                    if (p.ParagraphProperties?.SectionProperties != null) pdf.NewPage();
                }
            pdf.Close();
        }

        public void Dispose() { }
    }
}

namespace DevExpress.XtraRichEdit.API.Native
{
    public enum MergeMode { NewParagraph, NewSection, JoinTables }
    public class MailMergeOptions
    {
        public int FirstRecordIndex { get; set; }
        public int LastRecordIndex { get; set; }
        public MergeMode MergeMode { get; set; }
    }
}
