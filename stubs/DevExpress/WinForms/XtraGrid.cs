// Stand-in for DevExpress XtraGrid (WinForms): GridControl over a hosted DataGridView, its view collections, columns, summaries,
// menus and the enums the code names. The data work (rows, filter, sort, focus, selection, layouts, export) is in XtraGrid.Views.cs.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraGrid
{
    public enum ColumnFilterMode { Value, DisplayText }

    /// <summary>Stand-in: the grid control; shows its MainView through a DataGridView docked inside it.</summary>
    public partial class GridControl : Control, ISupportInitialize
    {
        public const int InvalidRowHandle = int.MinValue;
        public const int NewItemRowHandle = int.MinValue + 1;
        public const int AutoFilterRowHandle = int.MinValue + 2;

        internal readonly DataGridView Table;
        private BaseView mainView, defaultView;
        private object dataSource;
        private string dataMember = "";

        public GridControl()
        {
            Table = new DataGridView
            {
                Dock = DockStyle.Fill, VirtualMode = true, AutoGenerateColumns = false, AllowUserToAddRows = false,
                AllowUserToDeleteRows = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, RowHeadersWidth = 24,
                BackgroundColor = SystemColors.Window
            };
            Controls.Add(Table);
            ViewCollection = new ViewRepositoryCollection(this);
            Views = new BaseViewCollection();
            RepositoryItems = new DevExpress.XtraEditors.Repository.RepositoryItemCollection();
            EmbeddedNavigator = new GridControlNavigator();
            Table.MouseDown += (s, e) => OnMouseDown(e);
            Table.MouseUp += (s, e) => OnMouseUp(e);
            Table.MouseClick += (s, e) => OnMouseClick(e);
            Table.MouseDoubleClick += (s, e) => OnMouseDoubleClick(e);
            Table.DoubleClick += (s, e) => OnDoubleClick(e);
            Table.Click += (s, e) => OnClick(e);
            Table.MouseMove += (s, e) => OnMouseMove(e);
            Table.KeyDown += (s, e) => OnKeyDown(e);
            Table.KeyUp += (s, e) => OnKeyUp(e);
            Table.KeyPress += (s, e) => OnKeyPress(e);
            ColumnView.Wire(this);
        }

        /// <summary>The view the grid shows; a plain GridView, named as the designer names one, is made when none was assigned.</summary>
        [DefaultValue(null)]
        public BaseView MainView
        {
            get
            {
                if (mainView == null && !IsDisposed) { defaultView = new GridView { Name = nameof(GridView) + (ViewCollection.Count + 1) }; MainView = defaultView; }
                return mainView;
            }
            set
            {
                if (mainView == value) return;
                var old = mainView as ColumnView;
                old?.Detach();
                if (old != null && old == defaultView) { ViewCollection.Remove(old); Views.Remove(old); defaultView = null; }
                mainView = value;
                if (value == null) return;
                value.GridControl = this;
                if (!ViewCollection.Contains(value)) ViewCollection.Add(value); else EnsureRegistered(value);
                (value as ColumnView)?.Attach(this);
            }
        }

        /// <summary>
        /// The setter ignores its value, so FocusedView always returns MainView in this stub. In
        /// DevExpress, assigning FocusedView moves focus to the given view, such as a detail view.
        /// </summary>
        public BaseView FocusedView { get => MainView; set { } }
        public BaseViewCollection Views { get; }
        public ViewRepositoryCollection ViewCollection { get; }
        public DevExpress.XtraEditors.Repository.RepositoryItemCollection RepositoryItems { get; }
        public GridControlNavigator EmbeddedNavigator { get; }

        [AttributeProvider(typeof(IListSource)), DefaultValue(null)]
        public object DataSource
        {
            get => dataSource;
            set
            {
                if (dataSource == value) return;
                dataSource = value;
                (MainView as ColumnView)?.Attach(this);
                OnDataSourceChanged(EventArgs.Empty);
            }
        }

        [DefaultValue("")]
        public string DataMember
        {
            get => dataMember;
            set { dataMember = value ?? ""; if (dataSource != null) (MainView as ColumnView)?.Attach(this); }
        }

        public event EventHandler DataSourceChanged;
        protected virtual void OnDataSourceChanged(EventArgs e) => DataSourceChanged?.Invoke(this, e);

        /// <summary>Re-reads the data source (rows added or removed outside the grid).</summary>
        public void RefreshDataSource() { foreach (var v in Views.OfType<ColumnView>()) v.RefreshData(); }

        internal void EnsureRegistered(BaseView view)
        {
            if (view == null || Views.Contains(view)) return;
            view.SetGrid(this);
            RegisterView(view);
        }

        /// <summary>Adds a view to the views in use; subclasses hook their handlers here.</summary>
        protected virtual void RegisterView(BaseView gv)
        {
            if (gv != null && !Views.Contains(gv)) Views.Add(gv);
        }

        protected virtual void UnregisterView(BaseView gv) => Views.Remove(gv);

        /// <summary>
        /// BeginInit does nothing here, so property changes made during designer initialization
        /// take effect at once. Only EndInit does any work, by re-attaching MainView.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { (mainView as ColumnView)?.Attach(this); }
        /// <summary>
        /// BeginUpdate does nothing in this stub, so changes made between BeginUpdate and EndUpdate
        /// are applied as they happen. DevExpress holds repaints until the matching EndUpdate; here
        /// EndUpdate only resyncs the table.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() => (mainView as ColumnView)?.SyncTable();
        public void ForceInitialize() => EndInit();

        public void ExportToXlsx(string filePath) => ExportToXlsx(filePath, null);
        public void ExportToXlsx(string filePath, XlsxExportOptions options) => View?.ExportToXlsx(filePath, options);
        public void ExportToXlsx(Stream stream) => View?.ExportToXlsx(stream, null);
        public void ExportToXls(string filePath) => ExportToXls(filePath, null);
        public void ExportToXls(string filePath, XlsExportOptions options) => View?.ExportToXls(filePath, options);
        public void ExportToCsv(string filePath) => View?.ExportToCsv(filePath);
        public void ExportToCsv(string filePath, CsvExportOptions options) => View?.ExportToCsv(filePath, options);
        public void ExportToCsv(Stream stream, CsvExportOptions options) => View?.ExportToCsv(stream, options);
        public void ExportToHtml(string filePath) => View?.ExportToHtml(filePath);
        public void ExportToMht(string filePath) => View?.ExportToMht(filePath);
        public void ExportToPdf(string filePath) => View?.ExportToPdf(filePath);
        public void ExportToPdf(Stream stream) => View?.ExportToPdf(stream);
        public void ExportToRtf(string filePath) => View?.ExportToRtf(filePath);
        public void ExportToText(string filePath) => View?.ExportToText(filePath);
        public void ShowPrintPreview() => View?.ShowPrintPreview();
        /// <summary>
        /// Opens the same preview as ShowPrintPreview, with no ribbon UI.
        /// </summary>
        public void ShowRibbonPrintPreview() => View?.ShowPrintPreview();
        /// <summary>
        /// In this stub, Print opens a print preview rather than printing. DevExpress's Print sends
        /// the grid straight to the default printer without showing a preview.
        /// </summary>
        public void Print() => View?.ShowPrintPreview();

        private ColumnView View => MainView as ColumnView;

        protected override void Dispose(bool disposing)
        {
            if (disposing) (mainView as ColumnView)?.Detach();
            base.Dispose(disposing);
        }
    }

    /// <summary>Stand-in: the embedded data navigator's settings (cosmetic).</summary>
    public partial class GridControlNavigator
    {
        public object AllowHtmlTextInToolTip { get; set; }
        public AnchorStyles Anchor { get; set; }
        public ImageLayout BackgroundImageLayout { get; set; }
        public ImeMode ImeMode { get; set; }
        public object TextLocation { get; set; }
        public object ToolTipIconType { get; set; }
    }

    /// <summary>Stand-in: the views in use by a grid.</summary>
    public partial class BaseViewCollection : Collection<BaseView> { }

    /// <summary>Stand-in: the views a grid owns (designer list); adding one registers it with the grid.</summary>
    public partial class ViewRepositoryCollection : Collection<BaseView>
    {
        private readonly GridControl grid;
        internal ViewRepositoryCollection(GridControl grid) { this.grid = grid; }
        public void AddRange(BaseView[] views) { foreach (var v in views) Add(v); }
        protected override void InsertItem(int index, BaseView item)
        {
            base.InsertItem(index, item);
            grid.EnsureRegistered(item);
        }
    }

    /// <summary>Stand-in: a column's footer summary; Count/Sum/Min/Max/Average are computed over the rows shown, Custom through CustomSummaryCalculate.</summary>
    public partial class GridColumnSummaryItem
    {
        internal GridColumn Column;
        public GridColumnSummaryItem() { }
        public GridColumnSummaryItem(SummaryItemType summaryType, string fieldName, string displayFormat) { SummaryType = summaryType; FieldName = fieldName; DisplayFormat = displayFormat; }
        public SummaryItemType SummaryType { get; set; } = SummaryItemType.None;
        public string FieldName { get; set; } = "";
        public string DisplayFormat { get; set; } = "";
        public object Tag { get; set; }
        public void SetSummary(SummaryItemType summaryType, string displayFormat) { SummaryType = summaryType; DisplayFormat = displayFormat ?? ""; }
    }
}

namespace DevExpress.XtraGrid.Localization
{
    /// <summary>
    /// GridStringId has no members in this stub, so no localized grid string can be named through
    /// it. DevExpress defines one member per localizable string.
    /// </summary>
    public enum GridStringId { }
}

namespace DevExpress.XtraGrid.Columns
{
    public enum FixedStyle { None, Left, Right, LeftDynamic }
    public enum AutoFilterCondition { Default, Like, Equals, Contains, BeginsWith, EndsWith, DoesNotContain, DoesNotEqual, Less, LessOrEqual, Greater, GreaterOrEqual }
    public enum FilterPopupMode { Default, List, CheckedList, Date, DateSmart, DateAlt, Excel }

    /// <summary>Stand-in: a grid column bound by FieldName (or unbound, filled through CustomUnboundColumnData).</summary>
    public partial class GridColumn : Component
    {
        private string caption = "", fieldName = "";
        private bool visible;
        private int visibleIndex = -1, width = 75;
        private ColumnSortOrder sortOrder;
        internal ColumnView View;
        internal GridColumnCollection Owner;

        public GridColumn()
        {
            SummaryItem = new GridColumnSummaryItem { Column = this };
        }

        public string Name { get; set; } = "";
        public string Caption { get => caption; set { caption = value ?? ""; Changed(); } }
        public string FieldName { get => fieldName; set { fieldName = value ?? ""; Changed(); } }
        public string ToolTip { get; set; } = "";
        public object Tag { get; set; }

        /// <summary>Shown columns have a VisibleIndex >= 0 (as in DevExpress, Visible and VisibleIndex move together).</summary>
        public bool Visible
        {
            get => visible;
            set
            {
                if (visible == value) return;
                visible = value;
                if (!value) visibleIndex = -1;
                else if (visibleIndex < 0) visibleIndex = Owner == null ? 0 : Owner.Count(c => c != this && c.visible);
                Owner?.Renumber(this);
                Changed();
            }
        }

        public int VisibleIndex
        {
            get => visibleIndex;
            set
            {
                visibleIndex = value < 0 ? -1 : value;
                visible = value >= 0;
                Owner?.Renumber(this);
                Changed();
            }
        }

        public int Width { get => width; set { width = value; Changed(); } }
        public int MinWidth { get; set; } = 20;
        public int MaxWidth { get; set; }
        public FixedStyle Fixed { get; set; }
        public ColumnSortOrder SortOrder { get => sortOrder; set { sortOrder = value; if (value == ColumnSortOrder.None) SortIndex = -1; else if (SortIndex < 0) SortIndex = Owner?.Count(c => c != this && c.SortIndex >= 0) ?? 0; View?.RefreshData(); } }
        public int SortIndex { get; set; } = -1;
        public ColumnSortMode SortMode { get; set; }
        public int GroupIndex { get; set; } = -1;
        public UnboundColumnType UnboundType { get; set; } = UnboundColumnType.Bound;
        /// <summary>The unbound column's value type (sets UnboundType to the matching kind).</summary>
        public Type UnboundDataType
        {
            get => UnboundType == UnboundColumnType.Bound ? null : ColumnType;
            set => UnboundType = value == null ? UnboundColumnType.Bound : value == typeof(string) ? UnboundColumnType.String : value == typeof(DateTime) ? UnboundColumnType.DateTime
                : value == typeof(bool) ? UnboundColumnType.Boolean : value == typeof(int) || value == typeof(long) || value == typeof(short) ? UnboundColumnType.Integer
                : value == typeof(decimal) || value == typeof(double) || value == typeof(float) ? UnboundColumnType.Decimal : UnboundColumnType.Object;
        }
        public string UnboundExpression { get; set; } = "";
        public bool ShowUnboundExpressionMenu { get; set; }
        public DevExpress.XtraEditors.Repository.RepositoryItem ColumnEdit { get; set; }
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public OptionsColumnFilter OptionsFilter { get; } = new OptionsColumnFilter();
        public ColumnFilterInfo FilterInfo { get; set; } = new ColumnFilterInfo();
        public ColumnFilterMode FilterMode { get; set; }
        public DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum ShowButtonMode { get; set; }
        public GridColumnSummaryItem SummaryItem { get; }
        public GridSummaryItemCollection Summary { get; } = new GridSummaryItemCollection();
        public Image Image { get; set; }
        public int ImageIndex { get; set; } = -1;

        /// <summary>The type of the column's values (from the data source, or from UnboundType).</summary>
        public Type ColumnType => View?.ColumnTypeOf(this) ?? typeof(object);

        public string GetCaption() => string.IsNullOrEmpty(caption) ? SplitName(fieldName) : caption;
        /// <summary>
        /// BestFit has an empty body, so the column keeps its current Width. DevExpress resizes the
        /// column to fit its header and cell contents.
        /// </summary>
        public void BestFit() { }

        private static string SplitName(string s)
        {
            var sb = new System.Text.StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                if (i > 0 && char.IsUpper(s[i]) && !char.IsUpper(s[i - 1])) sb.Append(' ');
                sb.Append(s[i]);
            }
            return sb.ToString();
        }

        private void Changed() => View?.ColumnsChanged();
        public override string ToString() => GetCaption();
    }

    public enum ColumnSortMode { Default, Value, DisplayText, Custom }

    /// <summary>Stand-in: the summary items of a column.</summary>
    public partial class GridSummaryItemCollection : Collection<GridColumnSummaryItem>
    {
        public GridColumnSummaryItem Add(SummaryItemType type, string fieldName, string format) { var s = new GridColumnSummaryItem(type, fieldName, format); Add(s); return s; }
        public void AddRange(GridColumnSummaryItem[] items) { foreach (var i in items) Add(i); }
    }

    /// <summary>Stand-in: column behaviour options; AllowEdit/ReadOnly stop editing for real.</summary>
    public partial class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool AllowFocus { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowSort { get; set; } = true;
        public bool ShowInCustomizationForm { get; set; } = true;
        public bool ShowInExpressionEditor { get; set; } = true;
    }

    public partial class OptionsColumnFilter
    {
        public AutoFilterCondition AutoFilterCondition { get; set; }
        public FilterPopupMode FilterPopupMode { get; set; }
    }

    /// <summary>Stand-in: a column's own filter (its criteria string and value).</summary>
    public partial class ColumnFilterInfo
    {
        public ColumnFilterInfo() { }
        public ColumnFilterInfo(string filterString) { FilterString = filterString ?? ""; }
        public string FilterString { get; set; } = "";
        public object Value { get; set; }
    }

    /// <summary>Stand-in: a view's columns, found by field name (or name) with the indexer.</summary>
    public partial class GridColumnCollection : Collection<GridColumn>
    {
        internal readonly ColumnView View;
        public GridColumnCollection() { }
        internal GridColumnCollection(ColumnView view) { View = view; }

        public GridColumn this[string fieldName] =>
            this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            ?? this.FirstOrDefault(c => string.Equals(c.Name, fieldName, StringComparison.OrdinalIgnoreCase));

        public GridColumn ColumnByFieldName(string fieldName) => this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));

        public GridColumn AddField(string fieldName) { var c = new GridColumn { FieldName = fieldName, Name = "col" + fieldName }; Add(c); return c; }
        public GridColumn AddVisible(string fieldName) { var c = AddField(fieldName); c.Visible = true; return c; }
        public GridColumn AddVisible(string fieldName, string caption) { var c = AddVisible(fieldName); c.Caption = caption; return c; }
        public void AddRange(GridColumn[] columns) { foreach (var c in columns) Add(c); }

        protected override void InsertItem(int index, GridColumn item)
        {
            item.Owner = this; item.View = View;
            base.InsertItem(index, item);
            if (item.Visible) Renumber(item);
            View?.ColumnsChanged();
        }
        protected override void RemoveItem(int index)
        {
            var c = this[index];
            base.RemoveItem(index);
            c.Owner = null; c.View = null;
            Renumber(null);
            View?.ColumnsChanged();
        }
        protected override void ClearItems()
        {
            foreach (var c in this) { c.Owner = null; c.View = null; }
            base.ClearItems();
            View?.ColumnsChanged();
        }

        /// <summary>Keeps VisibleIndex values 0..n-1 in order, the changed column taking the place it asked for.</summary>
        internal void Renumber(GridColumn changed)
        {
            var shown = this.Where(c => c.Visible && c != changed).OrderBy(c => c.VisibleIndex).ToList();
            if (changed != null && changed.Visible) shown.Insert(Math.Min(Math.Max(changed.VisibleIndex, 0), shown.Count), changed);
            for (int i = 0; i < shown.Count; i++) shown[i].SetVisibleIndexRaw(i);
        }
    }

    /// <summary>Stand-in: a read-only list of columns (visible, sorted or grouped columns).</summary>
    public partial class GridColumnReadOnlyCollection : ReadOnlyCollection<GridColumn>
    {
        public GridColumnReadOnlyCollection(IList<GridColumn> list) : base(list) { }
        public GridColumn this[string fieldName] => this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));
    }

    public partial class GridColumn
    {
        internal void SetVisibleIndexRaw(int i) { visibleIndex = i; visible = i >= 0; }
    }
}

namespace DevExpress.XtraGrid.Menu
{
    /// <summary>Stand-in: a grid view's context menu (a DXPopupMenu the handlers fill).</summary>
    public partial class GridViewMenu : DevExpress.Utils.Menu.DXPopupMenu
    {
        public GridViewMenu(DevExpress.XtraGrid.Views.Grid.GridView view) { View = view; }
        public DevExpress.XtraGrid.Views.Grid.GridView View { get; }
        /// <summary>
        /// Init ignores its hit-info argument and adds no items, so the menu holds only what the
        /// handlers add. DevExpress fills the standard items for the hit element.
        /// </summary>
        public void Init(object hitInfo) { }
    }

    public partial class GridViewColumnMenu : GridViewMenu
    {
        public GridViewColumnMenu(DevExpress.XtraGrid.Views.Grid.GridView view) : base(view) { }
        public GridColumn Column { get; internal set; }
    }

    public partial class GridViewFooterMenu : GridViewMenu
    {
        public GridViewFooterMenu(DevExpress.XtraGrid.Views.Grid.GridView view) : base(view) { }
    }
}

namespace DevExpress.XtraGrid.Extensions
{
    /// <summary>Stand-in: the drag-and-drop source type named for grid views (row moves are handled by the code's DragOver/DragDrop handlers).</summary>
    public partial class ColumnViewDragDropSource { }
}

namespace DevExpress.XtraGrid.Editors
{
    /// <summary>Stand-in: the popup of a SearchLookUpEdit (a plain panel holding its grid).</summary>
    public partial class SearchEditLookUpPopup : Panel { }
}
