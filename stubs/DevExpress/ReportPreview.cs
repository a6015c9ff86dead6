// Stand-in for the DevExpress WPF suite (printing: the report preview model and the export
// settings), compile-only like the rest of this folder: the types that ucVisualizadorInformes.xaml
// and tsXtraReportPreviewModel in 001_zendaVex use. Nothing here runs.
using System;
using System.Windows;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/printing", "DevExpress.Xpf.Printing")]

namespace DevExpress.XtraReports
{
    public interface IReport : IDisposable { }
}

namespace DevExpress.Xpf.Printing
{
    public class XtraReportPreviewModel : IDisposable
    {
        public XtraReportPreviewModel(XtraReports.IReport report) { Report = report; }
        public XtraReports.IReport Report { get; set; }
        public void Dispose() { }
    }

    public enum TargetType { None, PageNumber }
    public enum PageNumberKind { Number, NumberOfTotal }

    public static class ExportSettings
    {
        public static void SetTargetType(DependencyObject element, TargetType value) { }
        public static TargetType GetTargetType(DependencyObject element) => TargetType.None;
    }

    public static class PageNumberExportSettings
    {
        public static void SetKind(DependencyObject element, PageNumberKind value) { }
        public static PageNumberKind GetKind(DependencyObject element) => PageNumberKind.Number;
        public static void SetFormat(DependencyObject element, string value) { }
        public static string GetFormat(DependencyObject element) => null;
    }
}
