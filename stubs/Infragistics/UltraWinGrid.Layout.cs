// Stand-in for Infragistics.Win.UltraWinGrid (layout side): the display layout of an UltraGrid or UltraCombo, with its bands,
// columns and override settings. Column keys, captions, visibility, widths, positions, activation and sort indicators are shown by
// the grid and read back; appearances and the other cosmetic settings are plain properties.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Xml.Linq;

namespace Infragistics.Win.UltraWinGrid
{
    public enum Activation { AllowEdit, ActivateOnly, NoEdit, Disabled }
    public enum AllowAddNew { Default, No, Yes, TemplateOnBottom, TemplateOnTop, FixedAddRowOnTop, FixedAddRowOnBottom }
    public enum AllowColMoving { Default, NotAllowed, WithinBand, WithinGroup }
    public enum AllowMultiCellOperation { Default, None, Copy, CopyWithHeaders, Cut, Delete, Paste, Undo, Redo, All }
    public enum AllowRowSummaries { Default, False, True, BasedOnDataType, SingleSummary, SingleSummaryBasedOnDataType }
    public enum AutoFitStyle { None, ResizeAllColumns, ExtendLastColumn }
    public enum CellClickAction { Default, Edit, RowSelect, CellSelect, EditAndSelectText }
    public enum CellDisplayStyle { Default, FullEditorDisplay, FormattedText, PlainText }
    public enum ColumnStyle { Default, Edit, EditButton, CheckBox, DropDown, DropDownList, DropDownValidate, Button, DropDownCalendar, Date, DateTime, Time, Image, Integer, Double, Currency, URL }
    public enum HeaderClickAction { Default, Select, SortSingle, SortMulti, ExternalSortSingle, ExternalSortMulti }
    public enum RowConnectorStyle { Default, None, Dotted, Dashed, Solid, Inset, Raised }
    public enum RowLayoutSizing { None, Horizontal, Vertical, Both }
    public enum RowSizing { Default, Fixed, Free, AutoFixed, AutoFree, Sychronized }
    public enum ScrollBounds { ScrollToLastItem, ScrollToFill }
    public enum ScrollStyle { Deferred, Immediate }
    public enum SortIndicator { Default, None, Ascending, Descending, Disabled }
    public enum ViewStyleBand { Vertical, Horizontal, OutlookGroupBy }
    public enum UltraGridAction { EnterEditMode, ExitEditMode }

    public partial class GroupByBox
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance PromptAppearance { get; set; } = new Appearance();
        public bool Hidden { get; set; } = true;
        public string Prompt { get; set; }
    }

    /// <summary>Settings for a layout or a band. Add, delete, update, row selectors, row height and click action reach the grid.</summary>
    public partial class UltraGridOverride
    {
        private AllowAddNew allowAddNew;
        private DefaultableBoolean allowDelete, allowUpdate, rowSelectors;
        private CellClickAction cellClickAction;
        private int defaultRowHeight;
        internal Action Changed;

        public AllowAddNew AllowAddNew { get => allowAddNew; set { allowAddNew = value; Changed?.Invoke(); } }
        public DefaultableBoolean AllowDelete { get => allowDelete; set { allowDelete = value; Changed?.Invoke(); } }
        public DefaultableBoolean AllowUpdate { get => allowUpdate; set { allowUpdate = value; Changed?.Invoke(); } }
        public DefaultableBoolean RowSelectors { get => rowSelectors; set { rowSelectors = value; Changed?.Invoke(); } }
        public CellClickAction CellClickAction { get => cellClickAction; set { cellClickAction = value; Changed?.Invoke(); } }
        public int DefaultRowHeight { get => defaultRowHeight; set { defaultRowHeight = value; Changed?.Invoke(); } }
        /// <summary>
        /// AllowColMoving, AllowGroupBy, AllowRowFiltering and HeaderClickAction are only stored
        /// here, while in the real grid they govern column dragging, grouping, the filter UI and
        /// sorting by header click.
        /// </summary>
        public AllowColMoving AllowColMoving { get; set; }
        public DefaultableBoolean AllowGroupBy { get; set; }
        public AllowMultiCellOperation AllowMultiCellOperations { get; set; }
        public DefaultableBoolean AllowRowFiltering { get; set; }
        public AllowRowSummaries AllowRowSummaries { get; set; }
        public UIElementBorderStyle BorderStyleCell { get; set; }
        public Appearance CardAreaAppearance { get; set; } = new Appearance();
        public int CellPadding { get; set; }
        public object FilterUIProvider { get; set; }
        public DefaultableBoolean GroupByColumnsHidden { get; set; }
        public Appearance HeaderAppearance { get; set; } = new Appearance();
        public HeaderClickAction HeaderClickAction { get; set; }
        public Appearance RowAppearance { get; set; } = new Appearance();
        public Appearance RowSelectorAppearance { get; set; } = new Appearance();
        public RowSizing RowSizing { get; set; }
        public int RowSpacingAfter { get; set; }
        public Appearance SelectedRowAppearance { get; set; } = new Appearance();
    }

    /// <summary>The display layout of a grid: bands (band 0 is bound to the grid's data), rows and overrides.</summary>
    public partial class UltraGridLayout
    {
        internal readonly UltraGrid Grid;
        private readonly List<UltraGridBand> bands = new List<UltraGridBand>();

        internal UltraGridLayout(UltraGrid grid)
        {
            Grid = grid;
            Bands = new BandsCollection(this);
            BandsSerializer = new BandsSerializer(this);
            Override.Changed = () => Grid?.ApplySettings();
            UIElement = new UIElement(p => Grid?.ElementFromPoint(p));
        }

        internal List<UltraGridBand> BandList => bands;
        public BandsCollection Bands { get; }
        public BandsSerializer BandsSerializer { get; }
        public UltraGridOverride Override { get; } = new UltraGridOverride();
        public GroupByBox GroupByBox { get; } = new GroupByBox();
        public RowsCollection Rows => Grid?.Rows;
        public UIElement UIElement { get; }
        public Appearance Appearance { get; set; } = new Appearance();
        /// <summary>
        /// AutoFitStyle and ViewStyleBand are only stored here, while the real layout uses them to
        /// size the columns to the grid's width and to lay out child bands or the group-by area.
        /// </summary>
        public AutoFitStyle AutoFitStyle { get; set; }
        public int InterBandSpacing { get; set; }
        public int MaxColScrollRegions { get; set; }
        public int MaxRowScrollRegions { get; set; }
        public Color RowConnectorColor { get; set; }
        public RowConnectorStyle RowConnectorStyle { get; set; }
        public ScrollBounds ScrollBounds { get; set; }
        public ScrollStyle ScrollStyle { get; set; }
        public ViewStyleBand ViewStyleBand { get; set; }

        internal UltraGridBand AddBand(UltraGridBand band)
        {
            band.Layout = this;
            bands.Add(band);
            return band;
        }

        /// <summary>Loads a layout written in this stand-in's own XML: &lt;Layout&gt;&lt;Override Name="Value" .../&gt;&lt;Band Key="k"&gt;
        /// &lt;Column Key="c" Hidden="True" Width="80" VisiblePosition="0" Caption="..." SortIndicator="Ascending"/&gt;&lt;/Band&gt;&lt;/Layout&gt;.
        /// Bands and columns are matched by key (band 0 also by position); unknown ones are skipped. A file in any other format throws.</summary>
        public void LoadFromXml(string filename)
        {
            var root = XDocument.Load(filename).Root;
            if (root == null || root.Name.LocalName != "Layout") throw new FormatException("Not a grid layout: " + filename);
            foreach (var o in root.Elements("Override"))
                foreach (var a in o.Attributes())
                {
                    var p = typeof(UltraGridOverride).GetProperty(a.Name.LocalName);
                    if (p == null || !p.CanWrite) continue;
                    p.SetValue(Override, p.PropertyType.IsEnum ? Enum.Parse(p.PropertyType, a.Value, true) : Convert.ChangeType(a.Value, p.PropertyType));
                }
            int bandIndex = 0;
            foreach (var b in root.Elements("Band"))
            {
                var key = (string)b.Attribute("Key");
                var band = bands.FirstOrDefault(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase))
                           ?? (bandIndex < Bands.Count ? Bands[bandIndex] : null);
                bandIndex++;
                if (band == null) continue;
                foreach (var c in b.Elements("Column"))
                {
                    var col = band.Columns.Exists((string)c.Attribute("Key")) ? band.Columns[(string)c.Attribute("Key")] : null;
                    if (col == null) continue;
                    if (c.Attribute("Hidden") != null) col.Hidden = (bool)c.Attribute("Hidden");
                    if (c.Attribute("Width") != null) col.Width = (int)c.Attribute("Width");
                    if (c.Attribute("VisiblePosition") != null) col.Header.VisiblePosition = (int)c.Attribute("VisiblePosition");
                    if (c.Attribute("Caption") != null) col.Header.Caption = (string)c.Attribute("Caption");
                    if (c.Attribute("SortIndicator") != null) col.SortIndicator = (SortIndicator)Enum.Parse(typeof(SortIndicator), (string)c.Attribute("SortIndicator"), true);
                }
            }
            Grid?.ApplySettings();
        }
    }

    public partial class BandsCollection : IEnumerable<UltraGridBand>
    {
        private readonly UltraGridLayout layout;
        internal BandsCollection(UltraGridLayout layout) { this.layout = layout; }

        public int Count { get { layout.Grid?.EnsureBound(); return layout.BandList.Count; } }
        public UltraGridBand this[int index] { get { layout.Grid?.EnsureBound(); return layout.BandList[index]; } }
        public UltraGridBand this[string key] =>
            this.FirstOrDefault(b => string.Equals(b.Key, key, StringComparison.OrdinalIgnoreCase)) ?? throw new ArgumentException("Band not found: " + key);

        public IEnumerator<UltraGridBand> GetEnumerator() { layout.Grid?.EnsureBound(); return layout.BandList.ToList().GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>How the designer hands its bands (with their columns) to the layout.</summary>
    public partial class BandsSerializer
    {
        private readonly UltraGridLayout layout;
        internal BandsSerializer(UltraGridLayout layout) { this.layout = layout; }
        public void Add(UltraGridBand band) => layout.AddBand(band);
    }

    public partial class UltraGridBand
    {
        /// <summary>
        /// The parentIndex argument is ignored here, so every band is just an entry in the layout's
        /// flat list, while in the real grid it names the parent of a child band, with -1 for the
        /// root band.
        /// </summary>
        public UltraGridBand(string key, int parentIndex)
        {
            Key = key;
            Columns = new ColumnsCollection(this);
            Override.Changed = () => Layout?.Grid?.ApplySettings();
        }

        public string Key { get; internal set; }
        public int Index => Layout?.BandList.IndexOf(this) ?? -1;
        public UltraGridLayout Layout { get; internal set; }
        public ColumnsCollection Columns { get; }
        public UltraGridOverride Override { get; } = new UltraGridOverride();
        private bool colHeadersVisible = true;
        public bool ColHeadersVisible { get => colHeadersVisible; set { colHeadersVisible = value; Layout?.Grid?.ApplySettings(); } }
    }

    public partial class ColumnEnumerator : IEnumerator<UltraGridColumn>
    {
        private readonly List<UltraGridColumn> items;
        private int position = -1;
        internal ColumnEnumerator(List<UltraGridColumn> items) { this.items = items; }

        public UltraGridColumn Current => items[position];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++position < items.Count;
        public void Reset() => position = -1;
        public void Dispose() { }
    }

    /// <summary>The columns of a band, by key (case-insensitive) or position. Band 0 of a bound grid follows the data's fields.</summary>
    public partial class ColumnsCollection : IEnumerable<UltraGridColumn>
    {
        private readonly UltraGridBand band;
        internal readonly List<UltraGridColumn> Items = new List<UltraGridColumn>();
        internal ColumnsCollection(UltraGridBand band) { this.band = band; }

        private List<UltraGridColumn> Current { get { band.Layout?.Grid?.SyncColumns(band); return Items; } }

        public int Count => Current.Count;
        public UltraGridColumn this[int index] => Current[index];
        public UltraGridColumn this[string key] => Find(key) ?? throw new ArgumentException("Key not found: " + key);
        public bool Exists(string key) => Find(key) != null;
        public bool Contains(string key) => Find(key) != null;
        public bool Contains(UltraGridColumn column) => Current.Contains(column);

        private UltraGridColumn Find(string key) =>
            Current.FirstOrDefault(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase));

        public void AddRange(object[] columns)
        {
            foreach (UltraGridColumn c in columns) Add(c);
        }

        internal void Add(UltraGridColumn column)
        {
            column.Band = band;
            Items.Add(column);
        }

        public ColumnEnumerator GetEnumerator() => new ColumnEnumerator(Current.ToList());
        IEnumerator<UltraGridColumn> IEnumerable<UltraGridColumn>.GetEnumerator() => GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class ColumnHeader
    {
        private readonly UltraGridColumn column;
        private string caption;
        private int visiblePosition;
        internal ColumnHeader(UltraGridColumn column) { this.column = column; }

        public string Caption { get => caption ?? column.Key; set { caption = value; column.Changed(); } }
        public int VisiblePosition { get => visiblePosition; set { visiblePosition = value; column.Changed(); } }
        public Appearance Appearance { get; set; } = new Appearance();
    }

    public partial class RowLayoutColumnInfo
    {
        public RowLayoutSizing AllowCellSizing { get; set; }
        public int OriginX { get; set; }
        public int OriginY { get; set; }
        public int SpanX { get; set; }
        public int SpanY { get; set; }
        public Size PreferredCellSize { get; set; }
    }

    public partial class UltraGridColumn
    {
        private bool hidden;
        private int width;
        private Activation cellActivation;
        private SortIndicator sortIndicator;
        private EmbeddableEditorBase editor;

        public UltraGridColumn(string key) : this(key, -1, null, 0, SortIndicator.None, false) { }

        /// <summary>
        /// The valueList and sortIndex arguments are ignored here, while the real grid uses the
        /// value list as the cell's drop-down list and sortIndex as the column's order among the
        /// sorted columns.
        /// </summary>
        public UltraGridColumn(string key, int visiblePosition, object valueList, int sortIndex, SortIndicator sortIndicator, bool hidden)
        {
            Key = key;
            Header = new ColumnHeader(this);
            if (visiblePosition >= 0) Header.VisiblePosition = visiblePosition;
            this.sortIndicator = sortIndicator;
            this.hidden = hidden;
        }

        public string Key { get; }
        public UltraGridBand Band { get; internal set; }
        public int Index => Band?.Columns.Items.IndexOf(this) ?? -1;
        internal System.ComponentModel.PropertyDescriptor Property { get; set; }
        public Type DataType => Property?.PropertyType ?? typeof(object);
        public ColumnHeader Header { get; }
        public bool Hidden { get => hidden; set { hidden = value; Changed(); } }
        public int Width { get => width; set { width = value; Changed(); } }
        public Activation CellActivation { get => cellActivation; set { cellActivation = value; Changed(); } }
        public EmbeddableEditorBase Editor { get => editor; set { editor = value; Changed(); } }
        public SortIndicator SortIndicator
        {
            get => sortIndicator;
            set { sortIndicator = value; Band?.Layout?.Grid?.ApplySort(this); }
        }
        /// <summary>
        /// Style, CellMultiLine and CellDisplayStyle are only stored here, while in the real grid
        /// Style picks the cell editor, such as a check box, drop-down or date picker.
        /// </summary>
        public ColumnStyle Style { get; set; }
        public Appearance CellAppearance { get; set; } = new Appearance();
        public DefaultableBoolean CellMultiLine { get; set; }
        public CellDisplayStyle CellDisplayStyle { get; set; }
        public RowLayoutColumnInfo RowLayoutColumnInfo { get; } = new RowLayoutColumnInfo();
        public string ForceApplyResources { get; set; }

        internal void Changed() => Band?.Layout?.Grid?.ApplySettings();
    }
}
