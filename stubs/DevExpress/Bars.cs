// Stand-in for the DevExpress WPF suite (bars): compile-only, see Xaml.cs.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

namespace DevExpress.Xpf.Bars
{
    public class ItemClickEventArgs : RoutedEventArgs { }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);
    public enum BarContainerType { None, Top, Bottom, Left, Right, Floating }

    public class BarManager : ContentControl
    {
        public List<BarItem> Items { get; } = new List<BarItem>();
        public List<Bar> Bars { get; } = new List<Bar>();
    }

    public class BarItem : FrameworkContentElement
    {
        public object Content { get; set; }
        public bool IsVisible { get; set; } = true;
        public object Hint { get; set; }
        public DataTemplate ContentTemplate { get; set; }
        /// <summary>
        /// Never raised in this stub; in DevExpress, clicking the item raises it.
        /// </summary>
        public event ItemClickEventHandler ItemClick;
    }
    public class BarButtonItem : BarItem { }
    /// <summary>
    /// Clicking never changes IsChecked or raises CheckedChanged here, unlike DevExpress, where a
    /// click toggles the item.
    /// </summary>
    public class BarCheckItem : BarItem { public bool? IsChecked { get; set; } public event ItemClickEventHandler CheckedChanged; }
    public class BarStaticItem : BarItem { }
    public class BarSubItem : BarItem { public List<BarItemLinkBase> ItemLinks { get; } = new List<BarItemLinkBase>(); }
    public class BarEditItem : BarItem
    {
        public double EditWidth { get; set; }
        public object EditValue { get; set; }
        public DevExpress.Xpf.Editors.Settings.BaseEditSettings EditSettings { get; set; }
        public event RoutedEventHandler EditValueChanged;
    }

    public class BarItemLinkBase : FrameworkContentElement { }
    public class BarItemLinkSeparator : BarItemLinkBase { }
    public class BarItemLink : BarItemLinkBase { public string BarItemName { get; set; } }
    public class BarButtonItemLink : BarItemLink { }
    public class BarCheckItemLink : BarItemLink { }
    public class BarStaticItemLink : BarItemLink { }
    public class BarSubItemLink : BarItemLink { }
    public class BarEditItemLink : BarItemLink { }

    public class BarDockInfo { public BarContainerType ContainerType { get; set; } }

    [ContentProperty("ItemLinks")]
    public class Bar : FrameworkContentElement
    {
        public string Caption { get; set; }
        public bool UseWholeRow { get; set; }
        public bool IsStatusBar { get; set; }
        public bool Visible { get; set; } = true;
        public BarDockInfo DockInfo { get; set; }
        public List<BarItemLinkBase> ItemLinks { get; } = new List<BarItemLinkBase>();
    }
}
