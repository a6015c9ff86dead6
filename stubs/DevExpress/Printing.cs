// Stand-in for the DevExpress WPF suite (printing): compile-only, see Xaml.cs.
using System.Drawing.Printing;
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.Printing
{
    public interface IPrintableControl { }

    public class PrintableControlLink
    {
        /// <summary>
        /// The constructor ignores the control and CreateDocument builds nothing, whereas
        /// DevExpress builds pages from the linked control.
        /// </summary>
        public PrintableControlLink(IPrintableControl printableControl) { }
        public PaperKind PaperKind { get; set; }
        public bool Landscape { get; set; }
        public Margins Margins { get; set; } = new Margins();
        public DataTemplate PageHeaderTemplate { get; set; }
        public DataTemplate PageFooterTemplate { get; set; }
        public object PageHeaderData { get; set; }
        public void CreateDocument(bool buildPagesInBackground = false) { }
    }

    public class LinkPreviewModel
    {
        public LinkPreviewModel(PrintableControlLink link) { Link = link; }
        public PrintableControlLink Link { get; }
    }

    public class DocumentPreview : Control
    {
        public object Model { get; set; }
        public object DocumentSource { get; set; }
    }
}

namespace DevExpress.XtraPrinting
{
    public class PdfExportOptions { public bool Compressed { get; set; } }
}
