// Stand-in for DevExpress DevExpress.Xpf.Grid WPF controls, called members only: GridControl, GridColumn, TableView,
// their events and localizer, LookUpEdit, and the DevExpress.Data enums they take. WPF does not run here: these let
// the XAML and code compile and keep what they set. Rows are the items of ItemsSource that fit FilterCriteria, in
// their order; a row handle is a row's index.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;
using DevExpress.Data;
using DevExpress.Data.Filtering;
using DevExpress.Data.Filtering.Helpers;
using DevExpress.Utils.Localization;
using DevExpress.Xpf.Editors;
using DevExpress.Xpf.Editors.Settings;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/grid", "DevExpress.Xpf.Grid")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/grid", "DevExpress.Xpf.Grid.LookUp")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/grid/internal", "DevExpress.Xpf.Grid")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/grid/themekeys", "DevExpress.Xpf.Grid")]

namespace DevExpress.Data
{
    public enum ColumnSortOrder
    {
        None,
        Ascending,
        Descending
    }

    public enum UnboundColumnType
    {
        Bound,
        String
    }

    public enum SummaryItemType
    {
        Custom
    }
}

namespace DevExpress.Xpf.Grid
{
    public enum AutoGenerateColumnsMode
    {
        AddNew,
        None
    }

    public enum BestFitMode
    {
        Default,
        AllRows,
        VisibleRows
    }

    public enum ContextMenuShowMode
    {
        Default,
        TreeView
    }

    public enum NewItemRowPosition
    {
        None,
        Top,
        Bottom
    }

    public enum EditFormShowMode
    {
        None,
        Dialog
    }

    public enum GridSummaryItemAlignment
    {
        Default,
        Left,
        Right
    }

    public class CellValue
    {
        public string Property { get; set; }
    }

    public class CellValueChangedEventArgs : RoutedEventArgs
    {
        public int RowHandle { get; set; }
        public CellValue Cell { get; set; }
    }

    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public class InitNewRowEventArgs : RoutedEventArgs
    {
        public int RowHandle { get; set; }
    }

    public delegate void InitNewRowEventHandler(object sender, InitNewRowEventArgs e);

    public class EditorEventArgs : RoutedEventArgs
    {
        public BaseEdit Editor { get; set; }
        public int RowHandle { get; set; }
        public object Row { get; set; }
        public GridColumn Column { get; set; }
    }

    public delegate void EditorEventHandler(object sender, EditorEventArgs e);

    public class ShowingEditorEventArgs : RoutedEventArgs
    {
        public int RowHandle { get; set; }
        public object Row { get; set; }
    }

    public delegate void ShowingEditorEventHandler(object sender, ShowingEditorEventArgs e);

    public class SelectedItemChangedEventArgs : RoutedEventArgs
    {
        public object NewItem { get; set; }
    }

    public delegate void SelectedItemChangedEventHandler(object sender, SelectedItemChangedEventArgs e);

    public class CurrentItemChangedEventArgs : RoutedEventArgs
    {
    }

    public delegate void CurrentItemChangedEventHandler(object sender, CurrentItemChangedEventArgs e);

    public class CurrentColumnChangedEventArgs : RoutedEventArgs
    {
    }

    public delegate void CurrentColumnChangedEventHandler(object sender, CurrentColumnChangedEventArgs e);

    public class CustomGroupDisplayTextEventArgs : RoutedEventArgs
    {
        public object Value { get; set; }
        public string DisplayText { get; set; }
    }

    public delegate void CustomGroupDisplayTextEventHandler(object sender, CustomGroupDisplayTextEventArgs e);

    public class GridColumn : FrameworkContentElement
    {
        public string FieldName { get; set; }
        public object Header { get; set; }
        public BaseEditSettings EditSettings { get; set; }
        public DataTemplate CellTemplate { get; set; }
        public DataTemplate EditFormCellTemplate { get; set; }
        public BindingBase Binding { get; set; }
        public bool Visible { get; set; } = true;
        public int VisibleIndex { get; set; }
        public bool ReadOnly { get; set; }
        public bool AllowEditing { get; set; } = true;
        public bool AllowColumnFiltering { get; set; } = true;
        public bool AllowResizing { get; set; } = true;
        public BestFitMode BestFitMode { get; set; }
        public ContextMenuShowMode ContextMenuShowMode { get; set; }
        public double Width { get; set; }
        public double MinWidth { get; set; }
        public double MaxWidth { get; set; }
        public int SortIndex { get; set; }
        public ColumnSortOrder SortOrder { get; set; }
        public UnboundColumnType UnboundType { get; set; }
        public string UnboundExpression { get; set; }
    }

    // Also indexed by field name; a name no column has gives null.
    public class GridColumnCollection : ObservableCollection<GridColumn>
    {
        public GridColumn this[string fieldName] => this.FirstOrDefault(column => column.FieldName == fieldName);
    }

    public class GridSummaryItem
    {
        public string FieldName { get; set; }
        public SummaryItemType SummaryType { get; set; }
        public GridSummaryItemAlignment Alignment { get; set; }
        public string DisplayFormat { get; set; }
    }

    public class GroupSortInfo
    {
        public string FieldName { get; set; }
        public ColumnSortOrder SortOrder { get; set; }
    }

    public class TableView : Control
    {
        public GridControl DataControl { get; internal set; }
        public bool AllowEditing { get; set; } = true;
        public int FocusedRowHandle { get; set; }
        public bool AllowColumnFiltering { get; set; } = true;
        public bool AllowColumnMenu { get; set; } = true;
        public bool AllowGrouping { get; set; } = true;
        public bool DynamicColumnSortingEnabled { get; set; } = true;
        public EditFormShowMode EditFormShowMode { get; set; }
        public NewItemRowPosition NewItemRowPosition { get; set; }
        public bool ShowCheckBoxSelectorColumn { get; set; }
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowHorizontalLines { get; set; } = true;
        public bool ShowNewItemRow { get; set; }
        public ObservableCollection<object> FormatConditions { get; } = new ObservableCollection<object>();
        public DataTemplate GroupValueTemplate { get; set; }

        /// <summary>
        /// None of these five events is raised in this stub; DevExpress raises them as cells are
        /// edited, new rows are started and editors are shown.
        /// </summary>
        public event CellValueChangedEventHandler CellValueChanged;
        public event CellValueChangedEventHandler CellValueChanging;
        public event InitNewRowEventHandler InitNewRow;
        public event EditorEventHandler ShownEditor;
        public event ShowingEditorEventHandler ShowingEditor;

        // No cell editor is open and no search panel is shown here, so there is nothing to post, commit, close or hide.
        public void PostEditor()
        {
        }

        public void CommitEditing()
        {
        }

        public void CloseEditor()
        {
        }

        public void HideSearchPanel()
        {
        }

        /// <summary>
        /// AddNewRow only moves the focus to NewItemRowHandle here: no item is added and InitNewRow
        /// is not raised, unlike DevExpress.
        /// </summary>
        public void AddNewRow() => FocusedRowHandle = GridControl.NewItemRowHandle;

        public void MoveFirstRow() => FocusedRowHandle = 0;

        public void MovePrevRow() => FocusedRowHandle = Math.Max(FocusedRowHandle - 1, 0);

        public void MoveLastRow() => FocusedRowHandle = DataControl.VisibleRowCount - 1;
    }

    [ContentProperty("Columns")]
    public class GridControl : Control
    {
        // The program also compares row handles with this value written out (e.g. CheckInvoice.xaml.vb).
        public const int NewItemRowHandle = -2147483647;

        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(nameof(ItemsSource), typeof(object), typeof(GridControl));

        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(nameof(SelectedItem), typeof(object), typeof(GridControl),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((GridControl)d).SelectedItemChanged?.Invoke(d,
                new SelectedItemChangedEventArgs { NewItem = e.NewValue })));

        // The criteria as text, e.g. "[CreditorNumber] = 'K100'": setting it sets FilterCriteria.
        public static readonly DependencyProperty FilterStringProperty = DependencyProperty.Register(nameof(FilterString), typeof(string), typeof(GridControl),
            new PropertyMetadata(null, (d, e) => ((GridControl)d).FilterCriteria = CriteriaOperator.Parse((string)e.NewValue)));

        private TableView view;
        private CriteriaOperator filterCriteria;

        public object ItemsSource
        {
            get { return GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public object SelectedItem
        {
            get { return GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        public TableView View
        {
            get { return view; }
            set { view = value; if (value != null) value.DataControl = this; }
        }

        public GridColumnCollection Columns { get; } = new GridColumnCollection();
        public IList SelectedItems { get; set; } = new List<object>();
        public GridColumn CurrentColumn { get; set; }
        public AutoGenerateColumnsMode AutoGenerateColumns { get; set; }
        public ObservableCollection<GridSummaryItem> GroupSummary { get; } = new ObservableCollection<GridSummaryItem>();
        public ObservableCollection<GroupSortInfo> GroupSortInfo { get; } = new ObservableCollection<GroupSortInfo>();

        public string FilterString
        {
            get { return (string)GetValue(FilterStringProperty); }
            set { SetValue(FilterStringProperty, value); }
        }

        /// <summary>
        /// Setting FilterCriteria here leaves FilterString with its last text; DevExpress keeps the
        /// two in step.
        /// </summary>
        public CriteriaOperator FilterCriteria
        {
            get { return filterCriteria; }
            set { filterCriteria = value; FilterChanged?.Invoke(this, new RoutedEventArgs()); }
        }

        public int VisibleRowCount => GetAllFilteredAndSortedRows().Count;

        /// <summary>
        /// CustomGroupDisplayText, CurrentItemChanged and CurrentColumnChanged are never raised
        /// here, and setting CurrentColumn raises nothing, while DevExpress raises
        /// CurrentColumnChanged when the current column changes.
        /// </summary>
        public event CustomGroupDisplayTextEventHandler CustomGroupDisplayText;
        public event RoutedEventHandler FilterChanged;
        public event SelectedItemChangedEventHandler SelectedItemChanged;
        public event CurrentItemChangedEventHandler CurrentItemChanged;
        public event CurrentColumnChangedEventHandler CurrentColumnChanged;

        /// <summary>
        /// Rows are only filtered, never sorted or grouped: SortOrder, SortIndex and GroupSortInfo
        /// are ignored and the ItemsSource order stands, whereas DevExpress orders the rows by
        /// them.
        /// </summary>
        public IList<object> GetAllFilteredAndSortedRows()
        {
            return ((ItemsSource as IEnumerable) ?? new object[0]).Cast<object>()
                .Where(row => new ExpressionEvaluator(TypeDescriptor.GetProperties(row), FilterCriteria).Fit(row)).ToList();
        }

        public object GetCellValue(int rowHandle, string fieldName)
        {
            // A handle outside the rows, such as NewItemRowHandle, makes this throw here;
            // DevExpress returns null for a handle that has no row.
            var row = GetAllFilteredAndSortedRows()[rowHandle];
            return TypeDescriptor.GetProperties(row)[fieldName].GetValue(row);
        }

        public object GetCellValue(int rowHandle, GridColumn column) => GetCellValue(rowHandle, column.FieldName);

        // A value of another type is converted to the field's type (e.g. 1 to True).
        public void SetCellValue(int rowHandle, string fieldName, object value)
        {
            var row = GetAllFilteredAndSortedRows()[rowHandle];
            var property = TypeDescriptor.GetProperties(row)[fieldName];
            var type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            property.SetValue(row, value == null || type.IsInstanceOfType(value) ? value : Convert.ChangeType(value, type, CultureInfo.CurrentCulture));
        }

        // Rows are not drawn here, so there is nothing to refresh.
        public void RefreshRow(int rowHandle)
        {
        }
    }

    public enum GridControlStringId
    {
        PopupFilterAll,
        PopupFilterBlanks,
        PopupFilterNonBlanks,
        DateFiltering_FilterBySpecificDateFilterName,
        DateFiltering_ShowAllFilterName,
        DateFiltering_LaterThisYearFilterName,
        DateFiltering_EarlierThisYearFilterName,
        DateFiltering_PriorToThisYearFilterName
    }

    public class GridControlLocalizer : XtraLocalizer<GridControlStringId>
    {
    }
}

namespace DevExpress.Xpf.Grid.LookUp
{
    public class LookUpEdit : LookUpEditBase
    {
    }
}
