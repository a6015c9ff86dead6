// Stand-in for the DevExpress WPF suite (grid): compile-only, see Xaml.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using DevExpress.Utils;

namespace DevExpress.Xpf.Grid
{
    public enum MultiSelectMode { None, Row, MultipleRow, Cell }
    public enum FilterPopupMode { Default, List, CheckedList, Custom, Date, DateAlt, DateSmart, DateCompact, Excel, ExcelSmart }
    public enum SearchPanelParseMode { Mixed, Exact, Or, And }
    public enum SearchPanelPosition { Top, OverGroupPanel }
    public enum ExceptionMode { DisplayError, ThrowException, NoAction, Ignore }

    public class ColumnBase : FrameworkContentElement
    {
        public object Header { get; set; }
        public string FieldName { get; set; }
        public BindingBase Binding { get; set; }
        public DataTemplate CellTemplate { get; set; }
        public bool ReadOnly { get; set; }
        public DefaultBoolean AllowEditing { get; set; }
        public bool Visible { get; set; } = true;
        public FilterPopupMode FilterPopupMode { get; set; }
        public bool AllowPrinting { get; set; } = true;
        public double Width { get; set; }
        public int VisibleIndex { get; set; }
        public bool TabStop { get; set; } = true;
        public bool IsSmart { get; set; }
        public DevExpress.Data.UnboundColumnType UnboundType { get; set; }
        public HorizontalAlignment HorizontalHeaderContentAlignment { get; set; }
        public Editors.Settings.BaseEditSettings EditSettings { get; set; }
    }
    public class GridColumn : ColumnBase
    {
        public bool IsGrouped { get; set; }
        public event GridCellValidationEventHandler Validate;
    }

    public class GridCellValidationEventArgs : Editors.ValidationEventArgs { }
    public delegate void GridCellValidationEventHandler(object sender, GridCellValidationEventArgs e);
    public class GridRowValidationEventArgs : Editors.ValidationEventArgs { public int RowHandle { get; set; } }
    public delegate void GridRowValidationEventHandler(object sender, GridRowValidationEventArgs e);
    public class InvalidRowExceptionEventArgs : RoutedEventArgs { public ExceptionMode ExceptionMode { get; set; } }
    public delegate void InvalidRowExceptionEventHandler(object sender, InvalidRowExceptionEventArgs e);
    public class GridSelectionChangedEventArgs : RoutedEventArgs { }
    public delegate void GridSelectionChangedEventHandler(object sender, GridSelectionChangedEventArgs e);
    public class RowFilterEventArgs : EventArgs { public int ListSourceRowIndex { get; set; } public bool Visible { get; set; } public bool Handled { get; set; } }
    public delegate void RowFilterEventHandler(object sender, RowFilterEventArgs e);
    public class ItemsSourceChangedEventArgs : EventArgs { }
    public delegate void ItemsSourceChangedEventHandler(object sender, ItemsSourceChangedEventArgs e);
    public class GridColumnDataEventArgs : EventArgs
    {
        public GridControl Source { get; set; }
        public object GetListSourceFieldValue(string fieldName) => null;
        public ColumnBase Column { get; set; }
        public int ListSourceRowIndex { get; set; }
        public bool IsGetData { get; set; }
        public bool IsSetData { get; set; }
        public object Value { get; set; }
    }

    public class EditGridCellData : DependencyObject { public object Value { get; set; } }

    public class DataViewBase : Control, Printing.IPrintableControl
    {
        public bool PrintAutoWidth { get; set; }
        /// <summary>
        /// These export methods write nothing to the stream or file, whereas DevExpress writes the
        /// view's rows in the named format.
        /// </summary>
        public void ExportToXls(System.IO.Stream stream) { }
        public void ExportToXlsx(System.IO.Stream stream) { }
        public void ExportToXls(string filePath) { }
        public void ExportToXlsx(string filePath) { }
        public void ExportToCsv(string filePath) { }
        public DataControlBase DataControl { get; set; }
        public bool IsFocusedRowModified { get; set; }
        public bool ShowSearchPanelCloseButton { get; set; }
        public Editors.FindMode SearchPanelFindMode { get; set; }
        public void ShowSearchPanel(bool moveFocus) { }
        public void MoveNextCell() { }
        public void CancelRowEdit() { }
        public bool AllowEditing { get; set; }
        public bool HasValidationError { get; set; }
        public int FocusedRowHandle { get; set; }
        public string SearchString { get; set; }
        public SearchPanelParseMode SearchPanelParseMode { get; set; }
        public SearchPanelPosition SearchPanelPosition { get; set; }
        public void CommitEditing() { }
        public void MoveNextRow() { }
        /// <summary>
        /// This always returns false, whereas DevExpress reports whether the row with that handle
        /// is selected.
        /// </summary>
        public bool IsRowSelected(int rowHandle) => false;
        public bool IsEditing { get; }
    }
    public class GridViewBase : DataViewBase
    {
        public bool ShowGroupPanel { get; set; }
        public event GridRowValidationEventHandler ValidateRow;
        public event InvalidRowExceptionEventHandler InvalidRowException;
        public void DeleteRow(int rowHandle) { }
        public GridControl Grid => DataControl as GridControl;
    }
    public class TableView : GridViewBase
    {
        public bool AutoWidth { get; set; }
        public bool AllowFixedColumnMenu { get; set; }
        public bool ShowCheckBoxSelectorColumn { get; set; }
        public Control SearchControl { get; set; }
    }

    public class DataProviderBase
    {
        public Dictionary<string, DevExpress.Data.DataColumnInfo> Columns { get; } = new Dictionary<string, DevExpress.Data.DataColumnInfo>();
    }

    public class DataControlBase : Control
    {
        public const int NewItemRowHandle = -2147483647;
        public IList SelectedItems { get; } = new ArrayList();
        /// <summary>
        /// Saving and restoring do nothing with the stream here, unlike DevExpress, which writes
        /// and reads the grid's layout.
        /// </summary>
        public void SaveLayoutToStream(System.IO.Stream stream) { }
        public void RestoreLayoutFromStream(System.IO.Stream stream) { }
        public void BeginDataUpdate() { }
        public void EndDataUpdate() { }
        /// <summary>
        /// This always returns an empty array, whereas DevExpress returns the handles of the
        /// selected rows.
        /// </summary>
        public int[] GetSelectedRowHandles() => new int[0];
        public object ItemsSource { get; set; }
        public object CurrentItem { get; set; }
        public int VisibleRowCount { get; set; }
        public MultiSelectMode SelectionMode { get; set; }
        public ColumnBase CurrentColumn { get; set; }
        public event ItemsSourceChangedEventHandler ItemsSourceChanged;
        protected virtual void OnItemsSourceChanged(object oldValue, object newValue) { }
        public void BeginSelection() { }
        public void EndSelection() { }
        public void SelectItem(int rowHandle) { }
        public void SelectAll() { }
        public void UnselectAll() { }
        public void RefreshData() { }
    }

    public class GridControl : DataControlBase
    {
        public GridControl() { }
        public GridControl(Native.IDataControlOriginationElement dcoe) { }
        public ObservableCollection<GridColumn> Columns { get; } = new ObservableCollection<GridColumn>();
        public DataViewBase View { get; set; }
        internal DataProviderBase DataProvider { get; } = new DataProviderBase();
        protected DataProviderBase DataProviderBase => DataProvider;
        public event GridSelectionChangedEventHandler SelectionChanged;
        public event RoutedEventHandler StartGrouping;
        public event RoutedEventHandler EndGrouping;
        public event RowFilterEventHandler CustomRowFilter;
        public event EventHandler<GridColumnDataEventArgs> CustomUnboundColumnData;
        public int GetRowLevelByRowHandle(int rowHandle) => 0;
        public void SetCellValue(int rowHandle, string fieldName, object value) { }
        protected virtual void ApplyFilter(bool checkFilterEnabled, bool skipIfFilterEquals = false) { }
        /// <summary>
        /// Row handles and list indexes pass through unchanged here, whereas DevExpress maps them
        /// through the grid's sorting, grouping and filtering.
        /// </summary>
        public int GetRowHandleByListIndex(int listIndex) => listIndex;
        public int GetListIndexByRowHandle(int rowHandle) => rowHandle;
        public object GetRowByListIndex(int listIndex) => null;
        public int GetRowHandleByVisibleIndex(int visibleIndex) => visibleIndex;
        public bool IsGroupRowHandle(int rowHandle) => rowHandle < 0;
        public bool IsGroupRowExpanded(int rowHandle) => true;
        public int GetChildRowCount(int rowHandle) => 0;
        public int GetChildRowHandle(int rowHandle, int childIndex) => 0;
        /// <summary>
        /// This always returns an empty string, whereas DevExpress gives the cell's formatted text.
        /// </summary>
        public string GetCellDisplayText(int rowHandle, GridColumn column) => "";
        /// <summary>
        /// This always returns null, whereas DevExpress returns the data item behind the row.
        /// </summary>
        public object GetRow(int rowHandle) => null;
    }
}

namespace DevExpress.Xpf.Grid
{
    public class RowIndicator : Control { }
}

namespace DevExpress.Xpf.Data
{
    public class RowHandle { public int Value { get; set; } }
}

namespace DevExpress.Xpf.Grid.Native
{
    public interface IDataControlOriginationElement { }
}

namespace DevExpress.Xpf.Grid.LookUp
{
    public class LookUpEdit : Editors.LookUpEditBase { }
}
