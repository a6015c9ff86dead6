// Stand-in for the DevExpress WPF suite (core, Mvvm, Utils): compile-only, see Xaml.cs.
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.Core
{
    public class DXWindow : Window { }
    public class DXTabControl : ItemsControl { }
    public class DXTabItem : ContentControl { public bool IsSelected { get; set; } }

    public static class DXMessageBox
    {
        public static MessageBoxResult Show(string messageBoxText, string caption = "", MessageBoxButton button = MessageBoxButton.OK, MessageBoxImage icon = MessageBoxImage.None) => MessageBox.Show(messageBoxText, caption, button, icon);
    }

    public enum SplashScreenClosingMode { Default, OnParentClosed, ManualOnly }
    public static class DXSplashScreen
    {
        public static bool IsActive { get; private set; }
        /// <summary>
        /// Only sets IsActive and shows no window, whereas DevExpress opens the splash screen of
        /// type T.
        /// </summary>
        public static void Show<T>(WindowStartupLocation startupLocation = WindowStartupLocation.CenterScreen, object owner = null, SplashScreenClosingMode closingMode = SplashScreenClosingMode.Default) { IsActive = true; }
        /// <summary>
        /// Empty: the state goes nowhere, unlike DevExpress, which passes it to the open splash
        /// screen.
        /// </summary>
        public static void SetState(object state) { }
        public static void Close() { IsActive = false; }
    }

    public class Locker
    {
        private int count;
        public bool IsLocked => count > 0;
        public void Lock() { count++; }
        public void Unlock() { if (count > 0) count--; }
        public void DoLockedAction(Action action) { Lock(); try { action(); } finally { Unlock(); } }
    }

    public class ObservableCollectionCore<T> : ObservableCollection<T>
    {
        /// <summary>
        /// Both are empty here, so each change still raises its own notification; DevExpress holds
        /// the notifications back until EndUpdate.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }
}

namespace DevExpress.Xpf.Core.Native
{
    public static class LayoutHelper
    {
        public static T FindParentObject<T>(DependencyObject child) where T : class
        {
            for (var d = child; d != null; d = System.Windows.Media.VisualTreeHelper.GetParent(d))
                if (d is T t) return t;
            return null;
        }
        public static FrameworkElement FindElementByName(FrameworkElement treeRoot, string name) => treeRoot?.FindName(name) as FrameworkElement;
    }
}

namespace DevExpress.Mvvm
{
    public class DelegateCommand<T> : System.Windows.Input.ICommand
    {
        private readonly Action<T> execute;
        public DelegateCommand(Action<T> execute) { this.execute = execute; }
        public event EventHandler CanExecuteChanged;
        public bool CanExecute(object parameter) => true;
        public void Execute(object parameter) { execute((T)parameter); }
    }
}

namespace DevExpress.Mvvm.UI.Interactivity
{
    public abstract class Behavior<T> : Freezable where T : DependencyObject
    {
        protected T AssociatedObject { get; private set; }
        protected virtual void OnAttached() { }
        protected virtual void OnDetaching() { }
        protected override Freezable CreateInstanceCore() => (Freezable)Activator.CreateInstance(GetType());
    }
}

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
}

namespace DevExpress.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public class DataColumnInfo { public Type Type { get; set; } }
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ErrorType { None, Default, Information, Warning, Critical }
}
