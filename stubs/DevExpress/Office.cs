// Stand-in for the DevExpress office components (spreadsheet, rich text) that 001_zendaVex uses:
// compile-only, see Xaml.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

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
        public RichEditDocumentServerOptions Options { get; } = new RichEditDocumentServerOptions();
        public void LoadDocument(Stream stream, DocumentFormat format) { }
        public void LoadDocument(string fileName, DocumentFormat format) { }
        public API.Native.MailMergeOptions CreateMailMergeOptions() => new API.Native.MailMergeOptions();
        public void MailMerge(API.Native.MailMergeOptions options, Stream output, DocumentFormat format) { }
        public void ExportToPdf(Stream stream, XtraPrinting.PdfExportOptions options = null) { }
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
