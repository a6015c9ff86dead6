// Stand-in for the DevExpress WPF suite (docking): compile-only, see Xaml.cs.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.Docking
{
    public enum ClosingBehavior { Default, HideToClosedPanelsCollection, ImmediatelyRemove }
    public enum ClosePageButtonShowMode { Default, InActiveTabPageHeader, InAllTabPageHeaders, InActiveTabPageAndTabControlHeader, InAllTabPagesAndTabControlHeader, InTabControlHeader, NoWhere }

    public class BaseLayoutItem : ContentControl
    {
        public object Caption { get; set; }
        public bool ShowCaption { get; set; }
        public bool AllowClose { get; set; }
        public ClosingBehavior ClosingBehavior { get; set; }
    }
    public class LayoutPanel : BaseLayoutItem { }
    public class DocumentPanel : LayoutPanel { }
    public class LayoutGroup : BaseLayoutItem
    {
        public ObservableCollection<BaseLayoutItem> Items { get; } = new ObservableCollection<BaseLayoutItem>();
        public void Add(BaseLayoutItem item) { Items.Add(item); }
    }
    public class DocumentGroup : LayoutGroup { public ClosePageButtonShowMode ClosePageButtonShowMode { get; set; } }
    public class AutoHideGroup : LayoutGroup { public Dock DockType { get; set; } }

    public class DockController
    {
        /// <summary>
        /// Both return true and do nothing, while DevExpress activates the item or removes the
        /// panel.
        /// </summary>
        public bool Activate(BaseLayoutItem item) => true;
        public bool RemovePanel(BaseLayoutItem item) => true;
    }

    public class DockLayoutManager : Control
    {
        public List<AutoHideGroup> AutoHideGroups { get; } = new List<AutoHideGroup>();
        public LayoutGroup LayoutRoot { get; set; }
        public DockController DockController { get; } = new DockController();
        public BaseLayoutItem ActiveDockItem { get; set; }
        public void Activate(BaseLayoutItem item) { DockController.Activate(item); }
        public event EventHandler<Base.DockItemActivatedEventArgs> DockItemActivated;
        public event EventHandler<Base.DockItemClosedEventArgs> DockItemClosed;
        public event EventHandler<Base.ItemCancelEventArgs> DockItemClosing;
    }

    public static class LayoutItemsHelper
    {
        /// <summary>
        /// Always gives null, while DevExpress finds the manager that holds the item.
        /// </summary>
        public static DockLayoutManager GetDockLayoutManager(DependencyObject item) => null;
    }
}

namespace DevExpress.Xpf.Docking.Base
{
    public class ItemEventArgs : RoutedEventArgs { public BaseLayoutItem Item { get; set; } }
    public class ItemCancelEventArgs : ItemEventArgs { public bool Cancel { get; set; } }
    public class DockItemActivatedEventArgs : ItemEventArgs { }
    public class DockItemClosedEventArgs : ItemEventArgs { }
}
