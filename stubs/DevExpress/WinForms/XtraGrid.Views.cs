// Stand-in for DevExpress XtraGrid views (WinForms): BaseView/ColumnView/GridView over the grid's data source - row handles (the
// position among the rows shown after filter and sort), columns, focus and selection, cell values, ActiveFilterString, sorting,
// the view events, layouts as a plain XML of the stand-in's own, export of the rows shown, and the event argument types.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraGrid.Views.Base
{
    /// <summary>
    /// Imitates the XtraGrid views by keeping a list of source indexes for the rows that pass
    /// ActiveFilterString and the find text, ordered by the sorted columns, so a row handle is a
    /// position in that list. Cell reads and writes go through the property descriptors of the
    /// bound list. Unbound columns keep their values in a dictionary keyed by source index and
    /// field, and pass them through CustomUnboundColumnData. A hosted DataGridView mirrors the main
    /// view: Wire routes its events back to the view, and SyncTable rebuilds its columns when the
    /// visible column shape changes and resets row count, focus and selection. BeginUpdate and
    /// EndUpdate defer RefreshData and SyncTable until the outermost EndUpdate, and layouts and
    /// exports read the same rows and visible columns.
    /// </summary>
    public enum CellDisplayStyle { Default, DisplayText, FormattedText, PlainText }
    public enum ScrollVisibility { Never, Always, Auto }
    public enum ShowButtonModeEnum { Default, ShowAlways, ShowForFocusedRow, ShowForFocusedCell, ShowOnlyInEditor }
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }

    /// <summary>Stand-in: base of the grid's views.</summary>
    public partial class BaseView : Component, ISupportInitialize
    {
        private GridControl grid;
        public GridControl GridControl { get => grid; set { if (grid == value) return; grid = value; grid?.EnsureRegistered(this); } }
        internal void SetGrid(GridControl g) => grid = g;
        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public virtual bool Editable => true;
        public bool IsEditing => GridControl != null && GridControl.Table.IsCurrentCellInEditMode;
        /// <summary>
        /// This stub always returns null, unlike DevExpress, which returns the in-place editor
        /// while a cell is being edited.
        /// </summary>
        public DevExpress.XtraEditors.BaseEdit ActiveEditor => null;
        public object EditingValue { get => GridControl?.Table.EditingControl?.Text; set { if (GridControl?.Table.EditingControl != null) GridControl.Table.EditingControl.Text = Convert.ToString(value); } }
        public int SourceRowHandle => GridControl.InvalidRowHandle;
        /// <summary>
        /// This stub always returns true after ending the table's edit, whereas DevExpress returns
        /// false when the editor's value fails validation and is not posted.
        /// </summary>
        public bool PostEditor() { GridControl?.Table.EndEdit(); return true; }
        public bool Focus() => GridControl != null && GridControl.Table.Focus();
        public void CloseEditor() => GridControl?.Table.EndEdit();
        public virtual void BeginInit() { }
        public virtual void EndInit() { }
        public event EventHandler GotFocus;
        public event EventHandler LostFocus;
        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event KeyEventHandler KeyDown;
        public event KeyEventHandler KeyUp;
        public event KeyPressEventHandler KeyPress;
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseMove;
        internal void RaiseGotFocus() => GotFocus?.Invoke(this, EventArgs.Empty);
        internal void RaiseLostFocus() => LostFocus?.Invoke(this, EventArgs.Empty);
        internal void RaiseClick(EventArgs e) => Click?.Invoke(this, e);
        internal void RaiseDoubleClick(EventArgs e) => DoubleClick?.Invoke(this, e);
        internal void RaiseKeyDown(KeyEventArgs e) => KeyDown?.Invoke(this, e);
        internal void RaiseKeyUp(KeyEventArgs e) => KeyUp?.Invoke(this, e);
        internal void RaiseKeyPress(KeyPressEventArgs e) => KeyPress?.Invoke(this, e);
        internal void RaiseMouseDown(MouseEventArgs e) => MouseDown?.Invoke(this, e);
        internal void RaiseMouseUp(MouseEventArgs e) => MouseUp?.Invoke(this, e);
        internal void RaiseMouseMove(MouseEventArgs e) => MouseMove?.Invoke(this, e);
    }

    /// <summary>Stand-in: a view with columns over the grid's data source.</summary>
    public partial class ColumnView : BaseView
    {
        private IList list;
        private PropertyDescriptorCollection props;
        private List<int> rows = new List<int>();
        private readonly HashSet<int> selected = new HashSet<int>();
        private readonly Dictionary<(int, string), object> unbound = new Dictionary<(int, string), object>();
        private int focused = GridControl.InvalidRowHandle;
        private FilterCriteria filter;
        private string activeFilter = "";
        private int updateLock;
        private bool syncing, rowModified, addingRow;
        private int dirtyRow = -1;
        private string tableShape;

        public ColumnView()
        {
            Columns = new GridColumnCollection(this);
        }

        public GridColumnCollection Columns { get; }
        public object DataSource => list;
        public override bool Editable => OptionsBehaviorEditable;
        internal virtual bool OptionsBehaviorEditable => true;
        internal virtual bool MultiSelect => false;

        public event CellValueChangedEventHandler CellValueChanged;
        public event CellValueChangedEventHandler CellValueChanging;
        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event FocusedColumnChangedEventHandler FocusedColumnChanged;
        public event CustomColumnDataEventHandler CustomUnboundColumnData;
        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        public event ValidateRowEventHandler ValidateRow;
        public event InitNewRowEventHandler InitNewRow;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler ShownEditor;
        public event EventHandler HiddenEditor;
        public event SelectionChangedEventHandler SelectionChanged;
        public event EventHandler RowCountChanged;
        public event RowDeletedEventHandler RowDeleted;
        public event EventHandler EndGrouping;
        public event EventHandler StartGrouping;
        public event EventHandler ColumnFilterChanged;
        public event EventHandler EndSorting;
        public event EventHandler DataSourceChanged;

        // ---- binding ----
        internal void Attach(GridControl g)
        {
            Detach();
            if (g == null) return;
            GridControl = g;
            if (g.DataSource != null)
            {
                list = BindingData.GetList(g.DataSource, g.DataMember);
                props = BindingData.GetProperties(list);
                if (list is IBindingList bl) bl.ListChanged += OnListChanged;
            }
            if (list != null && Columns.Count == 0 && AutoPopulate) PopulateColumns();
            unbound.Clear();
            selected.Clear();
            tableShape = null;
            RefreshData();
            DataSourceChanged?.Invoke(this, EventArgs.Empty);
        }

        internal virtual bool AutoPopulate => true;

        internal void Detach()
        {
            if (list is IBindingList bl) bl.ListChanged -= OnListChanged;
            list = null; props = null;
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.PropertyDescriptorAdded || e.ListChangedType == ListChangedType.PropertyDescriptorDeleted || e.ListChangedType == ListChangedType.PropertyDescriptorChanged)
                props = BindingData.GetProperties(list);
            if (e.ListChangedType == ListChangedType.ItemChanged && !rowModified) { GridControl?.Table.Invalidate(); return; }
            RefreshData();
        }

        /// <summary>Creates a column for each field of the data source.</summary>
        public void PopulateColumns()
        {
            if (props == null) return;
            BeginUpdate();
            Columns.Clear();
            foreach (PropertyDescriptor p in props)
            {
                if (typeof(IList).IsAssignableFrom(p.PropertyType) && p.PropertyType != typeof(byte[])) continue;
                var c = Columns.AddField(p.Name);
                c.Caption = p.DisplayName;
                c.Visible = p.IsBrowsable;
            }
            EndUpdate();
        }
        /// <summary>
        /// This stub ignores the argument and rebuilds from the bound source, unlike DevExpress,
        /// which creates the columns from the data source it is given.
        /// </summary>
        public void PopulateColumns(object dataSource) => PopulateColumns();

        public void BeginUpdate() => updateLock++;
        public void EndUpdate() { if (updateLock > 0) updateLock--; if (updateLock == 0) RefreshData(); }
        public override void BeginInit() => BeginUpdate();
        public override void EndInit() => EndUpdate();
        internal void ColumnsChanged() { if (updateLock == 0) { tableShape = null; SyncTable(); } }

        /// <summary>Re-reads the rows: applies ActiveFilterString and the sorted columns.</summary>
        public void RefreshData()
        {
            if (updateLock > 0) return;
            int oldCount = rows.Count;
            object focusedObj = IsValidRowHandle(focused) && list != null && rows[focused] < list.Count ? list[rows[focused]] : null;
            var idx = new List<int>();
            if (list != null)
                for (int i = 0; i < list.Count; i++)
                    if ((filter == null || filter.Fit(f => ValueAt(i, f))) && FindFits(i)) idx.Add(i);
            var sorts = Columns.Where(c => c.SortOrder != ColumnSortOrder.None).OrderBy(c => c.SortIndex < 0 ? int.MaxValue : c.SortIndex).ToList();
            if (sorts.Count > 0)
                idx = idx.Select((s, n) => (s, n)).OrderBy(t => t, Comparer<(int s, int n)>.Create((a, b) =>
                {
                    foreach (var c in sorts)
                    {
                        int r = FilterCriteria.Cmp(ValueAt(a.s, c.FieldName), ValueAt(b.s, c.FieldName));
                        if (r != 0) return c.SortOrder == ColumnSortOrder.Descending ? -r : r;
                    }
                    return a.n.CompareTo(b.n);
                })).Select(t => t.s).ToList();
            rows = idx;
            int newFocus = rows.Count == 0 ? GridControl.InvalidRowHandle : 0;
            if (focusedObj != null) { int at = rows.FindIndex(s => ReferenceEquals(list[s], focusedObj)); if (at >= 0) newFocus = at; }
            else if (focused >= 0 && focused < rows.Count) newFocus = focused;
            SyncTable();
            if (newFocus != focused) SetFocus(newFocus);
            if (oldCount != rows.Count) RowCountChanged?.Invoke(this, EventArgs.Empty);
        }

        private bool FindFits(int source)
        {
            if (string.IsNullOrWhiteSpace(FindFilterText)) return true;
            return Columns.Where(c => c.Visible).Any(c => FormatValue(ValueAt(source, c.FieldName), c.DisplayFormat).IndexOf(FindFilterText.Trim(), StringComparison.CurrentCultureIgnoreCase) >= 0);
        }

        private object ValueAt(int source, string field)
        {
            var col = Columns.ColumnByFieldName(field);
            if (col != null && IsUnbound(col)) return UnboundValue(col, source);
            var p = props?.Find(field, true);
            if (p == null || source < 0 || list == null || source >= list.Count) return null;
            var v = p.GetValue(list[source]);
            return v;
        }

        private bool IsUnbound(GridColumn col) => col.UnboundType != UnboundColumnType.Bound || props?.Find(col.FieldName, true) == null;

        private object UnboundValue(GridColumn col, int source)
        {
            unbound.TryGetValue((source, col.FieldName), out var v);
            var e = new CustomColumnDataEventArgs(col, source, v, true);
            CustomUnboundColumnData?.Invoke(this, e);
            return e.Value;
        }

        internal Type ColumnTypeOf(GridColumn col)
        {
            switch (col.UnboundType)
            {
                case UnboundColumnType.Integer: return typeof(int);
                case UnboundColumnType.Decimal: return typeof(decimal);
                case UnboundColumnType.DateTime: return typeof(DateTime);
                case UnboundColumnType.String: return typeof(string);
                case UnboundColumnType.Boolean: return typeof(bool);
            }
            var p = props?.Find(col.FieldName, true);
            return p == null ? typeof(object) : Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
        }

        // ---- rows ----
        public int RowCount => rows.Count;
        public int DataRowCount => rows.Count;
        public bool IsValidRowHandle(int rowHandle) => rowHandle >= 0 && rowHandle < rows.Count;
        public bool IsDataRow(int rowHandle) => IsValidRowHandle(rowHandle);
        public bool IsNewItemRow(int rowHandle) => rowHandle == GridControl.NewItemRowHandle;
        public int GetDataSourceRowIndex(int rowHandle) => IsValidRowHandle(rowHandle) ? rows[rowHandle] : -1;
        public int GetRowHandle(int dataSourceIndex) { int i = rows.IndexOf(dataSourceIndex); return i >= 0 ? i : GridControl.InvalidRowHandle; }
        public int GetVisibleIndex(int rowHandle) => IsValidRowHandle(rowHandle) ? rowHandle : -1;
        /// <summary>
        /// This stub does not model grouping: row level is always 0, rows never expand, the expand
        /// and collapse calls do nothing, and GroupedColumns is always empty. DevExpress groups
        /// rows under group rows with negative handles.
        /// </summary>
        public int GetRowLevel(int rowHandle) => 0;
        public int GetParentRowHandle(int rowHandle) => GridControl.InvalidRowHandle;
        public int GetDataRowHandleByGroupRowHandle(int groupRowHandle) => groupRowHandle;
        public bool GetRowExpanded(int rowHandle) => false;
        public void SetRowExpanded(int rowHandle, bool expanded) { }
        public void SetRowExpanded(int rowHandle, bool expanded, bool recursive) { }
        public void CollapseAllGroups() { }
        public void ExpandAllGroups() { }

        public object GetRow(int rowHandle) => IsValidRowHandle(rowHandle) && list != null ? list[rows[rowHandle]] : null;
        public DataRow GetDataRow(int rowHandle) { var r = GetRow(rowHandle); return r is DataRowView v ? v.Row : r as DataRow; }
        public object GetFocusedRow() => GetRow(focused);
        public DataRow GetFocusedDataRow() => GetDataRow(focused);

        public object GetRowCellValue(int rowHandle, GridColumn column) => column == null ? null : GetRowCellValue(rowHandle, column.FieldName);
        public object GetRowCellValue(int rowHandle, string fieldName) => IsValidRowHandle(rowHandle) ? ValueAt(rows[rowHandle], fieldName) : null;
        public object GetListSourceRowCellValue(int listSourceRowIndex, string fieldName) => ValueAt(listSourceRowIndex, fieldName);
        public object GetListSourceRowCellValue(int listSourceRowIndex, GridColumn column) => ValueAt(listSourceRowIndex, column.FieldName);
        public object GetFocusedRowCellValue(string fieldName) => GetRowCellValue(focused, fieldName);
        public object GetFocusedRowCellValue(GridColumn column) => GetRowCellValue(focused, column);
        public object FocusedValue => FocusedColumn == null ? null : GetRowCellValue(focused, FocusedColumn);

        /// <summary>The text a cell shows: DisplayFormat applied, then CustomColumnDisplayText.</summary>
        public string GetRowCellDisplayText(int rowHandle, GridColumn column)
        {
            if (column == null) return "";
            object v = GetRowCellValue(rowHandle, column);
            string text = FormatValue(v, column.DisplayFormat);
            var e = new CustomColumnDisplayTextEventArgs(column, GetDataSourceRowIndex(rowHandle), v, text);
            CustomColumnDisplayText?.Invoke(this, e);
            return e.DisplayText;
        }
        public string GetRowCellDisplayText(int rowHandle, string fieldName) => GetRowCellDisplayText(rowHandle, Columns[fieldName] ?? new GridColumn { FieldName = fieldName });

        internal static string FormatValue(object v, FormatInfo f)
        {
            if (v == null || v is DBNull) return "";
            if (v is byte[]) return "";
            string fmt = f?.FormatString;
            if (!string.IsNullOrEmpty(fmt) && f.FormatType != FormatType.None)
            {
                try { return fmt.Contains("{") ? string.Format(fmt, v) : (v is IFormattable fv ? fv.ToString(fmt, CultureInfo.CurrentCulture) : v.ToString()); }
                catch (FormatException) { }
            }
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        public void SetRowCellValue(int rowHandle, GridColumn column, object value) { if (column != null) SetRowCellValue(rowHandle, column.FieldName, value); }
        public void SetRowCellValue(int rowHandle, string fieldName, object value)
        {
            if (!IsValidRowHandle(rowHandle)) return;
            int source = rows[rowHandle];
            var col = Columns[fieldName];
            object old = ValueAt(source, fieldName);
            if (col != null && IsUnbound(col))
            {
                unbound[(source, fieldName)] = value;
                CustomUnboundColumnData?.Invoke(this, new CustomColumnDataEventArgs(col, source, value, false));
            }
            else
            {
                var p = props?.Find(fieldName, true);
                if (p == null) return;
                object item = list[source];
                if (item is DataRowView drv)
                {
                    var dc = drv.Row.Table.Columns[p.Name];
                    object v = value == null || value is DBNull || (value is string s && s.Length == 0 && dc.DataType != typeof(string)) ? DBNull.Value : ConvertTo(value, dc.DataType);
                    rowModified = true;
                    try { drv.Row[dc] = v; } finally { rowModified = false; }
                }
                else
                {
                    var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
                    p.SetValue(item, value == null || value is DBNull ? null : ConvertTo(value, t));
                }
            }
            GridControl?.Table.InvalidateRow(rowHandle);
            if (col != null) CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(rowHandle, col, value) { OldValue = old }); // a field without a column is only written
        }
        public void SetFocusedRowCellValue(string fieldName, object value) => SetRowCellValue(focused, fieldName, value);
        public void SetFocusedRowCellValue(GridColumn column, object value) => SetRowCellValue(focused, column, value);
        public void RefreshRow(int rowHandle) { if (IsShown && IsValidRowHandle(rowHandle)) GridControl.Table.InvalidateRow(rowHandle); }
        public void RefreshRowCell(int rowHandle, GridColumn column) => RefreshRow(rowHandle);

        private static object ConvertTo(object value, Type t)
        {
            if (value == null || t == typeof(object) || t.IsInstanceOfType(value)) return value;
            try { return t.IsEnum ? Enum.ToObject(t, value) : Convert.ChangeType(value, t, CultureInfo.CurrentCulture); }
            catch (Exception) { return value; }
        }

        /// <summary>First row handle at or after startRowHandle whose value in the column equals value, else InvalidRowHandle.</summary>
        public int LocateByValue(int startRowHandle, GridColumn column, object value, params object[] completed) => LocateByValue(startRowHandle, column?.FieldName, value);
        public int LocateByValue(string fieldName, object value, params object[] completed) => LocateByValue(0, fieldName, value);
        public int LocateByValue(int startRowHandle, string fieldName, object value)
        {
            for (int h = Math.Max(0, startRowHandle); h < rows.Count; h++)
            {
                var v = GetRowCellValue(h, fieldName);
                if (Equals(v, value) || (v != null && value != null && !(v is DBNull) && FilterCriteria.Cmp(v, value) == 0)) return h;
            }
            return GridControl.InvalidRowHandle;
        }

        /// <summary>Adds a row to the data source (IBindingList.AddNew), focuses it and raises InitNewRow.</summary>
        public void AddNewRow()
        {
            if (!(list is IBindingList bl) || !bl.AllowNew) return;
            addingRow = true;
            object item;
            try { item = bl.AddNew(); } finally { addingRow = false; }
            RefreshData();
            int h = rows.FindIndex(s => ReferenceEquals(list[s], item));
            if (h < 0 && item is DataRowView drv) h = rows.FindIndex(s => list[s] is DataRowView o && o.Row == drv.Row);
            if (h >= 0) { SetFocus(h); InitNewRow?.Invoke(this, new InitNewRowEventArgs(h)); }
            (item as IEditableObject)?.EndEdit(); // the new row is committed after InitNewRow has filled it
            RefreshData();
        }

        public void DeleteRow(int rowHandle)
        {
            if (!IsValidRowHandle(rowHandle) || list == null) return;
            object item = list[rows[rowHandle]];
            if (item is DataRowView drv) drv.Row.Delete(); else list.RemoveAt(rows[rowHandle]);
            RefreshData();
            RowDeleted?.Invoke(this, new RowDeletedEventArgs(rowHandle, item));
        }
        public void DeleteSelectedRows()
        {
            foreach (int h in GetSelectedRows().OrderByDescending(h => h)) DeleteRow(h);
            selected.Clear();
        }
        /// <summary>
        /// This stub always returns true and raises no ValidateRow, unlike DevExpress, which
        /// validates the focused row and returns false when it is not valid.
        /// </summary>
        public bool UpdateCurrentRow() { GridControl?.Table.EndEdit(); (GetRow(focused) as IEditableObject)?.EndEdit(); return true; }

        // ---- focus ----
        public GridColumn FocusedColumn { get; set; }
        public int FocusedRowHandle { get => focused; set => SetFocus(IsValidRowHandle(value) ? value : (rows.Count == 0 ? GridControl.InvalidRowHandle : focused)); }
        /// <summary>
        /// In this stub the value is only stored and setting it does not scroll, unlike DevExpress,
        /// where setting TopRowIndex scrolls the view to that row.
        /// </summary>
        public int TopRowIndex { get; set; }
        public void MoveNext() { if (focused + 1 < rows.Count) SetFocus(focused + 1); }
        public void MakeRowVisible(int rowHandle) { if (IsShown && IsValidRowHandle(rowHandle)) GridControl.Table.FirstDisplayedScrollingRowIndex = rowHandle; }
        public void MakeRowVisible(int rowHandle, bool invalidate) => MakeRowVisible(rowHandle);

        private bool IsShown => GridControl != null && GridControl.MainView == this;

        private void SetFocus(int handle)
        {
            if (handle < 0 && handle != GridControl.InvalidRowHandle && !IsValidRowHandle(handle)) handle = GridControl.InvalidRowHandle;
            if (handle == focused) return;
            int prev = focused;
            focused = handle;
            if (IsShown && IsValidRowHandle(handle) && !syncing)
            {
                syncing = true;
                try
                {
                    var t = GridControl.Table;
                    int col = t.CurrentCell?.ColumnIndex ?? 0;
                    if (t.ColumnCount > 0 && handle < t.RowCount) t.CurrentCell = t.Rows[handle].Cells[Math.Max(0, Math.Min(col, t.ColumnCount - 1))];
                }
                catch (Exception) { } // the hosted table only mirrors the view
                finally { syncing = false; }
            }
            FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, handle));
        }

        // ---- selection ----
        public int[] GetSelectedRows()
        {
            if (!MultiSelect) return IsValidRowHandle(focused) ? new[] { focused } : new int[0];
            var r = new List<int>();
            for (int h = 0; h < rows.Count; h++) if (selected.Contains(rows[h])) r.Add(h);
            return r.ToArray();
        }
        public int SelectedRowsCount => GetSelectedRows().Length;
        public bool IsRowSelected(int rowHandle) => MultiSelect ? IsValidRowHandle(rowHandle) && selected.Contains(rows[rowHandle]) : rowHandle == focused;
        public void SelectRow(int rowHandle) { if (IsValidRowHandle(rowHandle) && selected.Add(rows[rowHandle])) SelectionDone(CollectionChangeAction.Add, rowHandle); }
        public void UnselectRow(int rowHandle) { if (IsValidRowHandle(rowHandle) && selected.Remove(rows[rowHandle])) SelectionDone(CollectionChangeAction.Remove, rowHandle); }
        public void SelectAll() { foreach (var s in rows) selected.Add(s); SelectionDone(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle); }
        public void ClearSelection() { selected.Clear(); SelectionDone(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle); }
        private int selLock;
        // In CheckBoxRowSelect mode a click outside the check boxes leaves the selection as it is.
        internal bool CheckBoxRows => this is Grid.GridView gv && gv.OptionsSelection.MultiSelectMode == Grid.GridMultiSelectMode.CheckBoxRowSelect;
        public void BeginSelection() => selLock++;
        public void EndSelection() { if (selLock > 0) selLock--; if (selLock == 0) SelectionDone(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle); }

        private void SelectionDone(CollectionChangeAction action, int handle)
        {
            if (selLock > 0) return;
            // CheckBoxRowSelect: the row selected or unselected (all rows after a batch) writes its CheckBoxSelectorField.
            var field = CheckBoxRows ? ((Grid.GridView)this).OptionsSelection.CheckBoxSelectorField : "";
            for (int h = 0; field != "" && h < rows.Count; h++) if ((handle < 0 || h == handle) && !Equals(GetRowCellValue(h, field), selected.Contains(rows[h]))) SetRowCellValue(h, field, selected.Contains(rows[h]));
            if (IsShown && !syncing)
            {
                syncing = true;
                try { var t = GridControl.Table; for (int h = 0; h < t.RowCount && h < rows.Count; h++) t.Rows[h].Selected = selected.Contains(rows[h]); }
                catch (Exception) { }
                finally { syncing = false; }
            }
            SelectionChanged?.Invoke(this, new SelectionChangedEventArgs(action, handle));
        }

        // ---- filter and sort ----
        /// <summary>The view's filter as a criteria string ([Field] = 'x', Like, Contains(...), And/Or ...).</summary>
        public string ActiveFilterString
        {
            get => activeFilter;
            set
            {
                activeFilter = value ?? "";
                filter = FilterCriteria.Parse(activeFilter);
                RefreshData();
                ColumnFilterChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        public void ClearColumnsFilter() => ActiveFilterString = "";
        /// <summary>The find panel's text: rows whose visible cells' text contains it (case-insensitive) stay shown.</summary>
        public string FindFilterText { get; private set; } = "";
        public void ApplyFindFilter(string text) { FindFilterText = text ?? ""; RefreshData(); }

        public GridColumnReadOnlyCollection SortedColumns => new GridColumnReadOnlyCollection(Columns.Where(c => c.SortOrder != ColumnSortOrder.None).OrderBy(c => c.SortIndex).ToList());
        public GridColumnReadOnlyCollection GroupedColumns => new GridColumnReadOnlyCollection(new List<GridColumn>());
        public GridColumnReadOnlyCollection VisibleColumns => new GridColumnReadOnlyCollection(Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToList());

        // ---- the hosted table ----
        internal void SyncTable()
        {
            if (!IsShown || updateLock > 0 || addingRow) return;
            var t = GridControl.Table;
            var vis = VisibleColumns;
            string shape = string.Join("|", vis.Select(c => c.FieldName + ":" + c.GetCaption() + ":" + c.Width));
            syncing = true;
            try
            {
                if (shape != tableShape)
                {
                    tableShape = shape;
                    t.RowCount = 0;
                    t.Columns.Clear();
                    foreach (var c in vis)
                        t.Columns.Add(new DataGridViewTextBoxColumn { Name = c.FieldName, HeaderText = c.GetCaption(), Width = Math.Max(c.Width, 5), SortMode = DataGridViewColumnSortMode.Programmatic, Tag = c });
                }
                t.ReadOnly = !Editable;
                t.MultiSelect = MultiSelect;
                t.AllowUserToAddRows = AllowsNewRows && list is IBindingList bl && bl.AllowNew;
                if (t.ColumnCount > 0) t.RowCount = rows.Count + (t.AllowUserToAddRows ? 1 : 0);
                foreach (DataGridViewColumn dc in t.Columns)
                {
                    var c = (GridColumn)dc.Tag;
                    dc.HeaderCell.SortGlyphDirection = c.SortOrder == ColumnSortOrder.Ascending ? SortOrder.Ascending : c.SortOrder == ColumnSortOrder.Descending ? SortOrder.Descending : SortOrder.None;
                }
                if (IsValidRowHandle(focused) && t.ColumnCount > 0 && focused < t.RowCount) t.CurrentCell = t.Rows[focused].Cells[0];
                for (int h = 0; h < t.RowCount && h < rows.Count; h++) t.Rows[h].Selected = MultiSelect ? selected.Contains(rows[h]) : h == focused;
                t.Invalidate();
            }
            catch (Exception) { } // the hosted table only mirrors the view
            finally { syncing = false; }
        }

        internal virtual bool AllowsNewRows => false;

        internal static void Wire(GridControl g)
        {
            var t = g.Table;
            ColumnView V() => g.MainView as ColumnView;
            GridColumn Col(int i) => i >= 0 && i < t.ColumnCount ? t.Columns[i].Tag as GridColumn : null;
            t.CellValueNeeded += (s, e) => { var v = V(); if (v != null && v.IsValidRowHandle(e.RowIndex)) e.Value = v.GetRowCellDisplayText(e.RowIndex, Col(e.ColumnIndex)); };
            t.CellValuePushed += (s, e) =>
            {
                var v = V(); var c = Col(e.ColumnIndex);
                if (v == null || c == null || !v.IsValidRowHandle(e.RowIndex)) return;
                v.CellValueChanging?.Invoke(v, new CellValueChangedEventArgs(e.RowIndex, c, e.Value));
                v.SetRowCellValue(e.RowIndex, c, e.Value);
                v.dirtyRow = e.RowIndex;
            };
            t.CellBeginEdit += (s, e) =>
            {
                var v = V(); var c = Col(e.ColumnIndex);
                if (v == null || c == null) return;
                v.FocusedColumn = c;
                if (!v.Editable || !c.OptionsColumn.AllowEdit || c.OptionsColumn.ReadOnly || (c.ColumnEdit?.ReadOnly ?? false)) { e.Cancel = true; return; }
                var ce = new CancelEventArgs();
                v.ShowingEditor?.Invoke(v, ce);
                if (ce.Cancel) { e.Cancel = true; return; }
                if (v is GridView gv && gv.EditorFor(e.RowIndex, c)?.ReadOnly == true) e.Cancel = true;
            };
            t.CellEndEdit += (s, e) => V()?.HiddenEditor?.Invoke(V(), EventArgs.Empty);
            t.EditingControlShowing += (s, e) => V()?.ShownEditor?.Invoke(V(), EventArgs.Empty);
            t.CurrentCellChanged += (s, e) =>
            {
                var v = V();
                if (v == null || v.syncing || t.CurrentCell == null) return;
                var c = Col(t.CurrentCell.ColumnIndex);
                if (c != v.FocusedColumn) { var old = v.FocusedColumn; v.FocusedColumn = c; v.FocusedColumnChanged?.Invoke(v, new FocusedColumnChangedEventArgs(old, c)); }
                if (v.IsValidRowHandle(t.CurrentCell.RowIndex)) { v.syncing = true; try { v.SetFocus(t.CurrentCell.RowIndex); } finally { v.syncing = false; } }
            };
            t.SelectionChanged += (s, e) =>
            {
                var v = V();
                if (v == null || v.syncing || !v.MultiSelect || v.CheckBoxRows) return;
                v.selected.Clear();
                foreach (DataGridViewRow r in t.SelectedRows) if (v.IsValidRowHandle(r.Index)) v.selected.Add(v.rows[r.Index]);
                v.SelectionChanged?.Invoke(v, new SelectionChangedEventArgs(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle));
            };
            t.NewRowNeeded += (s, e) => { var v = V(); if (v != null && v.list is IBindingList bl && bl.AllowNew) { v.addingRow = true; try { v.AddNewRowInTable(bl); } finally { v.addingRow = false; } } };
            t.RowValidating += (s, e) =>
            {
                var v = V();
                if (v == null || v.dirtyRow != e.RowIndex || !v.IsValidRowHandle(e.RowIndex)) return;
                var ve = new ValidateRowEventArgs(e.RowIndex, v.GetRow(e.RowIndex));
                v.ValidateRow?.Invoke(v, ve);
                if (!ve.Valid) { e.Cancel = true; t.Rows[e.RowIndex].ErrorText = ve.ErrorText; }
                else { v.dirtyRow = -1; t.Rows[e.RowIndex].ErrorText = ""; (v.GetRow(e.RowIndex) as IEditableObject)?.EndEdit(); }
            };
            t.CellFormatting += (s, e) => { if (V() is GridView gv && e.RowIndex >= 0) gv.StyleCell(e, Col(e.ColumnIndex)); };
            t.ColumnHeaderMouseClick += (s, e) =>
            {
                var v = V(); var c = Col(e.ColumnIndex);
                if (v == null || c == null || e.Button != MouseButtons.Left || !c.OptionsColumn.AllowSort) return;
                var order = c.SortOrder == ColumnSortOrder.Ascending ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending;
                v.BeginUpdate();
                // A header click here replaces all sorting with this one column. DevExpress
                // instead adds the column to the existing sort on Shift+click and clears it on
                // Ctrl+click.
                foreach (var o in v.Columns) if (o != c) o.SortOrder = ColumnSortOrder.None;
                c.SortIndex = 0; c.SortOrder = order;
                v.EndUpdate();
                v.EndSorting?.Invoke(v, EventArgs.Empty);
            };
            t.CellMouseClick += (s, e) => { if (V() is GridView gv && e.RowIndex >= 0) gv.RaiseRowClick(e); };
            t.MouseUp += (s, e) => { if (V() is GridView gv && e.Button == MouseButtons.Right) gv.ShowPopupMenu(e.Location); };
            t.GotFocus += (s, e) => V()?.RaiseGotFocus();
            t.LostFocus += (s, e) => V()?.RaiseLostFocus();
            t.MouseClick += (s, e) => V()?.RaiseClick(new DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta));
            t.MouseDoubleClick += (s, e) => V()?.RaiseDoubleClick(new DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta));
            t.KeyDown += (s, e) =>
            {
                V()?.RaiseKeyDown(e);
                if (!e.Handled && e.KeyData == (Keys.Control | Keys.C) && V() is GridView gv) { gv.CopyToClipboard(); e.Handled = true; }
            };
            t.KeyUp += (s, e) => V()?.RaiseKeyUp(e);
            t.KeyPress += (s, e) => V()?.RaiseKeyPress(e);
            t.MouseDown += (s, e) => V()?.RaiseMouseDown(e);
            t.MouseUp += (s, e) => V()?.RaiseMouseUp(e);
            t.MouseMove += (s, e) => V()?.RaiseMouseMove(e);
        }

        private void AddNewRowInTable(IBindingList bl)
        {
            object item = bl.AddNew();
            var idx = new List<int>(rows) { list.IndexOf(item) >= 0 ? list.IndexOf(item) : list.Count - 1 };
            rows = idx;
            focused = rows.Count - 1;
            InitNewRow?.Invoke(this, new InitNewRowEventArgs(focused));
            (item as IEditableObject)?.EndEdit();
        }

        // ---- hit test ----
        public GridHitInfo CalcHitInfo(Point pt)
        {
            var hi = new GridHitInfo { HitPoint = pt, RowHandle = GridControl.InvalidRowHandle };
            if (!IsShown) return hi;
            var t = GridControl.Table;
            var ht = t.HitTest(pt.X, pt.Y);
            hi.Column = ht.ColumnIndex >= 0 && ht.ColumnIndex < t.ColumnCount ? t.Columns[ht.ColumnIndex].Tag as GridColumn : null;
            if (ht.Type == DataGridViewHitTestType.Cell && IsValidRowHandle(ht.RowIndex)) { hi.RowHandle = ht.RowIndex; hi.HitTest = GridHitTest.RowCell; }
            else if (ht.Type == DataGridViewHitTestType.RowHeader && IsValidRowHandle(ht.RowIndex)) { hi.RowHandle = ht.RowIndex; hi.HitTest = GridHitTest.RowIndicator; }
            else if (ht.Type == DataGridViewHitTestType.ColumnHeader) hi.HitTest = GridHitTest.Column;
            else if (ht.Type == DataGridViewHitTestType.None && pt.Y < t.ColumnHeadersHeight) hi.HitTest = GridHitTest.ColumnPanel;
            else hi.HitTest = GridHitTest.EmptyRow;
            return hi;
        }
        public GridHitInfo CalcHitInfo(int x, int y) => CalcHitInfo(new Point(x, y));

        // ---- layout (the stand-in's own XML) ----
        public void SaveLayoutToStream(Stream stream) => SaveLayoutToStream(stream, null);
        /// <summary>
        /// The options argument is ignored, and the XML written here is this stub's own format
        /// rather than the library's layout serialization. ApplyLayout rejects any document whose
        /// root is not GridViewLayout, so layouts saved by DevExpress cannot be restored here.
        /// </summary>
        public void SaveLayoutToStream(Stream stream, OptionsLayoutBase options) => LayoutXml().Save(stream);
        public void SaveLayoutToXml(string xmlFile) => SaveLayoutToXml(xmlFile, null);
        public void SaveLayoutToXml(string xmlFile, OptionsLayoutBase options) => LayoutXml().Save(xmlFile);
        public void RestoreLayoutFromStream(Stream stream) => RestoreLayoutFromStream(stream, null);
        public void RestoreLayoutFromStream(Stream stream, OptionsLayoutBase options) => ApplyLayout(XDocument.Load(stream));
        public void RestoreLayoutFromXml(string xmlFile) => RestoreLayoutFromXml(xmlFile, null);
        public void RestoreLayoutFromXml(string xmlFile, OptionsLayoutBase options) => ApplyLayout(XDocument.Load(xmlFile));

        internal virtual XElement ViewOptionsXml() => new XElement("Options");
        internal virtual void ApplyViewOptionsXml(XElement e) { }

        private XDocument LayoutXml()
        {
            var root = new XElement("GridViewLayout", new XAttribute("Name", Name ?? ""), new XElement("Filter", activeFilter), ViewOptionsXml());
            foreach (var c in Columns)
                root.Add(new XElement("Column",
                    new XAttribute("FieldName", c.FieldName), new XAttribute("Name", c.Name ?? ""), new XAttribute("Caption", c.Caption),
                    new XAttribute("Visible", c.Visible), new XAttribute("VisibleIndex", c.VisibleIndex), new XAttribute("Width", c.Width),
                    new XAttribute("SortOrder", c.SortOrder), new XAttribute("SortIndex", c.SortIndex), new XAttribute("Fixed", c.Fixed),
                    new XAttribute("UnboundType", c.UnboundType), new XAttribute("UnboundExpression", c.UnboundExpression ?? ""),
                    new XAttribute("FormatType", c.DisplayFormat.FormatType), new XAttribute("FormatString", c.DisplayFormat.FormatString ?? ""),
                    new XAttribute("AllowEdit", c.OptionsColumn.AllowEdit), new XAttribute("FilterMode", c.FilterMode),
                    c.Tag is string tag ? new XElement("Tag", tag) : null,
                    c.SummaryItem.SummaryType != SummaryItemType.None ? new XElement("Summary", new XAttribute("Type", c.SummaryItem.SummaryType), new XAttribute("Format", c.SummaryItem.DisplayFormat ?? ""), c.SummaryItem.Tag is string st ? new XAttribute("Tag", st) : null) : null));
            return new XDocument(root);
        }

        private void ApplyLayout(XDocument doc)
        {
            var root = doc.Root;
            if (root == null || root.Name != "GridViewLayout") throw new InvalidDataException("Not a grid layout.");
            T Enum<T>(XElement e, string n) where T : struct => System.Enum.TryParse<T>((string)e.Attribute(n), out var v) ? v : default(T);
            BeginUpdate();
            try
            {
                ApplyViewOptionsXml(root.Element("Options"));
                foreach (var e in root.Elements("Column"))
                {
                    string field = (string)e.Attribute("FieldName");
                    var c = Columns.ColumnByFieldName(field);
                    if (c == null) { c = new GridColumn { FieldName = field }; Columns.Add(c); }
                    c.Name = (string)e.Attribute("Name") ?? c.Name;
                    c.Caption = (string)e.Attribute("Caption") ?? c.Caption;
                    c.Width = (int?)e.Attribute("Width") ?? c.Width;
                    c.UnboundType = Enum<UnboundColumnType>(e, "UnboundType");
                    c.UnboundExpression = (string)e.Attribute("UnboundExpression") ?? "";
                    c.Fixed = Enum<FixedStyle>(e, "Fixed");
                    c.FilterMode = Enum<ColumnFilterMode>(e, "FilterMode");
                    c.DisplayFormat.FormatType = Enum<FormatType>(e, "FormatType");
                    c.DisplayFormat.FormatString = (string)e.Attribute("FormatString") ?? "";
                    c.OptionsColumn.AllowEdit = (bool?)e.Attribute("AllowEdit") ?? true;
                    if (e.Element("Tag") != null) c.Tag = (string)e.Element("Tag");
                    var sum = e.Element("Summary");
                    if (sum != null) { c.SummaryItem.SetSummary(Enum<SummaryItemType>(sum, "Type"), (string)sum.Attribute("Format")); if (sum.Attribute("Tag") != null) c.SummaryItem.Tag = (string)sum.Attribute("Tag"); }
                    c.SortIndex = (int?)e.Attribute("SortIndex") ?? -1;
                    c.SortOrder = Enum<ColumnSortOrder>(e, "SortOrder");
                }
                var saved = root.Elements("Column").Select(e => (c: Columns.ColumnByFieldName((string)e.Attribute("FieldName")), vis: (bool?)e.Attribute("Visible") ?? false, idx: (int?)e.Attribute("VisibleIndex") ?? -1)).ToList();
                foreach (var s in saved) s.c.SetVisibleIndexRaw(-1);
                foreach (var s in saved.Where(s => s.vis).OrderBy(s => s.idx)) { s.c.Visible = true; }
                Columns.Renumber(null);
                activeFilter = (string)root.Element("Filter") ?? "";
                filter = FilterCriteria.Parse(activeFilter);
            }
            finally { tableShape = null; EndUpdate(); }
            ColumnFilterChanged?.Invoke(this, EventArgs.Empty);
        }

        // ---- export of the rows shown ----
        internal (string[] head, List<object[]> values, List<string[]> texts) Snapshot()
        {
            var vis = VisibleColumns;
            var values = new List<object[]>(); var texts = new List<string[]>();
            for (int h = 0; h < rows.Count; h++)
            {
                values.Add(vis.Select(c => GetRowCellValue(h, c)).ToArray());
                texts.Add(vis.Select(c => GetRowCellDisplayText(h, c)).ToArray());
            }
            return (vis.Select(c => c.GetCaption()).ToArray(), values, texts);
        }
        public void ExportToXlsx(string filePath) => ExportToXlsx(filePath, null);
        public void ExportToXlsx(string filePath, XlsxExportOptions options) { using (var f = File.Create(filePath)) ExportToXlsx(f, options); }
        public void ExportToXlsx(Stream stream) => ExportToXlsx(stream, null);
        public void ExportToXlsx(Stream stream, XlsxExportOptions options) { var s = Snapshot(); TableExport.Excel(stream, true, s.head, s.values, s.texts, options?.TextExportMode == TextExportMode.Text, Name); }
        public void ExportToXls(string filePath) => ExportToXls(filePath, null);
        public void ExportToXls(string filePath, XlsExportOptions options) { using (var f = File.Create(filePath)) ExportToXls(f, options); }
        public void ExportToXls(Stream stream, XlsExportOptions options) { var s = Snapshot(); TableExport.Excel(stream, false, s.head, s.values, s.texts, options?.TextExportMode == TextExportMode.Text, Name); }
        public void ExportToCsv(string filePath) => ExportToCsv(filePath, null);
        public void ExportToCsv(string filePath, CsvExportOptions options) { using (var f = File.Create(filePath)) ExportToCsv(f, options); }
        public void ExportToCsv(Stream stream) => ExportToCsv(stream, null);
        public void ExportToCsv(Stream stream, CsvExportOptions options) { var s = Snapshot(); TableExport.Csv(stream, s.head, s.texts, options); }
        public void ExportToHtml(string filePath) { using (var f = File.Create(filePath)) ExportToHtml(f); }
        public void ExportToHtml(Stream stream) { var s = Snapshot(); TableExport.Html(stream, s.head, s.texts, Name); }
        public void ExportToMht(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Mht(f, s.head, s.texts, Name); } }
        public void ExportToRtf(string filePath) { using (var f = File.Create(filePath)) ExportToRtf(f); }
        public void ExportToRtf(Stream stream) { var s = Snapshot(); TableExport.Rtf(stream, s.head, s.texts); }
        public void ExportToText(string filePath) { using (var f = File.Create(filePath)) ExportToText(f); }
        public void ExportToText(Stream stream) { var s = Snapshot(); TableExport.Text(stream, s.head, s.texts); }
        public void ExportToPdf(string filePath) { using (var f = File.Create(filePath)) ExportToPdf(f); }
        public void ExportToPdf(Stream stream) { var s = Snapshot(); TableExport.Pdf(stream, s.head, s.texts, false); }
        public void ExportToDocx(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Docx(f, s.head, s.texts); } }
        public void ShowPrintPreview() { var s = Snapshot(); TableExport.Preview(s.head, s.texts, null); }
        public void ShowRibbonPrintPreview() => ShowPrintPreview();
        /// <summary>
        /// Print only shows the preview here, unlike DevExpress, whose Print sends the view to the
        /// default printer without a preview.
        /// </summary>
        public void Print() => ShowPrintPreview();
    }

    /// <summary>Stand-in: a cell of a view (row handle and column).</summary>
    public partial class GridCell
    {
        public GridCell(int rowHandle, GridColumn column) { RowHandle = rowHandle; Column = column; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
    }

    // ---- event arguments ----
    public partial class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(int rowHandle, GridColumn column, object value) { RowHandle = rowHandle; Column = column; Value = value; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object Value { get; }
        public object OldValue { get; internal set; }
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public partial class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(int prevFocusedRowHandle, int focusedRowHandle) { PrevFocusedRowHandle = prevFocusedRowHandle; FocusedRowHandle = focusedRowHandle; }
        public int PrevFocusedRowHandle { get; }
        public int FocusedRowHandle { get; }
    }
    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

    public partial class FocusedColumnChangedEventArgs : EventArgs
    {
        public FocusedColumnChangedEventArgs(GridColumn prevFocusedColumn, GridColumn focusedColumn) { PrevFocusedColumn = prevFocusedColumn; FocusedColumn = focusedColumn; }
        public GridColumn PrevFocusedColumn { get; }
        public GridColumn FocusedColumn { get; }
    }
    public delegate void FocusedColumnChangedEventHandler(object sender, FocusedColumnChangedEventArgs e);

    public partial class CustomColumnDataEventArgs : EventArgs
    {
        public CustomColumnDataEventArgs(GridColumn column, int listSourceRowIndex, object value, bool isGetAction) { Column = column; ListSourceRowIndex = listSourceRowIndex; Value = value; IsGetData = isGetAction; }
        public GridColumn Column { get; }
        public int ListSourceRowIndex { get; }
        public object Value { get; set; }
        public bool IsGetData { get; }
        public object Row { get; internal set; }
    }
    public delegate void CustomColumnDataEventHandler(object sender, CustomColumnDataEventArgs e);

    public partial class CustomColumnDisplayTextEventArgs : EventArgs
    {
        public CustomColumnDisplayTextEventArgs(GridColumn column, int listSourceRowIndex, object value, string displayText) { Column = column; ListSourceRowIndex = listSourceRowIndex; Value = value; DisplayText = displayText; }
        public GridColumn Column { get; }
        public int ListSourceRowIndex { get; }
        public object Value { get; }
        public string DisplayText { get; set; }
    }
    public delegate void CustomColumnDisplayTextEventHandler(object sender, CustomColumnDisplayTextEventArgs e);

    public partial class ValidateRowEventArgs : EventArgs
    {
        public ValidateRowEventArgs(int rowHandle, object row) { RowHandle = rowHandle; Row = row; }
        public int RowHandle { get; }
        public object Row { get; }
        public bool Valid { get; set; } = true;
        public string ErrorText { get; set; } = "";
    }
    public delegate void ValidateRowEventHandler(object sender, ValidateRowEventArgs e);

    public partial class RowCellCustomDrawEventArgs : EventArgs
    {
        public RowCellCustomDrawEventArgs(int rowHandle, GridColumn column, object cellValue, string displayText) { RowHandle = rowHandle; Column = column; CellValue = cellValue; DisplayText = displayText; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object CellValue { get; set; }
        public string DisplayText { get; set; }
        public GridCellInfo Cell { get; } = new GridCellInfo();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public Rectangle Bounds { get; internal set; }
        public bool Handled { get; set; }
    }
    public delegate void RowCellCustomDrawEventHandler(object sender, RowCellCustomDrawEventArgs e);
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, EmptyRow, Row, RowCell, RowIndicator, Column, ColumnPanel, FilterPanel, Footer, GroupPanel }

    /// <summary>Stand-in: what lies under a point of the grid.</summary>
    public partial class GridHitInfo
    {
        public Point HitPoint { get; internal set; }
        public GridHitTest HitTest { get; internal set; }
        public int RowHandle { get; internal set; } = GridControl.InvalidRowHandle;
        public GridColumn Column { get; internal set; }
        public bool InRow => HitTest == GridHitTest.RowCell || HitTest == GridHitTest.RowIndicator || HitTest == GridHitTest.Row;
        public bool InRowCell => HitTest == GridHitTest.RowCell;
        public bool InDataRow => InRow && RowHandle >= 0;
        public bool InColumn => HitTest == GridHitTest.Column;
        public bool InColumnPanel => HitTest == GridHitTest.Column || HitTest == GridHitTest.ColumnPanel;
        public bool InFilterPanel => HitTest == GridHitTest.FilterPanel;
    }

    /// <summary>Stand-in: a drawn cell's information (error icon settings are cosmetic).</summary>
    public partial class GridCellInfo
    {
        public GridCellInfoViewInfo ViewInfo { get; } = new GridCellInfoViewInfo();
        public Rectangle Bounds { get; internal set; }
    }
    public partial class GridCellInfoViewInfo
    {
        public Image ErrorIcon { get; set; }
        public string ErrorIconText { get; set; } = "";
        public bool ShowErrorIcon { get; set; }
    }
}
