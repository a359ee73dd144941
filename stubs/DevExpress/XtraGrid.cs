// Stand-in for DevExpress.XtraGrid and its Columns/Views namespaces (DevExpress WinForms grid): a
// GridControl shows its DataSource's rows in a DataGridView through the columns its GridView defines,
// with row handles, sorting, grouping (negative group-row handles), check-box multi-selection, the
// RowStyle/SelectionChanged/CustomDrawCell events, a master/detail level, summaries and ExportToXls
// (a real .xls written with NPOI).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid
{
    public enum ColumnFilterMode { Value, DisplayText }
    public enum ColumnSortMode { Default, Value, DisplayText, Custom }

    public class GridSummaryItem
    {
        public GridSummaryItem() { }
        public GridSummaryItem(SummaryItemType summaryType, string fieldName, string displayFormat)
        {
            SummaryType = summaryType;
            FieldName = fieldName ?? "";
            DisplayFormat = displayFormat ?? "";
        }
        public SummaryItemType SummaryType { get; set; } = SummaryItemType.None;
        public string FieldName { get; set; } = "";
        public string DisplayFormat { get; set; } = "";

        /// <summary>The summary over a set of rows, formatted with DisplayFormat.</summary>
        internal string Compute(GridView view, IEnumerable<int> handles, string defaultField)
        {
            string field = string.IsNullOrEmpty(FieldName) ? defaultField : FieldName;
            var values = handles.Select(h => view.GetRowCellValue(h, field)).ToList();
            object result;
            var numbers = values.Where(v => v != null && !(v is DBNull)).Select(v => { try { return (decimal?)Convert.ToDecimal(v, CultureInfo.CurrentCulture); } catch { return null; } }).Where(d => d.HasValue).Select(d => d.Value).ToList();
            switch (SummaryType)
            {
                case SummaryItemType.Count: result = values.Count; break;
                case SummaryItemType.Sum: result = numbers.Sum(); break;
                case SummaryItemType.Min: result = numbers.Count > 0 ? numbers.Min() : (object)null; break;
                case SummaryItemType.Max: result = numbers.Count > 0 ? numbers.Max() : (object)null; break;
                case SummaryItemType.Average: result = numbers.Count > 0 ? numbers.Average() : (object)null; break;
                default: return "";
            }
            string fmt = string.IsNullOrEmpty(DisplayFormat) ? "{0}" : DisplayFormat;
            try { return string.Format(CultureInfo.CurrentCulture, fmt, result); }
            catch (FormatException) { return Convert.ToString(result, CultureInfo.CurrentCulture); }
        }
    }

    public class GridColumnSummaryItem : GridSummaryItem
    {
        public GridColumnSummaryItem() { }
        public GridColumnSummaryItem(SummaryItemType summaryType, string fieldName, string displayFormat) : base(summaryType, fieldName, displayFormat) { }
    }

    public class GridGroupSummaryItem : GridSummaryItem
    {
        public GridGroupSummaryItem() { }
        public GridGroupSummaryItem(SummaryItemType summaryType, string fieldName, GridColumn showInGroupColumnFooter, string displayFormat) : base(summaryType, fieldName, displayFormat)
        {
            ShowInGroupColumnFooter = showInGroupColumnFooter;
        }
        public GridColumn ShowInGroupColumnFooter { get; set; }
    }

    public class GridSummaryItemCollection : CollectionBase
    {
        public GridSummaryItem this[int index] => (GridSummaryItem)List[index];
        public int Add(GridSummaryItem item) => List.Add(item);
        public void AddRange(GridSummaryItem[] items) { foreach (var i in items) List.Add(i); }
    }

    public class GridColumnSummaryItemCollection : GridSummaryItemCollection
    {
        public new GridColumnSummaryItem this[int index] => (GridColumnSummaryItem)List[index];
    }

    public class GridGroupSummaryItemCollection : GridSummaryItemCollection { }

    /// <summary>A detail level: the rows of RelationName under a master row, shown with LevelTemplate.</summary>
    public class GridLevelNode
    {
        public BaseView LevelTemplate { get; set; }
        public string RelationName { get; set; } = "";
        public GridLevelNodeCollection Nodes { get; } = new GridLevelNodeCollection();
    }

    public class GridLevelNodeCollection : CollectionBase
    {
        public GridLevelNode this[int index] => (GridLevelNode)List[index];
        public int Add(GridLevelNode node) => List.Add(node);
        public void AddRange(GridLevelNode[] nodes) { foreach (var n in nodes) List.Add(n); }
    }

    public class GridLevelTree
    {
        public GridLevelNodeCollection Nodes { get; } = new GridLevelNodeCollection();
    }

    public class ViewRepositoryCollection : CollectionBase
    {
        public BaseView this[int index] => (BaseView)List[index];
        public int Add(BaseView view) => List.Add(view);
        public void AddRange(BaseView[] views) { foreach (var v in views) List.Add(v); }
    }

    /// <summary>
    /// The grid control: its MainView shows the rows of DataSource; a level node's view shows the detail
    /// rows of the focused master row below it.
    /// </summary>
    public class GridControl : Control, ISupportInitialize
    {
        public const int InvalidRowHandle = int.MinValue;
        public const int NewItemRowHandle = int.MinValue + 1;
        public const int AutoFilterRowHandle = int.MinValue + 2;

        private object dataSource;
        private BaseView mainView;
        private GridView detailView;
        internal readonly TextBox FindBox = new TextBox { Dock = DockStyle.Top, Visible = false };
        internal readonly DataGridView MasterGrid = NewGrid();
        internal readonly DataGridView DetailGrid = NewGrid();
        internal readonly Label Footer = new Label { Dock = DockStyle.Bottom, Height = 20, Visible = false };
        internal readonly Label Caption = new Label { Dock = DockStyle.Top, Height = 20, Visible = false, TextAlign = ContentAlignment.MiddleCenter };

        public GridControl()
        {
            DetailGrid.Dock = DockStyle.Bottom;
            DetailGrid.Height = 120;
            DetailGrid.Visible = false;
            MasterGrid.Dock = DockStyle.Fill;
            Controls.Add(MasterGrid);
            Controls.Add(Footer);
            Controls.Add(DetailGrid);
            Controls.Add(FindBox);
            Controls.Add(Caption);
            FindBox.TextChanged += (s, e) => (mainView as GridView)?.SetFindText(FindBox.Text);
            foreach (var g in new[] { MasterGrid, DetailGrid })
            {
                g.Click += (s, e) => OnClick(e);
                g.DoubleClick += (s, e) => OnDoubleClick(e);
            }
            Size = new Size(400, 200);
        }

        private static DataGridView NewGrid() => new DataGridView
        {
            AllowUserToAddRows = false,
            AllowUserToDeleteRows = false,
            AllowUserToResizeRows = false,
            RowHeadersWidth = 24,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            AutoGenerateColumns = false,
            BackgroundColor = SystemColors.Window,
        };

        public object MenuManager { get; set; }
        public ViewRepositoryCollection ViewCollection { get; } = new ViewRepositoryCollection();
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public GridLevelTree LevelTree { get; } = new GridLevelTree();

        public BaseView MainView
        {
            get => mainView;
            set
            {
                mainView = value;
                if (value != null) value.GridControl = this;
            }
        }

        /// <summary>A DataTable, DataView, DataSet (first table), IList or IListSource whose rows the grid shows.</summary>
        [AttributeProvider(typeof(IListSource))]
        public object DataSource
        {
            get => dataSource;
            set
            {
                dataSource = value;
                foreach (BaseView v in AllViews()) v.OnDataSourceChanged();
            }
        }

        internal IEnumerable<BaseView> AllViews()
        {
            if (mainView != null) yield return mainView;
            foreach (BaseView v in ViewCollection) if (v != mainView) yield return v;
        }

        /// <summary>Reloads the rows from DataSource.</summary>
        public void RefreshDataSource()
        {
            foreach (BaseView v in AllViews()) v.OnDataSourceChanged(keepSelection: true);
        }

        public override void Refresh()
        {
            (mainView as GridView)?.Render();
            base.Refresh();
        }

        /// <summary>The view drawn at a point of this control, or Nothing.</summary>
        public BaseView GetViewAt(Point pt)
        {
            if (DetailGrid.Visible && DetailGrid.Bounds.Contains(pt)) return detailView;
            if (MasterGrid.Bounds.Contains(pt)) return mainView;
            return null;
        }

        /// <summary>
        /// Shows the detail rows of the focused master row with the view of the first level node
        /// whose relation gives it rows (else of the first level node).
        /// </summary>
        internal void ShowDetail(GridView master)
        {
            // Unlike DevExpress, which opens detail views inline beneath each master row the user
            // expands, this stub shows only the detail rows of the focused master row. They appear
            // in a single grid docked at the bottom of the control, drawn with the view of one
            // level node.
            GridLevelNode node = LevelTree.Nodes.Count > 0 ? LevelTree.Nodes[0] : null;
            DataView children = null;
            if (master.GetRow(master.FocusedRowHandle) is DataRowView drv)
                foreach (GridLevelNode n in LevelTree.Nodes)
                {
                    if (!(n.LevelTemplate is GridView) || !drv.Row.Table.ChildRelations.Contains(n.RelationName)) continue;
                    var rows = drv.CreateChildView(n.RelationName);
                    if (children == null || (children.Count == 0 && rows.Count > 0)) { node = n; children = rows; }
                }
            var view = node?.LevelTemplate as GridView;
            detailView = children != null ? view : null;
            DetailGrid.Visible = children != null;
            if (view != null)
            {
                view.DetailSource = children;
                if (children != null) view.Render();
            }
        }

        /// <summary>Writes the main view's visible columns and data rows as an Excel 97-2003 workbook.</summary>
        public void ExportToXls(string filePath)
        {
            var view = mainView as GridView ?? throw new InvalidOperationException("The grid has no view to export.");
            view.ExportSpreadsheet(filePath);
        }

        /// <summary>
        /// BeginInit and EndInit do nothing in this stub, so changes made between them are not held
        /// back. The real GridControl defers its updates until EndInit.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            (mainView as GridView)?.Render();
        }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
    }

    public class OptionsColumnFilter
    {
        public bool AllowFilter { get; set; } = true;
        public bool AllowAutoFilter { get; set; } = true;
    }

    public class OptionsColumnEditForm
    {
        public DefaultBoolean Visible { get; set; } = DefaultBoolean.Default;
    }

    /// <summary>A column of a view: which field it shows (FieldName), how (Caption, width, format, editor) and where.</summary>
    public class GridColumn : Component
    {
        private int visibleIndex = -1;
        private int groupIndex = -1;
        private ColumnSortOrder sortOrder;
        internal int Order;

        public GridColumn() { }

        public GridView View { get; internal set; }
        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        public string Caption { get; set; } = "";
        public int Width { get; set; } = 75;
        public int MinWidth { get; set; } = 20;
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public RepositoryItem ColumnEdit { get; set; }
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public OptionsColumnFilter OptionsFilter { get; } = new OptionsColumnFilter();
        public OptionsColumnEditForm OptionsEditForm { get; } = new OptionsColumnEditForm();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public ColumnFilterMode FilterMode { get; set; }
        /// <summary>
        /// Neither FilterMode nor SortMode is read anywhere in this stub: sorting and grouping
        /// always compare the cell values. DevExpress instead sorts by display text for
        /// ColumnSortMode.DisplayText and raises CustomColumnSort for ColumnSortMode.Custom.
        /// </summary>
        public ColumnSortMode SortMode { get; set; }
        public GridColumnSummaryItemCollection Summary { get; } = new GridColumnSummaryItemCollection();
        public DevExpress.Data.UnboundColumnType UnboundType { get; set; }

        /// <summary>The first summary item of the column (created when missing).</summary>
        public GridColumnSummaryItem SummaryItem
        {
            get
            {
                if (Summary.Count == 0) Summary.Add(new GridColumnSummaryItem { FieldName = FieldName });
                return Summary[0];
            }
        }

        public bool Visible
        {
            get => visibleIndex >= 0;
            set
            {
                if (value == Visible) return;
                visibleIndex = value ? int.MaxValue / 2 : -1;
                View?.Changed();
            }
        }

        /// <summary>Position among the visible columns; -1 hides the column.</summary>
        public int VisibleIndex
        {
            get => visibleIndex;
            set { visibleIndex = value < 0 ? -1 : value; View?.Changed(); }
        }

        /// <summary>Position among the grouping columns; -1 for an ungrouped column.</summary>
        public int GroupIndex
        {
            get => groupIndex;
            set
            {
                if (View == null) { groupIndex = value < 0 ? -1 : value; return; }
                View.SetGroupIndex(this, value);
            }
        }

        internal void SetGroupIndexRaw(int value) => groupIndex = value;

        public ColumnSortOrder SortOrder
        {
            get => sortOrder;
            set { sortOrder = value; View?.Changed(); }
        }

        /// <summary>Groups the view by this column after the columns already grouped.</summary>
        public void Group()
        {
            if (groupIndex >= 0) return;
            GroupIndex = View?.GroupedColumns.Count ?? 0;
        }

        internal string Header => string.IsNullOrEmpty(Caption) ? FieldName : Caption;

        public override string ToString() => Header;
    }

    /// <summary>The columns of a view; the string indexer finds a column by FieldName.</summary>
    public class GridColumnCollection : CollectionBase
    {
        private readonly GridView view;
        private int order;
        internal GridColumnCollection(GridView view) { this.view = view; }

        public GridColumn this[int index] => (GridColumn)List[index];
        public GridColumn this[string fieldName] => ColumnByFieldName(fieldName) ?? ColumnByName(fieldName);

        public GridColumn Add(GridColumn column) { List.Add(column); return column; }

        public void AddRange(GridColumn[] columns) { foreach (var c in columns) List.Add(c); }

        public GridColumn ColumnByFieldName(string fieldName)
        {
            foreach (GridColumn c in List) if (string.Equals(c.FieldName, fieldName, StringComparison.Ordinal)) return c;
            foreach (GridColumn c in List) if (string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)) return c;
            return null;
        }

        public GridColumn ColumnByName(string name)
        {
            foreach (GridColumn c in List) if (c.Name == name) return c;
            return null;
        }

        protected override void OnInsertComplete(int index, object value)
        {
            var c = (GridColumn)value;
            c.View = view;
            c.Order = order++;
            if (c.GroupIndex >= 0) view.SetGroupIndex(c, c.GroupIndex);
            view.Changed();
        }

        protected override void OnRemoveComplete(int index, object value)
        {
            ((GridColumn)value).View = null;
            view.Changed();
        }

        protected override void OnClearComplete() => view.Changed();
    }

    public class GridColumnSortInfo
    {
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder)
        {
            Column = column;
            SortOrder = sortOrder;
        }
        public GridColumn Column { get; }
        public ColumnSortOrder SortOrder { get; }
    }

    public class GridColumnSortInfoCollection : CollectionBase
    {
        private readonly GridView view;
        internal GridColumnSortInfoCollection(GridView view) { this.view = view; }
        public GridColumnSortInfo this[int index] => (GridColumnSortInfo)List[index];
        public int Add(GridColumnSortInfo info) { int i = List.Add(info); view.Changed(); return i; }
        public void AddRange(GridColumnSortInfo[] infos) { foreach (var s in infos) List.Add(s); view.Changed(); }
        protected override void OnClearComplete() => view.Changed();
    }
}

namespace DevExpress.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
}

namespace DevExpress.XtraGrid.Views.Base
{
    /// <summary>Common base of the grid's views.</summary>
    public abstract class BaseView : Component, ISupportInitialize
    {
        private GridControl grid;

        public string Name { get; set; } = "";
        public string ViewCaption { get; set; } = "";

        public GridControl GridControl
        {
            get => grid;
            set => grid = value;
        }

        internal abstract void OnDataSourceChanged(bool keepSelection = false);

        /// <summary>
        /// These do nothing in this stub, so a view applies each change as it is made rather than
        /// deferring it until EndInit as the real views do.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RowCellCustomDrawEventArgs : EventArgs
    {
        public RowCellCustomDrawEventArgs(int rowHandle, GridColumn column, object cellValue, string displayText)
        {
            RowHandle = rowHandle;
            Column = column;
            CellValue = cellValue;
            DisplayText = displayText;
        }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object CellValue { get; set; }
        public string DisplayText { get; set; }
    }

    public delegate void CustomColumnDisplayTextEventHandler(object sender, CustomColumnDisplayTextEventArgs e);

    public delegate void CustomColumnDataEventHandler(object sender, CustomColumnDataEventArgs e);

    public delegate void RowCellCustomDrawEventHandler(object sender, RowCellCustomDrawEventArgs e);

    public class CustomColumnDisplayTextEventArgs : EventArgs
    {
        public CustomColumnDisplayTextEventArgs(GridColumn column, object value, string displayText)
        {
            Column = column;
            Value = value;
            DisplayText = displayText;
        }
        public GridColumn Column { get; }
        public object Value { get; }
        public string DisplayText { get; set; }
    }

    public class CustomColumnDataEventArgs : EventArgs
    {
        public CustomColumnDataEventArgs(GridColumn column, int listSourceRowIndex, object row, object value, bool isGetData)
        {
            Column = column;
            ListSourceRowIndex = listSourceRowIndex;
            Row = row;
            Value = value;
            IsGetData = isGetData;
        }
        public GridColumn Column { get; }
        public int ListSourceRowIndex { get; }
        public object Row { get; }
        public object Value { get; set; }
        public bool IsGetData { get; }
        public bool IsSetData => !IsGetData;
    }

}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum DetailExpandButtonMode { Default, AlwaysEnabled, CheckDefaultDetail, CheckAllDetails }
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public enum GridBestFitMode { Default, Fast, Full }
    public enum GridMultiSelectMode { RowSelect, CellSelect, CheckBoxRowSelect }
    public enum NewItemRowPosition { None, Top, Bottom }

    public class GridOptionsBehavior
    {
        public DefaultBoolean AllowAddRows { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean AllowDeleteRows { get; set; } = DefaultBoolean.Default;
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
    }

    public class GridOptionsCustomization
    {
        public bool AllowGroup { get; set; } = true;
    }

    public class GridOptionsDetail
    {
        public bool ShowDetailTabs { get; set; } = true;
        public DetailExpandButtonMode SmartDetailExpandButtonMode { get; set; }
    }

    public class GridOptionsEditForm
    {
        public int EditFormColumnCount { get; set; } = 3;
    }

    public class GridOptionsMenu
    {
        public bool ShowFooterItem { get; set; }
        public bool ShowGroupSummaryEditorItem { get; set; }
    }

    public class GridOptionsNavigation
    {
        public bool EnterMoveNextColumn { get; set; }
    }

    /// <summary>
    /// None of these print options is read in this stub, which has no printing. DevExpress uses
    /// them when it prints or previews the view.
    /// </summary>
    public class GridOptionsPrint
    {
        public bool AutoWidth { get; set; } = true;
        public bool ExpandAllDetails { get; set; }
        public bool PrintDetails { get; set; }
        public bool PrintHorzLines { get; set; } = true;
        public bool PrintPreview { get; set; }
        public bool PrintVertLines { get; set; } = true;
        public bool ShowPrintExportProgress { get; set; } = true;
    }

    public class GridOptionsSelection
    {
        public int CheckBoxSelectorColumnWidth { get; set; }
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool MultiSelect { get; set; }
        public GridMultiSelectMode MultiSelectMode { get; set; }
        public DefaultBoolean ShowCheckBoxSelectorInColumnHeader { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean ShowCheckBoxSelectorInGroupRow { get; set; } = DefaultBoolean.Default;
    }

    public class GridOptionsView
    {
        public bool AutoCalcPreviewLineCount { get; set; }
        public GridBestFitMode BestFitMode { get; set; }
        public bool ColumnAutoWidth { get; set; } = true;
        public NewItemRowPosition NewItemRowPosition { get; set; }
        public bool RowAutoHeight { get; set; }
        /// <summary>
        /// ShowAutoFilterRow and ShowGroupPanel are never read in this stub, which draws no auto
        /// filter row and no group panel. DevExpress shows those parts of the view when the options
        /// are true.
        /// </summary>
        public bool ShowAutoFilterRow { get; set; }
        public bool ShowFooter { get; set; }
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowPreview { get; set; }
        public DefaultBoolean ShowPreviewRowLines { get; set; } = DefaultBoolean.Default;
        public bool ShowViewCaption { get; set; }
    }

    public class GridViewAppearances
    {
        public AppearanceObject Preview { get; } = new AppearanceObject();
    }

    public class RowStyleEventArgs : EventArgs
    {
        public RowStyleEventArgs(int rowHandle, AppearanceObject appearance)
        {
            RowHandle = rowHandle;
            Appearance = appearance;
        }
        public int RowHandle { get; }
        public AppearanceObject Appearance { get; }
    }

    public delegate void RowStyleEventHandler(object sender, RowStyleEventArgs e);

    /// <summary>A group row: the rows that share the values of the grouping columns up to its level.</summary>
    internal sealed class GroupRow
    {
        internal int Handle;
        internal int Level;
        internal GridColumn Column;
        internal object Value;
        internal int Parent = GridControl.InvalidRowHandle;
        internal readonly List<int> DataHandles = new List<int>();
        internal readonly List<int> Children = new List<int>();
        internal bool Expanded;
    }

    /// <summary>
    /// The table view. Data rows have handles 0..n-1 in shown order (sorted, grouped, filtered by the find
    /// panel); group rows have handles -1, -2, ...
    /// </summary>
    public class GridView : BaseView
    {
        private IList source;
        private IBindingList boundSource;
        private PropertyDescriptorCollection props = new PropertyDescriptorCollection(null);
        private readonly List<object> rows = new List<object>();
        private readonly List<int> rowSourceIndex = new List<int>();
        private readonly List<GroupRow> groups = new List<GroupRow>();
        private readonly List<int> topLevel = new List<int>();
        private readonly List<int> selected = new List<int>();
        private int focused = GridControl.InvalidRowHandle;
        private object newItem;
        private bool dirty = true;
        private int updateDepth;
        private string findText = "";
        private bool findVisible;
        private bool rendering;
        private bool populated;
        private object detailSource;
        private readonly HashSet<object> expandedValues = new HashSet<object>();
        private bool expandAll;

        public GridView()
        {
            Columns = new GridColumnCollection(this);
            SortInfo = new GridColumnSortInfoCollection(this);
        }

        public GridColumnCollection Columns { get; }
        public GridColumnSortInfoCollection SortInfo { get; }
        public GridGroupSummaryItemCollection GroupSummary { get; } = new GridGroupSummaryItemCollection();
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();
        public GridOptionsEditForm OptionsEditForm { get; } = new GridOptionsEditForm();
        public GridOptionsMenu OptionsMenu { get; } = new GridOptionsMenu();
        public GridOptionsNavigation OptionsNavigation { get; } = new GridOptionsNavigation();
        public GridOptionsPrint OptionsPrint { get; } = new GridOptionsPrint();
        public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public string PreviewFieldName { get; set; } = "";
        public string NewItemRowText { get; set; } = "";
        public Rectangle CustomizationFormBounds { get; set; }
        public DrawFocusRectStyle FocusRectStyle { get; set; }

        public event RowStyleEventHandler RowStyle;
        public event SelectionChangedEventHandler SelectionChanged;
        public event RowCellCustomDrawEventHandler CustomDrawCell;
        public event CustomColumnDataEventHandler CustomUnboundColumnData;
        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        public event MouseEventHandler MouseMove;
        public event EventHandler Click;
        public event EventHandler DoubleClick;

        internal object DetailSource
        {
            get => detailSource;
            set { detailSource = value; OnDataSourceChanged(); }
        }

        private bool IsMain => GridControl != null && GridControl.MainView == this;
        private DataGridView Grid => GridControl == null ? null : IsMain ? GridControl.MasterGrid : GridControl.DetailGrid;
        private bool AllowsNewRows => OptionsBehavior.AllowAddRows == DefaultBoolean.True && OptionsView.NewItemRowPosition != NewItemRowPosition.None
            && OptionsBehavior.Editable && !OptionsBehavior.ReadOnly;
        private bool CheckBoxMode => OptionsSelection.MultiSelect && OptionsSelection.MultiSelectMode == GridMultiSelectMode.CheckBoxRowSelect;

        // ---- data ------------------------------------------------------------------------------

        internal override void OnDataSourceChanged(bool keepSelection = false)
        {
            if (boundSource != null) boundSource.ListChanged -= Source_ListChanged;
            boundSource = null;
            source = null;
            newItem = null;
            if (!keepSelection) { selected.Clear(); focused = GridControl.InvalidRowHandle; }
            dirty = true;
            if (Columns.Count == 0) EnsureSource(); // a view without columns gets them at once
            RequestRender();
        }

        private void Source_ListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.ItemChanged) { RequestRender(); return; }
            dirty = true;
            RequestRender();
        }

        private object RawSource => IsMain ? GridControl.DataSource : detailSource;

        private void EnsureSource()
        {
            if (source != null) return;
            object ds = RawSource;
            if (ds == null) { props = new PropertyDescriptorCollection(null); return; }
            source = ListHelper.GetList(ds, "");
            props = ListHelper.GetProperties(source);
            boundSource = source as IBindingList;
            if (boundSource != null) boundSource.ListChanged += Source_ListChanged;
            if (!populated && Columns.Count == 0 && props.Count > 0)
            {
                populated = true;
                int i = 0;
                foreach (PropertyDescriptor p in props)
                    if (!typeof(IList).IsAssignableFrom(p.PropertyType) || p.PropertyType == typeof(byte[]))
                        Columns.Add(new GridColumn { FieldName = p.Name, Caption = p.DisplayName, Name = "col" + p.Name, VisibleIndex = i++ });
            }
        }

        internal void Changed()
        {
            dirty = true;
            RequestRender();
        }

        internal List<GridColumn> GroupedColumns =>
            Columns.Cast<GridColumn>().Where(c => c.GroupIndex >= 0).OrderBy(c => c.GroupIndex).ThenBy(c => c.Order).ToList();

        internal void SetGroupIndex(GridColumn column, int index)
        {
            var list = GroupedColumns;
            list.Remove(column);
            if (index >= 0) list.Insert(Math.Min(index, list.Count), column);
            else column.SetGroupIndexRaw(-1);
            for (int i = 0; i < list.Count; i++) list[i].SetGroupIndexRaw(i);
            Changed();
        }

        /// <summary>Orders, groups and filters the source rows into handles.</summary>
        private void EnsureBuilt()
        {
            if (!dirty || updateDepth > 0) return;
            dirty = false;
            var previousSelection = selected.Where(h => h >= 0).Select(h => h < rows.Count ? rows[h] : null).Where(r => r != null).ToList();
            object previousFocus = focused >= 0 && focused < rows.Count ? rows[focused] : null;
            rows.Clear();
            rowSourceIndex.Clear();
            groups.Clear();
            topLevel.Clear();
            EnsureSource();
            if (source == null) return;

            var indices = new List<int>();
            for (int i = 0; i < source.Count; i++)
                if (MatchesFind(source[i])) indices.Add(i);

            var grouped = GroupedColumns;
            var sorts = new List<KeyValuePair<GridColumn, ColumnSortOrder>>();
            foreach (var g in grouped) sorts.Add(new KeyValuePair<GridColumn, ColumnSortOrder>(g, g.SortOrder == ColumnSortOrder.Descending ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending));
            foreach (GridColumnSortInfo s in SortInfo) if (s.Column != null && !grouped.Contains(s.Column)) sorts.Add(new KeyValuePair<GridColumn, ColumnSortOrder>(s.Column, s.SortOrder));
            foreach (GridColumn c in Columns)
                if (c.SortOrder != ColumnSortOrder.None && !sorts.Any(k => k.Key == c)) sorts.Add(new KeyValuePair<GridColumn, ColumnSortOrder>(c, c.SortOrder));
            if (sorts.Count > 0)
            {
                var keyed = indices.Select((idx, pos) => new { idx, pos }).ToList();
                keyed.Sort((a, b) =>
                {
                    foreach (var s in sorts)
                    {
                        int r = CompareValues(ValueOf(source[a.idx], s.Key.FieldName), ValueOf(source[b.idx], s.Key.FieldName));
                        if (r != 0) return s.Value == ColumnSortOrder.Descending ? -r : r;
                    }
                    return a.pos.CompareTo(b.pos);
                });
                indices = keyed.Select(k => k.idx).ToList();
            }
            foreach (int i in indices) { rows.Add(source[i]); rowSourceIndex.Add(i); }

            if (grouped.Count > 0) BuildGroups(grouped, 0, 0, rows.Count, GridControl.InvalidRowHandle);

            selected.Clear();
            foreach (var r in previousSelection) { int h = rows.IndexOf(r); if (h >= 0) selected.Add(h); }
            if (previousFocus != null) focused = rows.IndexOf(previousFocus);
            if (focused != GridControl.NewItemRowHandle && (focused >= rows.Count || (focused < 0 && -focused > groups.Count)))
                focused = GridControl.InvalidRowHandle;
            if (focused == GridControl.InvalidRowHandle && rows.Count > 0) focused = VisibleHandles().First();
        }

        private void BuildGroups(List<GridColumn> grouped, int level, int start, int end, int parent)
        {
            var column = grouped[level];
            int i = start;
            while (i < end)
            {
                object value = ValueOf(rows[i], column.FieldName);
                int j = i + 1;
                while (j < end && CompareValues(ValueOf(rows[j], column.FieldName), value) == 0) j++;
                var g = new GroupRow { Handle = -(groups.Count + 1), Level = level, Column = column, Value = value, Parent = parent };
                g.Expanded = expandAll || expandedValues.Contains(GroupKey(g));
                groups.Add(g);
                for (int k = i; k < j; k++) g.DataHandles.Add(k);
                if (parent == GridControl.InvalidRowHandle) topLevel.Add(g.Handle); else Group(parent).Children.Add(g.Handle);
                if (level + 1 < grouped.Count) BuildGroups(grouped, level + 1, i, j, g.Handle);
                else g.Children.AddRange(g.DataHandles);
                i = j;
            }
        }

        private string GroupKey(GroupRow g)
        {
            var parts = new List<string>();
            for (GroupRow x = g; x != null; x = x.Parent == GridControl.InvalidRowHandle ? null : Group(x.Parent))
                parts.Insert(0, x.Column.FieldName + "=" + Convert.ToString(x.Value, CultureInfo.InvariantCulture));
            return string.Join("|", parts);
        }

        private GroupRow Group(int handle) => groups[-handle - 1];

        private static int CompareValues(object a, object b)
        {
            bool na = a == null || a is DBNull, nb = b == null || b is DBNull;
            if (na || nb) return na == nb ? 0 : na ? -1 : 1;
            if (a.GetType() == b.GetType() && a is IComparable ca) return ca.CompareTo(b);
            try { return Convert.ToDecimal(a, CultureInfo.InvariantCulture).CompareTo(Convert.ToDecimal(b, CultureInfo.InvariantCulture)); }
            catch { return string.Compare(Convert.ToString(a, CultureInfo.CurrentCulture), Convert.ToString(b, CultureInfo.CurrentCulture), StringComparison.CurrentCulture); }
        }

        private object ValueOf(object row, string fieldName)
        {
            if (row == null || string.IsNullOrEmpty(fieldName)) return null;
            var p = props.Find(fieldName, false) ?? props.Find(fieldName, true);
            if (p == null && !(row is DataRowView)) p = TypeDescriptor.GetProperties(row).Find(fieldName, true);
            return p?.GetValue(row);
        }

        private bool MatchesFind(object row)
        {
            if (!findVisible || string.IsNullOrWhiteSpace(findText)) return true;
            foreach (GridColumn c in Columns)
            {
                if (!c.Visible) continue;
                var text = FormatValue(c, ValueOf(row, c.FieldName));
                if (text.IndexOf(findText.Trim(), StringComparison.CurrentCultureIgnoreCase) >= 0) return true;
            }
            return false;
        }

        internal void SetFindText(string text)
        {
            findText = text ?? "";
            Changed();
        }

        /// <summary>Handles in shown order: group rows followed by their rows when expanded.</summary>
        private List<int> VisibleHandles()
        {
            var list = new List<int>();
            if (groups.Count == 0) { for (int i = 0; i < rows.Count; i++) list.Add(i); return list; }
            foreach (int h in topLevel) AddVisible(h, list);
            return list;
        }

        private void AddVisible(int handle, List<int> list)
        {
            list.Add(handle);
            if (handle >= 0) return;
            var g = Group(handle);
            if (!g.Expanded) return;
            foreach (int c in g.Children) AddVisible(c, list);
        }

        // ---- row and cell access ---------------------------------------------------------------------------------

        /// <summary>The number of shown rows (data rows and group rows outside collapsed groups).</summary>
        public int RowCount { get { EnsureBuilt(); return VisibleHandles().Count; } }

        public int DataRowCount { get { EnsureBuilt(); return rows.Count; } }

        public int GroupCount
        {
            get => Columns.Cast<GridColumn>().Count(c => c.GroupIndex >= 0);
            set { }
        }

        public bool IsGroupRow(int rowHandle) => rowHandle < 0 && rowHandle != GridControl.NewItemRowHandle && rowHandle != GridControl.InvalidRowHandle && rowHandle != GridControl.AutoFilterRowHandle;

        private bool IsValidRowHandle(int rowHandle)
        {
            EnsureBuilt();
            if (rowHandle >= 0) return rowHandle < rows.Count;
            if (rowHandle == GridControl.NewItemRowHandle) return newItem != null;
            return IsGroupRow(rowHandle) && -rowHandle <= groups.Count;
        }

        /// <summary>The source object of a data row (a DataRowView for tables), Nothing for other handles.</summary>
        public object GetRow(int rowHandle)
        {
            EnsureBuilt();
            if (rowHandle == GridControl.NewItemRowHandle) return newItem;
            return rowHandle >= 0 && rowHandle < rows.Count ? rows[rowHandle] : null;
        }

        public object GetFocusedRow() => GetRow(FocusedRowHandle);

        private int GetDataSourceRowIndex(int rowHandle)
        {
            EnsureBuilt();
            return rowHandle >= 0 && rowHandle < rowSourceIndex.Count ? rowSourceIndex[rowHandle] : -1;
        }

        /// <summary>A cell's value; for a group row, the group's value in its grouping column.</summary>
        public object GetRowCellValue(int rowHandle, string fieldName)
        {
            EnsureBuilt();
            if (IsGroupRow(rowHandle))
            {
                if (-rowHandle > groups.Count) return null;
                for (var g = Group(rowHandle); g != null; g = g.Parent == GridControl.InvalidRowHandle ? null : Group(g.Parent))
                    if (string.Equals(g.Column.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)) return g.Value;
                return null;
            }
            var row = GetRow(rowHandle);
            if (row == null) return null;
            var unbound = Columns.ColumnByFieldName(fieldName);
            if (unbound != null && unbound.UnboundType != UnboundColumnType.Bound)
            {
                var e = new CustomColumnDataEventArgs(unbound, GetDataSourceRowIndex(rowHandle), row, null, true);
                CustomUnboundColumnData?.Invoke(this, e);
                return e.Value;
            }
            return ValueOf(row, fieldName);
        }

        public object GetRowCellValue(int rowHandle, GridColumn column) => column == null ? null : GetRowCellValue(rowHandle, column.FieldName);

        /// <summary>A cell's text as shown: the column's DisplayFormat, else its editor's.</summary>
        public string GetRowCellDisplayText(int rowHandle, GridColumn column)
        {
            if (column == null) return "";
            return DisplayText(column, GetRowCellValue(rowHandle, column));
        }

        public string GetRowCellDisplayText(int rowHandle, string fieldName)
        {
            var c = Columns.ColumnByFieldName(fieldName);
            return c != null ? GetRowCellDisplayText(rowHandle, c) : Convert.ToString(GetRowCellValue(rowHandle, fieldName), CultureInfo.CurrentCulture);
        }

        /// <summary>A cell's text: the formatted value, as CustomColumnDisplayText handlers change it.</summary>
        private string DisplayText(GridColumn column, object value)
        {
            string text = FormatValue(column, value);
            if (CustomColumnDisplayText == null) return text;
            var e = new CustomColumnDisplayTextEventArgs(column, value, text);
            CustomColumnDisplayText(this, e);
            return e.DisplayText ?? "";
        }

        private static string FormatValue(GridColumn column, object value)
        {
            if (column.DisplayFormat.FormatType != FormatType.None || !string.IsNullOrEmpty(column.DisplayFormat.FormatString))
                return column.DisplayFormat.GetDisplayText(value);
            switch (column.ColumnEdit)
            {
                case RepositoryItemCheckEdit check:
                    string t = check.GetDisplayText(value);
                    return t.Length > 0 ? t : Convert.ToString(value, CultureInfo.CurrentCulture);
                case RepositoryItemLookUpEdit look:
                    return look.GetDisplayText(value);
                case RepositoryItem item when item.DisplayFormat.FormatType != FormatType.None:
                    return item.DisplayFormat.GetDisplayText(value);
            }
            return value == null || value is DBNull ? "" : Convert.ToString(value, CultureInfo.CurrentCulture);
        }

        /// <summary>Writes a value into a data row (or the new row), converting it to the field's type.</summary>
        public void SetRowCellValue(int rowHandle, string fieldName, object value)
        {
            var row = GetRow(rowHandle);
            if (row == null) return;
            var unbound = Columns.ColumnByFieldName(fieldName);
            if (unbound != null && unbound.UnboundType != UnboundColumnType.Bound)
            {
                CustomUnboundColumnData?.Invoke(this, new CustomColumnDataEventArgs(unbound, GetDataSourceRowIndex(rowHandle), row, value, false));
                RequestRender();
                return;
            }
            if (Store(row, fieldName, value)) RequestRender();
        }

        /// <summary>Writes a value into a source row, converting it to the field's type; False when the field can't take it.</summary>
        private bool Store(object row, string fieldName, object value)
        {
            var p = props.Find(fieldName, false) ?? props.Find(fieldName, true) ?? TypeDescriptor.GetProperties(row).Find(fieldName, true);
            if (p == null || p.IsReadOnly) return false;
            p.SetValue(row, ConvertTo(value, p.PropertyType, row is DataRowView));
            (row as IEditableObject)?.EndEdit();
            return true;
        }

        public void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            if (column != null) SetRowCellValue(rowHandle, column.FieldName, value);
        }

        private static object ConvertTo(object value, Type type, bool dbNull)
        {
            var target = Nullable.GetUnderlyingType(type) ?? type;
            if (value == null || value is DBNull || (value is string s0 && s0.Length == 0 && target != typeof(string)))
                return dbNull ? DBNull.Value : type.IsValueType && Nullable.GetUnderlyingType(type) == null ? Activator.CreateInstance(type) : null;
            if (target.IsInstanceOfType(value) || target == typeof(object)) return value;
            if (value is CheckState cs) value = cs == CheckState.Checked;
            try { return Convert.ChangeType(value, target, CultureInfo.CurrentCulture); }
            catch (InvalidCastException) { return TypeDescriptor.GetConverter(target).ConvertFrom(value); }
        }

        /// <summary>Adds a row to the source (IBindingList.AddNew); NewItemRowHandle reaches it.</summary>
        public void AddNewRow()
        {
            EnsureBuilt();
            EnsureSource();
            object item;
            if (source is IBindingList bl && bl.AllowNew) item = bl.AddNew();
            else throw new InvalidOperationException("The data source does not allow new rows.");
            (source as ICancelAddNew)?.EndNew(source.IndexOf(item));
            (item as IEditableObject)?.EndEdit();
            newItem = item;
            dirty = true;
            SetFocused(GridControl.NewItemRowHandle);
        }

        public void DeleteRow(int rowHandle)
        {
            var row = GetRow(rowHandle);
            if (row == null) return;
            if (row is DataRowView drv) drv.Delete();
            else source.Remove(row);
            if (row == newItem) newItem = null;
            selected.Remove(rowHandle);
            dirty = true;
            RequestRender();
        }

        // ---- focus and selection -----------------------------------------------------------------------------

        public int FocusedRowHandle
        {
            get { EnsureBuilt(); return focused; }
            set { EnsureBuilt(); SetFocused(value); }
        }

        private void SetFocused(int handle)
        {
            int prev = focused;
            focused = handle;
            if (!OptionsSelection.MultiSelect && prev != handle) RaiseSelectionChanged(CollectionChangeAction.Refresh, handle);
            if (prev != handle && IsMain) GridControl.ShowDetail(this);
            SyncGridFocus();
        }

        /// <summary>Selected handles (group rows too); without multi-select, the focused row.</summary>
        public int[] GetSelectedRows()
        {
            EnsureBuilt();
            if (!OptionsSelection.MultiSelect)
                return IsValidRowHandle(focused) && focused != GridControl.NewItemRowHandle ? new[] { focused } : new int[0];
            return selected.ToArray();
        }

        public int SelectedRowsCount => GetSelectedRows().Length;

        /// <summary>Selects a row; a group row in check-box mode selects its rows with it.</summary>
        public void SelectRow(int rowHandle)
        {
            EnsureBuilt();
            if (!IsValidRowHandle(rowHandle)) return;
            if (!OptionsSelection.MultiSelect) { FocusedRowHandle = rowHandle; return; }
            bool changed = AddSelected(rowHandle);
            if (IsGroupRow(rowHandle))
                foreach (int h in Descendants(rowHandle)) changed |= AddSelected(h);
            if (changed) RaiseSelectionChanged(CollectionChangeAction.Add, rowHandle);
        }

        public void UnselectRow(int rowHandle)
        {
            EnsureBuilt();
            bool changed = selected.Remove(rowHandle);
            if (IsGroupRow(rowHandle) && -rowHandle <= groups.Count)
                foreach (int h in Descendants(rowHandle)) changed |= selected.Remove(h);
            if (changed) RaiseSelectionChanged(CollectionChangeAction.Remove, rowHandle);
        }

        public void SelectAll()
        {
            EnsureBuilt();
            if (!OptionsSelection.MultiSelect) return;
            selected.Clear();
            foreach (var g in groups) selected.Add(g.Handle);
            for (int i = 0; i < rows.Count; i++) selected.Add(i);
            RaiseSelectionChanged(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle);
        }

        public void ClearSelection()
        {
            EnsureBuilt();
            if (selected.Count == 0) return;
            selected.Clear();
            RaiseSelectionChanged(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle);
        }

        private bool AddSelected(int handle)
        {
            if (selected.Contains(handle)) return false;
            selected.Add(handle);
            return true;
        }

        private IEnumerable<int> Descendants(int groupHandle)
        {
            foreach (int c in Group(groupHandle).Children)
            {
                yield return c;
                if (c < 0) foreach (int d in Descendants(c)) yield return d;
            }
        }

        private void RaiseSelectionChanged(CollectionChangeAction action, int controllerRow)
        {
            SelectionChanged?.Invoke(this, new SelectionChangedEventArgs(action, controllerRow));
            RequestRender();
        }

        // ---- grouping, find panel, updates -------------------------------------------------------------------

        public void ClearGrouping()
        {
            foreach (GridColumn c in Columns) c.SetGroupIndexRaw(-1);
            Changed();
        }

        public void ExpandAllGroups()
        {
            expandAll = true;
            EnsureBuilt();
            foreach (var g in groups) { g.Expanded = true; expandedValues.Add(GroupKey(g)); }
            RequestRender();
        }

        private void SetExpanded(int rowHandle, bool expanded)
        {
            EnsureBuilt();
            if (!IsGroupRow(rowHandle) || -rowHandle > groups.Count) return;
            var g = Group(rowHandle);
            g.Expanded = expanded;
            if (expanded) expandedValues.Add(GroupKey(g)); else { expandedValues.Remove(GroupKey(g)); expandAll = false; }
            RequestRender();
        }

        public void ShowFindPanel() { findVisible = true; if (GridControl != null) GridControl.FindBox.Visible = IsMain; Changed(); }
        public void HideFindPanel() { findVisible = false; if (GridControl != null) GridControl.FindBox.Visible = false; Changed(); }
        public bool IsFindPanelVisible => findVisible;

        public void BeginDataUpdate() => updateDepth++;

        public void EndDataUpdate()
        {
            if (updateDepth > 0) updateDepth--;
            if (updateDepth == 0) { dirty = true; source = null; RequestRender(); }
        }

        public void RefreshData() { source = null; Changed(); }

        public void BestFitColumns()
        {
            Render();
            Grid?.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells);
        }

        /// <summary>The shown columns in their order.</summary>
        public List<GridColumn> VisibleColumns => Columns.Cast<GridColumn>().Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ThenBy(c => c.Order).ToList();

        /// <summary>Saves each column's visibility, position, width, grouping and sort order as XML.</summary>
        public void SaveLayoutToXml(string xmlFile)
        {
            // The file holds this stub's own flat list of Column elements with six attributes
            // each. The real GridView writes its layout in a different, richer serializer format.
            // RestoreLayoutFromXml here applies only Column elements in the format written below.
            var doc = new XmlDocument();
            var root = doc.AppendChild(doc.CreateElement("GridLayout"));
            foreach (GridColumn c in Columns)
            {
                var e = (XmlElement)root.AppendChild(doc.CreateElement("Column"));
                e.SetAttribute("Name", c.Name);
                e.SetAttribute("FieldName", c.FieldName);
                e.SetAttribute("VisibleIndex", c.VisibleIndex.ToString(CultureInfo.InvariantCulture));
                e.SetAttribute("Width", c.Width.ToString(CultureInfo.InvariantCulture));
                e.SetAttribute("GroupIndex", c.GroupIndex.ToString(CultureInfo.InvariantCulture));
                e.SetAttribute("SortOrder", c.SortOrder.ToString());
            }
            doc.Save(xmlFile);
        }

        /// <summary>Applies a layout saved by SaveLayoutToXml to the columns found by name or field name.</summary>
        public void RestoreLayoutFromXml(string xmlFile)
        {
            var doc = new XmlDocument();
            doc.Load(xmlFile);
            BeginDataUpdate();
            try
            {
                foreach (XmlElement e in doc.DocumentElement.SelectNodes("Column"))
                {
                    var c = Columns.ColumnByName(e.GetAttribute("Name")) ?? Columns.ColumnByFieldName(e.GetAttribute("FieldName"));
                    if (c == null) continue;
                    c.VisibleIndex = int.Parse(e.GetAttribute("VisibleIndex"), CultureInfo.InvariantCulture);
                    c.Width = int.Parse(e.GetAttribute("Width"), CultureInfo.InvariantCulture);
                    c.GroupIndex = int.Parse(e.GetAttribute("GroupIndex"), CultureInfo.InvariantCulture);
                    c.SortOrder = (ColumnSortOrder)Enum.Parse(typeof(ColumnSortOrder), e.GetAttribute("SortOrder"));
                }
            }
            finally { EndDataUpdate(); }
        }

        // ---- hit test ------------------------------------------------------------------------------------------

        /// <summary>What lies under a point of the grid control.</summary>
        public GridHitInfo CalcHitInfo(Point pt)
        {
            var info = new GridHitInfo();
            var grid = Grid;
            if (grid == null || !grid.Visible) return info;
            var local = new Point(pt.X - grid.Left, pt.Y - grid.Top);
            var hit = grid.HitTest(local.X, local.Y);
            GridColumn column = hit.ColumnIndex >= 0 ? grid.Columns[hit.ColumnIndex].Tag as GridColumn : null;
            int handle = hit.RowIndex >= 0 && grid.Rows[hit.RowIndex].Tag is int h ? h : GridControl.InvalidRowHandle;
            info.Column = column;
            info.RowHandle = handle;
            // This stub reports only RowCell, GroupRow, Row, RowIndicator, Column and None. Points
            // over the footer, group panel, column edges or preview, which DevExpress reports with
            // their own GridHitTest values, come back as None or as a row here.
            switch (hit.Type)
            {
                case DataGridViewHitTestType.Cell:
                    info.HitTest = column != null && handle >= 0 ? GridHitTest.RowCell : handle < 0 ? GridHitTest.GroupRow : GridHitTest.Row;
                    break;
                case DataGridViewHitTestType.RowHeader: info.HitTest = GridHitTest.RowIndicator; break;
                case DataGridViewHitTestType.ColumnHeader: info.HitTest = GridHitTest.Column; break;
                default: info.HitTest = GridHitTest.None; break;
            }
            return info;
        }

        // ---- drawing -------------------------------------------------------------------------------------------

        private bool renderQueued;

        private void RequestRender()
        {
            var grid = Grid;
            if (grid == null || !GridControl.IsHandleCreated || renderQueued || updateDepth > 0) return;
            renderQueued = true;
            GridControl.BeginInvoke(new Action(() => { renderQueued = false; Render(); }));
        }

        private List<GridColumn> ShownColumns() => Columns.Cast<GridColumn>()
            .Where(c => c.Visible && c.GroupIndex < 0)
            .OrderBy(c => c.VisibleIndex).ThenBy(c => c.Order).ToList();

        /// <summary>Fills the DataGridView with the shown rows and columns.</summary>
        internal void Render()
        {
            var grid = Grid;
            if (grid == null || rendering) return;
            rendering = true;
            try
            {
                EnsureBuilt();
                HookGrid(grid);
                var shown = ShownColumns();
                grid.SuspendLayout();
                if (grid.IsCurrentCellInEditMode) grid.EndEdit();
                grid.Rows.Clear();
                grid.Columns.Clear();
                bool editable = OptionsBehavior.Editable && !OptionsBehavior.ReadOnly;
                grid.ReadOnly = false;
                grid.MultiSelect = OptionsSelection.MultiSelect && !CheckBoxMode;
                if (CheckBoxMode)
                    grid.Columns.Add(new DataGridViewCheckBoxColumn { Name = "__select", HeaderText = "", Width = Math.Max(24, OptionsSelection.CheckBoxSelectorColumnWidth), AutoSizeMode = DataGridViewAutoSizeColumnMode.None });
                foreach (var c in shown)
                {
                    DataGridViewColumn col;
                    if (c.ColumnEdit is RepositoryItemCheckEdit) col = new DataGridViewCheckBoxColumn { ThreeState = true };
                    else if (c.ColumnEdit is RepositoryItemButtonEdit be && !(be is RepositoryItemLookUpEdit) && !(be is RepositoryItemComboBox) && !(be is RepositoryItemDateEdit)) col = new DataGridViewButtonColumn { UseColumnTextForButtonValue = false };
                    else col = new DataGridViewTextBoxColumn();
                    col.HeaderText = c.Header;
                    col.Width = Math.Max(c.MinWidth, c.Width);
                    col.FillWeight = Math.Max(1, c.Width);
                    col.Tag = c;
                    col.ReadOnly = !editable || !c.OptionsColumn.AllowEdit || c.OptionsColumn.ReadOnly || (c.ColumnEdit?.ReadOnly ?? false);
                    if (c.AppearanceHeader.Font != null && c.AppearanceHeader.Options.UseFont) col.HeaderCell.Style.Font = c.AppearanceHeader.Font;
                    if (c.AppearanceCell.Font != null && c.AppearanceCell.Options.UseFont) col.DefaultCellStyle.Font = c.AppearanceCell.Font;
                    grid.Columns.Add(col);
                }
                grid.AutoSizeColumnsMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
                // The new item row: DataGridView's row for new entries (always last).
                grid.AllowUserToAddRows = AllowsNewRows && grid.Columns.Count > 0;
                if (grid.Columns.Count > 0)
                    foreach (int h in VisibleHandles()) grid.Rows.Add(BuildRow(grid, h, shown));
                SyncGridFocus();
                grid.ResumeLayout();
                if (IsMain)
                {
                    GridControl.Caption.Visible = OptionsView.ShowViewCaption && !string.IsNullOrEmpty(ViewCaption);
                    GridControl.Caption.Text = ViewCaption;
                    // DevExpress draws each footer summary in a cell beneath its own column. Here
                    // FooterText joins every shown column's summaries into one line of text in a
                    // label below the grid.
                    GridControl.Footer.Text = FooterText(shown);
                    GridControl.Footer.Visible = OptionsView.ShowFooter && GridControl.Footer.Text.Length > 0;
                    GridControl.ShowDetail(this);
                }
            }
            finally { rendering = false; }
        }

        private DataGridViewRow BuildRow(DataGridView grid, int handle, List<GridColumn> shown)
        {
            var row = new DataGridViewRow { Tag = handle };
            row.CreateCells(grid);
            int offset = CheckBoxMode ? 1 : 0;
            if (CheckBoxMode)
            {
                bool showBox = handle >= 0 || OptionsSelection.ShowCheckBoxSelectorInGroupRow != DefaultBoolean.False;
                row.Cells[0].Value = showBox && selected.Contains(handle);
            }
            if (handle < 0)
            {
                var g = Group(handle);
                string text = new string(' ', g.Level * 2) + (g.Expanded ? "▾ " : "▸ ") + g.Column.Header + ": " + FormatValue(g.Column, g.Value);
                var sums = GroupSummary.Cast<GridSummaryItem>().Select(s => s.Compute(this, g.DataHandles, s.FieldName)).Where(s => s.Length > 0).ToList();
                if (sums.Count > 0) text += " " + string.Join(" ", sums);
                row.Cells[offset].Value = text;
                row.DefaultCellStyle.Font = new Font(grid.Font, FontStyle.Bold);
                row.DefaultCellStyle.BackColor = SystemColors.Control;
                row.ReadOnly = !CheckBoxMode;
                return row;
            }
            for (int i = 0; i < shown.Count; i++)
            {
                var c = shown[i];
                object value = GetRowCellValue(handle, c);
                string display = DisplayText(c, value);
                // Handlers of this event can only change the value or text: they get no Graphics,
                // bounds or Handled flag. DevExpress passes those so that a handler can paint the
                // cell itself.
                if (CustomDrawCell != null)
                {
                    var e = new RowCellCustomDrawEventArgs(handle, c, value, display);
                    CustomDrawCell(this, e);
                    if (!Equals(e.CellValue, value)) display = DisplayText(c, e.CellValue);
                    else display = e.DisplayText;
                }
                row.Cells[offset + i].Value = c.ColumnEdit is RepositoryItemCheckEdit check ? (object)check.GetCheckState(value) : display;
            }
            if (RowStyle != null)
            {
                var appearance = new AppearanceObject();
                RowStyle(this, new RowStyleEventArgs(handle, appearance));
                if (!appearance.BackColor.IsEmpty) row.DefaultCellStyle.BackColor = appearance.BackColor;
                if (!appearance.ForeColor.IsEmpty) row.DefaultCellStyle.ForeColor = appearance.ForeColor;
                if (appearance.Font != null) row.DefaultCellStyle.Font = appearance.Font;
            }
            // DevExpress draws the preview text in a section beneath each data row. This stub only
            // sets it as the tooltip of the row's first cell.
            if (OptionsView.ShowPreview && !string.IsNullOrEmpty(PreviewFieldName))
                row.Cells[offset].ToolTipText = Convert.ToString(GetRowCellValue(handle, PreviewFieldName), CultureInfo.CurrentCulture);
            return row;
        }

        private string FooterText(List<GridColumn> shown)
        {
            var all = Enumerable.Range(0, rows.Count).ToList();
            var parts = new List<string>();
            foreach (var c in shown)
                foreach (GridSummaryItem s in c.Summary)
                {
                    string t = s.Compute(this, all, c.FieldName);
                    if (t.Length > 0) parts.Add(c.Header + ": " + t);
                }
            return string.Join("    ", parts);
        }

        private void SyncGridFocus()
        {
            var grid = Grid;
            if (grid == null || rendering && grid.Rows.Count == 0) return;
            bool wasRendering = rendering;
            rendering = true;
            try
            {
                foreach (DataGridViewRow r in grid.Rows)
                {
                    if (!(r.Tag is int h)) continue;
                    if (h == focused && r.Cells.Count > 0)
                    {
                        int ci = 0;
                        while (ci < r.Cells.Count - 1 && !r.Cells[ci].Visible) ci++;
                        if (grid.CurrentCell == null || grid.CurrentCell.RowIndex != r.Index) grid.CurrentCell = r.Cells[ci];
                    }
                    r.Selected = OptionsSelection.MultiSelect && !CheckBoxMode ? selected.Contains(h) : h == focused;
                }
            }
            catch (InvalidOperationException) { }
            finally { rendering = wasRendering; }
        }

        private readonly HashSet<DataGridView> hooked = new HashSet<DataGridView>();

        private void HookGrid(DataGridView grid)
        {
            if (!hooked.Add(grid)) return;
            grid.CurrentCellChanged += (s, e) =>
            {
                if (rendering || Grid != grid || grid.CurrentRow == null || !(grid.CurrentRow.Tag is int h)) return;
                if (h != focused) SetFocused(h);
            };
            grid.SelectionChanged += (s, e) =>
            {
                if (rendering || Grid != grid || !OptionsSelection.MultiSelect || CheckBoxMode) return;
                selected.Clear();
                foreach (DataGridViewRow r in grid.SelectedRows) if (r.Tag is int h) selected.Add(h);
                SelectionChanged?.Invoke(this, new SelectionChangedEventArgs(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle));
            };
            grid.CellContentClick += (s, e) =>
            {
                if (rendering || Grid != grid || e.RowIndex < 0 || !(grid.Rows[e.RowIndex].Tag is int h)) return;
                var column = grid.Columns[e.ColumnIndex];
                if (column.Name == "__select")
                {
                    if (selected.Contains(h)) UnselectRow(h); else SelectRow(h);
                    return;
                }
                if (column.Tag is GridColumn gc && gc.ColumnEdit is RepositoryItemButtonEdit be && column is DataGridViewButtonColumn)
                {
                    SetFocused(h);
                    be.PerformButtonClick(this, be.Buttons.Count > 0 ? be.Buttons[0] : null);
                }
            };
            grid.CellDoubleClick += (s, e) =>
            {
                if (Grid != grid || e.RowIndex < 0 || !(grid.Rows[e.RowIndex].Tag is int h) || h >= 0) return;
                SetExpanded(h, !Group(h).Expanded);
            };
            // A row typed into DataGridView's new row is added to the source (the new item row, its
            // source row kept as the grid row's Tag until the next drawing) with the values of its
            // cells as each edit ends and when the grid loses focus, without redrawing the row typed.
            Action<DataGridViewRow> storeTyped = typed =>
            {
                if (rendering || Grid != grid || !AllowsNewRows || typed == null || typed.IsNewRow || typed.Tag is int) return;
                updateDepth++;
                try
                {
                    if (typed.Tag == null) { AddNewRow(); typed.Tag = newItem; }
                    foreach (DataGridViewCell cell in typed.Cells)
                        if (grid.Columns[cell.ColumnIndex].Tag is GridColumn gc) Store(typed.Tag, gc.FieldName, cell.Value);
                }
                finally { updateDepth--; }
            };
            grid.CellEndEdit += (s, e) => { if (e.RowIndex >= 0) storeTyped(grid.Rows[e.RowIndex]); };
            grid.Leave += (s, e) =>
            {
                if (Grid != grid) return;
                if (grid.IsCurrentCellInEditMode) grid.EndEdit();
                storeTyped(grid.CurrentRow);
            };
            grid.CellValueChanged += (s, e) =>
            {
                if (rendering || Grid != grid || e.RowIndex < 0 || e.ColumnIndex < 0 || !(grid.Rows[e.RowIndex].Tag is int h) || h < 0) return;
                if (grid.Columns[e.ColumnIndex].Tag is GridColumn gc)
                {
                    object v = grid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
                    if (v is CheckState cs) v = cs == CheckState.Checked;
                    SetRowCellValue(h, gc, v);
                }
            };
            grid.CurrentCellDirtyStateChanged += (s, e) =>
            {
                if (grid.IsCurrentCellDirty && grid.CurrentCell is DataGridViewCheckBoxCell) grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
            };
            grid.MouseMove += (s, e) => MouseMove?.Invoke(this, new MouseEventArgs(e.Button, e.Clicks, e.X + grid.Left, e.Y + grid.Top, e.Delta));
            grid.Click += (s, e) => Click?.Invoke(this, e);
            grid.DoubleClick += (s, e) => DoubleClick?.Invoke(this, e);
            grid.DataError += (s, e) => e.ThrowException = false;
        }

        // ---- export --------------------------------------------------------------------------------------------

        /// <summary>
        /// Writes the visible columns (grouping columns first) and all data rows to an Excel 97-2003
        /// (BIFF8) workbook.
        /// </summary>
        internal void ExportSpreadsheet(string path)
        {
            EnsureBuilt();
            var columns = Columns.Cast<GridColumn>().Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ThenBy(c => c.Order).ToList();
            columns.InsertRange(0, GroupedColumns.Where(c => !columns.Contains(c)));
            // The workbook gets a bold header row, then one row per data row in the built order,
            // with grouping columns moved to the front. DevExpress's export also writes group rows
            // and summaries, which this stub leaves out.
            IWorkbook book = new HSSFWorkbook();
            string name = string.IsNullOrEmpty(ViewCaption) ? "Sheet1" : new string(ViewCaption.Where(ch => "[]*?/\\:".IndexOf(ch) < 0).Take(31).ToArray());
            var sheet = book.CreateSheet(name.Length == 0 ? "Sheet1" : name);
            var bold = book.CreateCellStyle();
            var font = book.CreateFont();
            font.IsBold = true;
            bold.SetFont(font);
            var dateStyle = book.CreateCellStyle();
            dateStyle.DataFormat = book.CreateDataFormat().GetFormat("yyyy-mm-dd hh:mm:ss");
            var header = sheet.CreateRow(0);
            for (int i = 0; i < columns.Count; i++)
            {
                var cell = header.CreateCell(i);
                cell.SetCellValue(columns[i].Header);
                cell.CellStyle = bold;
            }
            for (int h = 0; h < rows.Count; h++)
            {
                var row = sheet.CreateRow(h + 1);
                for (int i = 0; i < columns.Count; i++)
                {
                    var c = columns[i];
                    object v = GetRowCellValue(h, c);
                    var cell = row.CreateCell(i);
                    switch (v)
                    {
                        case null: case DBNull _: break;
                        case DateTime d: cell.SetCellValue(d); cell.CellStyle = dateStyle; break;
                        case bool b: cell.SetCellValue(b); break;
                        case sbyte _: case byte _: case short _: case ushort _: case int _: case uint _: case long _: case ulong _: case float _: case double _: case decimal _:
                            cell.SetCellValue(Convert.ToDouble(v, CultureInfo.InvariantCulture)); break;
                        default: cell.SetCellValue(DisplayText(c, v)); break;
                    }
                }
            }
            using (var fs = new FileStream(path, FileMode.Create, FileAccess.Write)) book.Write(fs);
        }
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, Row, RowCell, RowIndicator, Column, ColumnButton, ColumnEdge, GroupPanel, GroupRow, Footer, RowPreview, EmptyRow }

    public class GridRowInfo
    {
        internal GridRowInfo(int rowHandle) { RowHandle = rowHandle; }
        public int RowHandle { get; }
    }

    public class GridHitInfo
    {
        private int rowHandle = GridControl.InvalidRowHandle;
        public GridHitTest HitTest { get; internal set; }
        public GridColumn Column { get; internal set; }
        public int RowHandle { get => rowHandle; internal set => rowHandle = value; }
        public GridRowInfo RowInfo => new GridRowInfo(rowHandle);
        public bool InRowCell => HitTest == GridHitTest.RowCell;
    }
}

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItemCollection : CollectionBase
    {
        public RepositoryItem this[int index] => (RepositoryItem)List[index];
        public int Add(RepositoryItem item) => List.Add(item);
        public void AddRange(RepositoryItem[] items) { foreach (var i in items) List.Add(i); }
    }
}
