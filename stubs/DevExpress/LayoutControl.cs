// Stand-in for the DevExpress WPF suite (layout control): compile-only, see Xaml.cs.
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.LayoutControl
{
    public class LayoutGroup : StackPanel { }
    public class LayoutControl : LayoutGroup { }
    public class LayoutItem : ContentControl { public object Label { get; set; } }
}
