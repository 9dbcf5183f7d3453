// Stand-in for Infragistics.Win.UltraWinGrid (UltraGrid, UltraCombo): UltraGrid over a hosted DataGridView. DataSource/DataMember
// (DataTable, DataSet + member, DataView, DataViewManager, BindingSource, lists) resolve to one list; its rows are the grid's
// rows, with cells read and written through the list's fields, the active row kept as the list's current position, selection,
// sorting by column, and the events the code handles (InitializeLayout, InitializeRow, AfterRowActivate, DoubleClickRow,
// Before/AfterRowsDeleted, MouseEnterElement). UltraCombo is a ComboBox with the same display layout settings.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public partial class InitializeLayoutEventArgs : EventArgs
    {
        public InitializeLayoutEventArgs(UltraGridLayout layout) { Layout = layout; }
        public UltraGridLayout Layout { get; }
    }

    public partial class InitializeRowEventArgs : EventArgs
    {
        public InitializeRowEventArgs(UltraGridRow row, bool reInitialize) { Row = row; ReInitialize = reInitialize; }
        public UltraGridRow Row { get; }
        public bool ReInitialize { get; }
    }

    public partial class DoubleClickRowEventArgs : EventArgs
    {
        public DoubleClickRowEventArgs(UltraGridRow row) { Row = row; }
        public UltraGridRow Row { get; }
    }

    public partial class BeforeRowsDeletedEventArgs : CancelEventArgs
    {
        public BeforeRowsDeletedEventArgs(UltraGridRow[] rows) { Rows = rows; }
        public UltraGridRow[] Rows { get; }
        /// <summary>
        /// This stub never shows a confirmation prompt, whatever DisplayPromptMsg holds, whereas
        /// Infragistics UltraGrid asks the user to confirm the deletion when it is true.
        /// </summary>
        public bool DisplayPromptMsg { get; set; } = true;
    }

    public partial class UltraGridCell
    {
        private readonly UltraGridRow row;
        internal UltraGridCell(UltraGridRow row, UltraGridColumn column) { this.row = row; Column = column; }

        public UltraGridRow Row => row;
        public UltraGridColumn Column { get; }
        /// <summary>
        /// A cell's Appearance is stored but never drawn here, because cell formatting reads only
        /// the row's Appearance; Infragistics draws a cell with its own appearance.
        /// </summary>
        public Appearance Appearance { get; set; } = new Appearance();
        public Activation Activation { get; set; }

        /// <summary>The field of the row's list object; setting it writes to the data source.</summary>
        public object Value
        {
            get => Column.Property != null && row.ListObject != null ? Column.Property.GetValue(row.ListObject) : null;
            set
            {
                // Unbound columns hold no values here: reading one gives null and writing throws,
                // whereas Infragistics keeps the values of unbound columns in the grid itself.
                if (Column.Property == null || row.ListObject == null) throw new InvalidOperationException("Column " + Column.Key + " is not bound");
                Column.Property.SetValue(row.ListObject, value);
            }
        }

        public string Text => Convert.ToString(Value);
        /// <summary>
        /// Here a cell counts as selected only when it is the active cell, whereas in Infragistics
        /// a cell is selected when it is among the grid's selected cells, apart from being active.
        /// </summary>
        public bool Selected => row.Grid?.ActiveCell == this;
        public bool IsInEditMode => row.Grid != null && row.Grid.ActiveCell == this && row.Grid.View.IsCurrentCellInEditMode;
        public bool CanEnterEditMode =>
            Activation == Activation.AllowEdit && Column.CellActivation == Activation.AllowEdit && row.Grid != null
            && row.Grid.DisplayLayout.Override.AllowUpdate != DefaultableBoolean.False && Column.Property != null && !Column.Property.IsReadOnly;

        /// <summary>The column's editor (a text editor by default), attached to the text box the cell is being edited in.</summary>
        public EmbeddableEditorBase EditorResolved
        {
            get
            {
                var editor = Column.Editor ?? (defaultEditor = defaultEditor ?? new EditorWithText());
                editor.EditBox = IsInEditMode ? row.Grid.View.EditingControl as TextBoxBase : null;
                return editor;
            }
        }
        private EmbeddableEditorBase defaultEditor;
    }

    public partial class CellsCollection : IEnumerable<UltraGridCell>
    {
        private readonly UltraGridRow row;
        private readonly Dictionary<UltraGridColumn, UltraGridCell> cells = new Dictionary<UltraGridColumn, UltraGridCell>();
        internal CellsCollection(UltraGridRow row) { this.row = row; }

        public int Count => row.Band.Columns.Count;
        public UltraGridCell this[UltraGridColumn column] =>
            cells.TryGetValue(column, out var c) ? c : cells[column] = new UltraGridCell(row, column);
        public UltraGridCell this[string key] => this[row.Band.Columns[key]];
        public UltraGridCell this[int index] => this[row.Band.Columns[index]];
        public bool Exists(string key) => row.Band.Columns.Exists(key);

        public IEnumerator<UltraGridCell> GetEnumerator() => row.Band.Columns.Select(c => this[c]).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A row of the grid: one object of the bound list.</summary>
    public partial class UltraGridRow
    {
        private bool selected, hidden;
        private int height;
        internal readonly UltraGrid Grid;

        internal UltraGridRow(UltraGrid grid, UltraGridBand band, object listObject)
        {
            Grid = grid;
            Band = band;
            ListObject = listObject;
            Cells = new CellsCollection(this);
        }

        public object ListObject { get; }
        public UltraGridBand Band { get; }
        public int Index { get; internal set; }
        public CellsCollection Cells { get; }
        public Appearance Appearance { get; set; } = new Appearance();
        public bool IsActiveRow => Grid.ActiveRow == this;

        public bool Selected
        {
            get => selected;
            set { selected = value; Grid.ShowRow(this); }
        }

        public bool Hidden
        {
            get => hidden;
            set { hidden = value; Grid.ShowRow(this); }
        }

        public int Height
        {
            get => height > 0 ? height : Grid.DisplayLayout.Override.DefaultRowHeight;
            set { height = value; Grid.ShowRow(this); }
        }

        public void Activate() => Grid.ActiveRow = this;
    }

    public partial class RowsCollection : IEnumerable<UltraGridRow>
    {
        private readonly UltraGrid grid;
        internal RowsCollection(UltraGrid grid) { this.grid = grid; }

        public int Count => grid.RowList.Count;
        public UltraGridRow this[int index] => grid.RowList[index];
        public IEnumerator<UltraGridRow> GetEnumerator() => grid.RowList.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class SelectedRowsCollection : IEnumerable<UltraGridRow>
    {
        private readonly UltraGrid grid;
        internal SelectedRowsCollection(UltraGrid grid) { this.grid = grid; }
        private List<UltraGridRow> Items => grid.RowList.Where(r => r.Selected).ToList();
        public int Count => Items.Count;
        public UltraGridRow this[int index] => Items[index];
        public IEnumerator<UltraGridRow> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class Selected
    {
        internal Selected(UltraGrid grid) { Rows = new SelectedRowsCollection(grid); }
        public SelectedRowsCollection Rows { get; }
    }

    internal sealed partial class SameObject : IEqualityComparer<object>
    {
        public new bool Equals(object x, object y) => ReferenceEquals(x, y);
        public int GetHashCode(object o) => RuntimeHelpers.GetHashCode(o);
    }

    /// <summary>The grid: a control hosting a DataGridView bound to the grid's list.</summary>
    public partial class UltraGrid : Control, ISupportInitialize
    {
        internal readonly DataGridView View = new DataGridView();
        private readonly BindingSource binding = new BindingSource();
        private object dataSource;
        private DataView ownedView;
        private string dataMember = "";
        private bool initializing, bound, rowsDirty = true, applying;
        private List<UltraGridRow> rows = new List<UltraGridRow>();
        private Dictionary<object, UltraGridRow> rowCache = new Dictionary<object, UltraGridRow>(new SameObject());
        private readonly HashSet<UltraGridRow> initializingRows = new HashSet<UltraGridRow>();

        public UltraGrid()
        {
            DisplayLayout = new UltraGridLayout(this);
            Rows = new RowsCollection(this);
            Selected = new Selected(this);
            View.Dock = DockStyle.Fill;
            View.AutoGenerateColumns = false;
            View.AllowUserToAddRows = false;
            View.RowHeadersVisible = true;
            View.DataSource = binding;
            Controls.Add(View);

            binding.ListChanged += OnListChanged;
            binding.PositionChanged += (s, e) => RaiseAfterRowActivate();
            View.CellDoubleClick += (s, e) => { var r = RowAt(e.RowIndex); if (r != null) DoubleClickRow?.Invoke(this, new DoubleClickRowEventArgs(r)); };
            View.CellMouseEnter += (s, e) => MouseEnterElement?.Invoke(this, new UIElementEventArgs(ElementAt(e.RowIndex, e.ColumnIndex)));
            View.SelectionChanged += (s, e) => ReadSelection();
            View.UserDeletingRow += (s, e) =>
            {
                var r = RowAt(e.Row.Index);
                // The hosted view raises this once for each row it deletes, so with several rows
                // selected this event comes once per row, each time with one row; Infragistics
                // raises BeforeRowsDeleted once, with every row being deleted.
                var args = new BeforeRowsDeletedEventArgs(r == null ? new UltraGridRow[0] : new[] { r });
                BeforeRowsDeleted?.Invoke(this, args);
                e.Cancel = args.Cancel;
            };
            View.UserDeletedRow += (s, e) => AfterRowsDeleted?.Invoke(this, EventArgs.Empty);
            View.CellFormatting += OnCellFormatting;
            // Data errors of the hosted view are dropped silently here, whereas Infragistics
            // UltraGrid reports them through its Error event and, by default, a message box.
            View.DataError += (s, e) => e.ThrowException = false;
            // The hosted view's mouse and key events are the grid's.
            View.MouseMove += (s, e) => OnMouseMove(e);
            View.MouseLeave += (s, e) => OnMouseLeave(e);
            View.MouseEnter += (s, e) => OnMouseEnter(e);
            View.MouseDown += (s, e) => OnMouseDown(e);
            View.MouseUp += (s, e) => OnMouseUp(e);
            View.Click += (s, e) => OnClick(e);
            View.DoubleClick += (s, e) => OnDoubleClick(e);
            View.KeyDown += (s, e) => OnKeyDown(e);
            View.KeyUp += (s, e) => OnKeyUp(e);
            View.KeyPress += (s, e) => OnKeyPress(e);
            ApplySettings();
        }

        public UltraGridLayout DisplayLayout { get; }
        public RowsCollection Rows { get; }
        public Selected Selected { get; }

        public event EventHandler<InitializeLayoutEventArgs> InitializeLayout;
        public event EventHandler<InitializeRowEventArgs> InitializeRow;
        public event EventHandler AfterRowActivate;
        public event EventHandler<DoubleClickRowEventArgs> DoubleClickRow;
        public event EventHandler<BeforeRowsDeletedEventArgs> BeforeRowsDeleted;
        public event EventHandler AfterRowsDeleted;
        public event EventHandler<UIElementEventArgs> MouseEnterElement;

        [DefaultValue(null)]
        public object DataSource { get => dataSource; set { dataSource = value; Bind(); } }

        [DefaultValue("")]
        public string DataMember { get => dataMember; set { dataMember = value ?? ""; Bind(); } }

        /// <summary>Binds again to DataSource/DataMember (as when either is set).</summary>
        public void DataBind() => Bind();

        public void BeginInit() => initializing = true;
        public void EndInit() { initializing = false; Bind(); }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { binding.Dispose(); ownedView?.Dispose(); }
            base.Dispose(disposing);
        }

        internal void EnsureBound() { if (!bound && !initializing && dataSource != null) Bind(); }

        private void Bind()
        {
            if (initializing) return;
            IList list = null;
            bool createdView = false;
            try { list = ResolveList(dataSource, dataMember, out createdView); } catch (ArgumentException) { }
            bound = true;
            rowCache.Clear();
            rows = new List<UltraGridRow>();
            var view = list as DataView;
            string filter = view?.RowFilter, sort = view?.Sort;
            binding.DataSource = list;
            if (ownedView != null && ownedView != list) ownedView.Dispose();
            ownedView = createdView ? view : null;
            // Keep the view's own filter and sort if binding reset them.
            if (view != null && view.RowFilter != filter) view.RowFilter = filter;
            if (view != null && view.Sort != sort) view.Sort = sort;
            var band = DisplayLayout.BandList.Count > 0 ? DisplayLayout.BandList[0]
                : DisplayLayout.AddBand(new UltraGridBand(list is DataView dv ? dv.Table?.TableName : dataMember, -1));
            if (string.IsNullOrEmpty(band.Key)) band.Key = dataMember;
            SyncColumns(band);
            // Only the first column with a sort indicator sorts the list here, whereas
            // Infragistics sorts by several columns in the band's sorted-column order.
            foreach (var c in band.Columns.Items.Where(c => c.SortIndicator == SortIndicator.Ascending || c.SortIndicator == SortIndicator.Descending).Take(1).ToList())
                ApplySort(c);
            InitializeLayout?.Invoke(this, new InitializeLayoutEventArgs(DisplayLayout));
            rowsDirty = true;
            EnsureRows();
            ApplySettings();
        }

        private static IList ResolveList(object source, string member, out bool createdView)
        {
            createdView = false;
            if (source == null) return null;
            if (source is BindingSource b && string.IsNullOrEmpty(b.DataMember) && !string.IsNullOrEmpty(member) && b.DataSource != null)
                source = b.DataSource;
            if (source is DataSet ds) source = ds.DefaultViewManager;
            if (source is DataViewManager m && m.DataSet != null)
            {
                var table = string.IsNullOrEmpty(member) ? (m.DataSet.Tables.Count > 0 ? m.DataSet.Tables[0] : null)
                    : m.DataSet.Tables.Contains(member) ? m.DataSet.Tables[member] : null;
                if (table == null) return null;
                // A data set's tables show through its view manager's settings for them (filter, sort).
                var view = new DataView(table);
                var settings = m.DataViewSettings[table];
                if (!string.IsNullOrEmpty(settings.RowFilter)) view.RowFilter = settings.RowFilter;
                if (!string.IsNullOrEmpty(settings.Sort)) view.Sort = settings.Sort;
                view.RowStateFilter = settings.RowStateFilter;
                createdView = true;
                return view;
            }
            return ListBindingHelper.GetList(source, member) as IList;
        }

        /// <summary>Makes band 0's columns follow the bound list's fields (existing columns are kept by key with their settings).</summary>
        internal void SyncColumns(UltraGridBand band)
        {
            // Only band 0 takes columns from the bound list, and rows come only from the top-level
            // list, so a data set's relations give no child bands or child rows here; Infragistics
            // shows related rows beneath their parents.
            if (!bound || band.Index != 0 || binding.DataSource == null) return;
            var props = binding.GetItemProperties(null).Cast<PropertyDescriptor>().ToList();
            var items = band.Columns.Items;
            if (items.Count == props.Count && items.Select(c => c.Property).SequenceEqual(props)) return;
            var kept = items.ToDictionary(c => c.Key, StringComparer.OrdinalIgnoreCase);
            items.Clear();
            foreach (var p in props)
            {
                if (!kept.TryGetValue(p.Name, out var col)) col = new UltraGridColumn(p.Name) { };
                col.Property = p;
                band.Columns.Add(col);
            }
            ApplySettings();
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemChanged:
                    var row = e.NewIndex >= 0 && e.NewIndex < rows.Count && !rowsDirty ? rows[e.NewIndex] : null;
                    if (row != null && ReferenceEquals(row.ListObject, binding[e.NewIndex])) RaiseInitializeRow(row, true);
                    else { rowsDirty = true; EnsureRows(); }
                    break;
                case ListChangedType.PropertyDescriptorAdded:
                case ListChangedType.PropertyDescriptorDeleted:
                case ListChangedType.PropertyDescriptorChanged:
                    if (DisplayLayout.BandList.Count > 0) SyncColumns(DisplayLayout.BandList[0]);
                    break;
                default:
                    rowsDirty = true;
                    EnsureRows();
                    break;
            }
            RaiseAfterRowActivate();
        }

        internal List<UltraGridRow> RowList { get { EnsureBound(); EnsureRows(); return rows; } }

        /// <summary>Rebuilds the row list from the bound list, keeping each object's row; new rows raise InitializeRow.</summary>
        private void EnsureRows()
        {
            if (!rowsDirty || !bound) return;
            rowsDirty = false;
            var band = DisplayLayout.BandList.Count > 0 ? DisplayLayout.BandList[0] : null;
            var fresh = new List<UltraGridRow>();
            var cache = new Dictionary<object, UltraGridRow>(new SameObject());
            var created = new List<UltraGridRow>();
            for (int i = 0; i < binding.Count; i++)
            {
                var item = binding[i];
                UltraGridRow row = null;
                if (item == null || !rowCache.TryGetValue(item, out row)) { row = new UltraGridRow(this, band, item); created.Add(row); }
                row.Index = i;
                if (item != null) cache[item] = row;
                fresh.Add(row);
            }
            rows = fresh;
            rowCache = cache;
            foreach (var row in created) RaiseInitializeRow(row, false);
        }

        private UltraGridRow lastActive;

        /// <summary>AfterRowActivate is raised when the active row becomes another row.</summary>
        private void RaiseAfterRowActivate()
        {
            var row = ActiveRow;
            if (row == lastActive) return;
            lastActive = row;
            if (row != null) AfterRowActivate?.Invoke(this, EventArgs.Empty);
        }

        private void RaiseInitializeRow(UltraGridRow row, bool reInitialize)
        {
            if (InitializeRow == null || !initializingRows.Add(row)) return;
            try { InitializeRow(this, new InitializeRowEventArgs(row, reInitialize)); }
            finally { initializingRows.Remove(row); }
        }

        private UltraGridRow RowAt(int index)
        {
            var list = RowList;
            return index >= 0 && index < list.Count ? list[index] : null;
        }

        /// <summary>The active row is the bound list's current position.</summary>
        public UltraGridRow ActiveRow
        {
            get { var list = RowList; return binding.Position >= 0 && binding.Position < list.Count ? list[binding.Position] : null; }
            // Setting null, or a row of another grid, is ignored here, whereas Infragistics
            // accepts null and then leaves no row active.
            set { if (value != null && value.Grid == this) binding.Position = value.Index; }
        }

        /// <summary>The cell the hosted view's current cell shows.</summary>
        public UltraGridCell ActiveCell
        {
            get
            {
                var cell = View.CurrentCell;
                var row = cell == null ? null : RowAt(cell.RowIndex);
                return row != null && View.Columns[cell.ColumnIndex].Tag is UltraGridColumn col ? row.Cells[col] : null;
            }
        }

        public bool PerformAction(UltraGridAction action)
        {
            switch (action)
            {
                case UltraGridAction.EnterEditMode:
                    var cell = ActiveCell;
                    return cell != null && cell.CanEnterEditMode && View.BeginEdit(false);
                case UltraGridAction.ExitEditMode:
                    return View.EndEdit();
            }
            // Every other action does nothing here and gives false, whereas Infragistics carries
            // out the whole UltraGridAction set, such as moving between rows and cells.
            return false;
        }

        internal void ApplySort(UltraGridColumn column)
        {
            if (!bound || column.Property == null || !(binding.List is IBindingList list) || !list.SupportsSorting) return;
            if (column.SortIndicator == SortIndicator.Ascending) list.ApplySort(column.Property, ListSortDirection.Ascending);
            else if (column.SortIndicator == SortIndicator.Descending) list.ApplySort(column.Property, ListSortDirection.Descending);
        }

        /// <summary>Shows band 0's columns and the override settings in the hosted view.</summary>
        internal void ApplySettings()
        {
            if (applying) return;
            applying = true;
            try
            {
                var o = DisplayLayout.Override;
                View.AllowUserToAddRows = o.AllowAddNew != AllowAddNew.Default && o.AllowAddNew != AllowAddNew.No && binding.AllowNew;
                View.AllowUserToDeleteRows = o.AllowDelete != DefaultableBoolean.False;
                View.ReadOnly = o.AllowUpdate == DefaultableBoolean.False;
                var band = DisplayLayout.BandList.Count > 0 ? DisplayLayout.BandList[0] : null;
                View.RowHeadersVisible = o.RowSelectors != DefaultableBoolean.False && band?.Override.RowSelectors != DefaultableBoolean.False;
                View.SelectionMode = o.CellClickAction == CellClickAction.RowSelect ? DataGridViewSelectionMode.FullRowSelect : DataGridViewSelectionMode.RowHeaderSelect;
                if (o.DefaultRowHeight > 0) View.RowTemplate.Height = o.DefaultRowHeight;
                if (band == null || !bound) return;
                View.ColumnHeadersVisible = band.ColHeadersVisible;
                var cols = band.Columns.Items.Where(c => c.Property != null).ToList();
                if (View.Columns.Count != cols.Count || cols.Where((c, i) => View.Columns[i].Tag != c || (View.Columns[i] is DataGridViewImageColumn) != IsImage(c)).Any())
                {
                    View.Columns.Clear();
                    foreach (var c in cols)
                    {
                        DataGridViewColumn dc = IsImage(c) ? new DataGridViewImageColumn { ImageLayout = DataGridViewImageCellLayout.Zoom } : (DataGridViewColumn)new DataGridViewTextBoxColumn();
                        dc.Name = c.Key;
                        dc.DataPropertyName = c.Property.Name;
                        dc.Tag = c;
                        View.Columns.Add(dc);
                    }
                }
                int position = 0;
                foreach (var c in cols.OrderBy(c => c.Header.VisiblePosition).ThenBy(c => c.Index))
                {
                    var dc = View.Columns[cols.IndexOf(c)];
                    dc.HeaderText = c.Header.Caption;
                    dc.Visible = !c.Hidden;
                    if (c.Width > 0) dc.Width = c.Width;
                    dc.ReadOnly = c.CellActivation != Activation.AllowEdit;
                    dc.DisplayIndex = position++;
                }
            }
            finally { applying = false; }
        }

        private static bool IsImage(UltraGridColumn c) =>
            c.Editor is EmbeddableImageRenderer || c.DataType == typeof(byte[]) || typeof(Image).IsAssignableFrom(c.DataType);

        /// <summary>Shows a row's selection, visibility and height in the hosted view when it shows that row.</summary>
        internal void ShowRow(UltraGridRow row)
        {
            if (row.Index >= View.Rows.Count || applying) return;
            applying = true;
            try
            {
                var vr = View.Rows[row.Index];
                vr.Selected = row.Selected;
                if (row.Height > 0) vr.Height = row.Height;
                // A bound DataGridView will not hide the row at its current position, and the
                // exception is dropped, so that row stays shown while Hidden reads true;
                // Infragistics hides the active row like any other.
                try { vr.Visible = !row.Hidden; } catch (InvalidOperationException) { }
            }
            finally { applying = false; }
        }

        private void ReadSelection()
        {
            if (applying) return;
            var list = RowList;
            if (View.Rows.Count != list.Count) return;
            for (int i = 0; i < list.Count; i++) list[i].SetSelected(View.Rows[i].Selected);
        }

        private void OnCellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            var row = RowAt(e.RowIndex);
            if (row == null) return;
            // Only the row's back colour, fore colour and italic font are shown here, so other
            // appearance settings such as bold text or images change nothing, unlike in
            // Infragistics.
            var a = row.Appearance;
            if (!a.BackColor.IsEmpty) e.CellStyle.BackColor = a.BackColor;
            if (!a.ForeColor.IsEmpty) e.CellStyle.ForeColor = a.ForeColor;
            if (a.FontData.Italic == DefaultableBoolean.True && e.CellStyle.Font != null && !e.CellStyle.Font.Italic)
                e.CellStyle.Font = new Font(e.CellStyle.Font, e.CellStyle.Font.Style | FontStyle.Italic);
            if (e.Value is byte[] bytes && View.Columns[e.ColumnIndex] is DataGridViewImageColumn)
            {
                try { e.Value = Image.FromStream(new System.IO.MemoryStream(bytes)); } catch (ArgumentException) { e.Value = null; }
                e.FormattingApplied = true;
            }
        }

        internal UIElement ElementFromPoint(Point p)
        {
            var hit = View.HitTest(p.X, p.Y);
            return ElementAt(hit.RowIndex, hit.ColumnIndex);
        }

        private UIElement ElementAt(int rowIndex, int columnIndex)
        {
            var row = RowAt(rowIndex);
            if (row == null) return new UIElement();
            var col = columnIndex >= 0 && columnIndex < View.Columns.Count ? View.Columns[columnIndex].Tag as UltraGridColumn : null;
            return col == null ? new UIElement(row) : new UIElement(row.Cells[col], row);
        }
    }

    public partial class UltraGridRow
    {
        internal void SetSelected(bool value) => selected = value;
    }

    /// <summary>A combo box with a grid's display layout settings.</summary>
    public partial class UltraCombo : ComboBox, ISupportInitialize
    {
        /// <summary>
        /// Setting ReadOnly disables the whole combo here, greying it out, unlike Infragistics,
        /// where a read-only combo stays enabled.
        /// </summary>
        private bool readOnly;

        /// <summary>
        /// This layout belongs to no grid, so its settings change nothing that is shown, whereas an
        /// Infragistics UltraCombo drops down a multi-column grid laid out by DisplayLayout.
        /// </summary>
        public UltraGridLayout DisplayLayout { get; } = new UltraGridLayout(null);
        public Appearance Appearance { get; set; } = new Appearance();

        /// <summary>A read-only combo takes no input.</summary>
        public bool ReadOnly { get => readOnly; set { readOnly = value; Enabled = !value; } }

        public new AutoCompleteMode AutoCompleteMode
        {
            get => autoCompleteMode;
            set
            {
                autoCompleteMode = value;
                base.AutoCompleteMode = value == AutoCompleteMode.Append ? System.Windows.Forms.AutoCompleteMode.Append
                    : value == AutoCompleteMode.Suggest ? System.Windows.Forms.AutoCompleteMode.Suggest
                    : value == AutoCompleteMode.SuggestAppend ? System.Windows.Forms.AutoCompleteMode.SuggestAppend
                    : System.Windows.Forms.AutoCompleteMode.None;
                if (base.AutoCompleteMode != System.Windows.Forms.AutoCompleteMode.None) AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            }
        }
        private AutoCompleteMode autoCompleteMode;

        public void BeginInit() { }
        public void EndInit() { }
    }
}
