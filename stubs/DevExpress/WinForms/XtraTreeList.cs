// Stand-in for DevExpress XtraTreeList and XtraGantt (WinForms): TreeList over a hosted TreeView, built from a flat data source by
// KeyFieldName/ParentFieldName; nodes, columns, filtering by ActiveFilterString, node operations (NodesIterator.DoOperation), hit
// info, layouts in a plain XML of the stand-in's own, exports of the visible nodes; GanttControl is a TreeList (the chart is not drawn).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Utils;
using DevExpress.XtraGrid;
using DevExpress.XtraPrinting;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;
using DevExpress.XtraTreeList.Nodes.Operations;

namespace DevExpress.XtraTreeList
{
    public enum HitInfoType { None, Empty, Cell, Column, ColumnPanel, Button, RowIndicator, Row }

    /// <summary>Stand-in: a tree of rows with columns, shown as a TreeView (each node's text is its visible columns' texts).</summary>
    public partial class TreeList : Control, ISupportInitialize
    {
        internal readonly TreeView View;
        private readonly Label header;
        private object dataSource;
        private string filterText = "";
        private int updateLock;

        public TreeList()
        {
            View = new TreeView { Dock = DockStyle.Fill, HideSelection = false, FullRowSelect = true };
            Controls.Add(View);
            header = new Label { Dock = DockStyle.Top, Height = 20, BorderStyle = BorderStyle.FixedSingle, TextAlign = ContentAlignment.MiddleLeft };
            Controls.Add(header);
            header.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) ShowMenu(e.Location + (Size)header.Location); };
            Columns = new TreeListColumnCollection(this);
            Nodes = new TreeListNodes(this, null);
            NodesIterator = new TreeListNodesIterator(this);
            View.AfterSelect += (s, e) => { var n = e.Node?.Tag as TreeListNode; if (n != FocusedNode) { var old = FocusedNode; focused = n; FocusedNodeChanged?.Invoke(this, new FocusedNodeChangedEventArgs(old, n)); } };
            View.MouseUp += (s, e) => { OnMouseUp(e); if (e.Button == MouseButtons.Right) ShowMenu(e.Location + (Size)View.Location); };
            View.MouseDown += (s, e) => OnMouseDown(e);
            View.MouseDoubleClick += (s, e) => OnMouseDoubleClick(e);
            View.DoubleClick += (s, e) => OnDoubleClick(e);
            View.Click += (s, e) => OnClick(e);
            View.KeyDown += (s, e) => OnKeyDown(e);
            View.KeyUp += (s, e) => OnKeyUp(e);
        }

        public TreeListColumnCollection Columns { get; }
        public TreeListNodes Nodes { get; }
        public TreeListNodesIterator NodesIterator { get; }
        public TreeListOptionsView OptionsView { get; } = new TreeListOptionsView();
        public string KeyFieldName { get; set; } = "ID";
        public string ParentFieldName { get; set; } = "ParentID";
        public string DataMember { get; set; } = "";

        public event EventHandler ColumnFilterChanged;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event FocusedNodeChangedEventHandler FocusedNodeChanged;

        [AttributeProvider(typeof(IListSource)), DefaultValue(null)]
        public object DataSource { get => dataSource; set { dataSource = value; RefreshDataSource(); } }

        private TreeListNode focused;
        /// <summary>
        /// The setter stores the node before selecting its TreeView node, so the AfterSelect
        /// handler finds it already focused and FocusedNodeChanged is not raised; DevExpress raises
        /// that event for focus changes made in code too.
        /// </summary>
        public TreeListNode FocusedNode { get => focused; set { focused = value; if (value?.ViewNode != null) View.SelectedNode = value.ViewNode; } }
        public IEnumerable<TreeListNode> AllNodes => Flatten(Nodes);
        private static IEnumerable<TreeListNode> Flatten(IEnumerable<TreeListNode> nodes) { foreach (var n in nodes) { yield return n; foreach (var c in Flatten(n.Nodes)) yield return c; } }

        /// <summary>Rebuilds the nodes from the data source (KeyFieldName/ParentFieldName).</summary>
        public void RefreshDataSource()
        {
            Nodes.ClearItems();
            var list = BindingData.GetList(dataSource, DataMember);
            var props = BindingData.GetProperties(list);
            if (list != null && props != null)
            {
                if (Columns.Count == 0) foreach (PropertyDescriptor p in props) if (p.Name != KeyFieldName && p.Name != ParentFieldName) Columns.AddVisible(p.Name);
                var key = props.Find(KeyFieldName, true); var parent = props.Find(ParentFieldName, true);
                var byKey = new Dictionary<object, TreeListNode>();
                var all = new List<(TreeListNode node, object parentKey)>();
                for (int i = 0; i < list.Count; i++)
                {
                    var node = new TreeListNode(this, list[i], props) { Id = i };
                    object k = key?.GetValue(list[i]);
                    if (k != null && !(k is DBNull) && !byKey.ContainsKey(k)) byKey[k] = node;
                    all.Add((node, parent?.GetValue(list[i])));
                }
                foreach (var (node, pk) in all)
                {
                    if (pk != null && !(pk is DBNull) && byKey.TryGetValue(pk, out var p) && p != node) p.Nodes.AddNode(node);
                    else Nodes.AddNode(node);
                }
            }
            ApplyFilter();
        }



        public void ExpandAll() { foreach (var n in AllNodes) n.expanded = true; Redraw(); }
        public void CollapseAll() { foreach (var n in AllNodes) n.expanded = false; Redraw(); }
        public void BeginUpdate() => updateLock++;
        public void EndUpdate() { if (updateLock > 0) updateLock--; Redraw(); }
        public void BeginInit() => updateLock++;
        public void EndInit() { if (updateLock > 0) updateLock--; Redraw(); }
        public void ForceInitialize() => Redraw();
        /// <summary>
        /// These four do nothing here; in DevExpress the first two open the column customization
        /// form, BestFitColumns sizes columns to their content and PostEditor saves the open cell
        /// editor's value.
        /// </summary>
        public void ColumnsCustomization() { }
        public void ShowCustomization() { }
        public void BestFitColumns() { }
        public void PostEditor() { }

        /// <summary>The filter as a criteria string; nodes that fit, and their parents, stay visible.</summary>
        public string ActiveFilterString { get => filterText; set { filterText = value ?? ""; ApplyFilter(); ColumnFilterChanged?.Invoke(this, EventArgs.Empty); } }
        public void ClearColumnsFilter() => ActiveFilterString = "";
        public void FilterNodes() => ApplyFilter();

        private void ApplyFilter()
        {
            var crit = FilterCriteria.Parse(filterText);
            bool Mark(TreeListNode n)
            {
                bool child = false;
                foreach (var c in n.Nodes) child |= Mark(c);
                n.visible = crit == null || child || crit.Fit(f => n.GetValue(f));
                return n.visible;
            }
            foreach (var n in Nodes) Mark(n);
            Redraw();
        }

        internal void Redraw()
        {
            if (updateLock > 0) return;
            View.BeginUpdate();
            header.Text = string.Join("  |  ", Columns.VisibleColumns.Select(c => c.GetCaption()));
            View.Nodes.Clear();
            void Add(TreeNodeCollection into, IEnumerable<TreeListNode> nodes)
            {
                foreach (var n in nodes.Where(x => x.visible))
                {
                    var t = new TreeNode(n.DisplayText) { Tag = n };
                    n.ViewNode = t;
                    into.Add(t);
                    Add(t.Nodes, n.Nodes);
                    if (n.expanded) t.Expand();
                }
            }
            Add(View.Nodes, Nodes);
            if (focused?.ViewNode != null && focused.ViewNode.TreeView == View) View.SelectedNode = focused.ViewNode;
            View.EndUpdate();
        }

        /// <summary>The point is in the control's coordinates; the header row (one strip of the column captions) is its column panel.</summary>
        public TreeListHitInfo CalcHitInfo(Point pt)
        {
            if (header.Bounds.Contains(pt)) return new TreeListHitInfo { HitInfoType = HitInfoType.ColumnPanel };
            var t = View.HitTest(pt - (Size)View.Location);
            var hi = new TreeListHitInfo { Node = t.Node?.Tag as TreeListNode };
            hi.HitInfoType = hi.Node != null ? HitInfoType.Cell : HitInfoType.Empty;
            // Any hit on a row reports Cell and the first visible column, wherever the point lies
            // across the row, and the header gives ColumnPanel with no column; DevExpress resolves
            // the actual column under the point and also reports headers, buttons and the row
            // indicator.
            hi.Column = hi.Node != null ? Columns.VisibleColumns.FirstOrDefault() : null;
            return hi;
        }

        private void ShowMenu(Point pt)
        {
            var hi = CalcHitInfo(pt);
            // The TreeListMenu starts empty, so a menu appears only if a PopupMenuShowing handler
            // adds items; DevExpress fills it with standard items such as sorting and column
            // customization on a header.
            var e = new PopupMenuShowingEventArgs(new Menu.TreeListMenu(this), hi, pt);
            OnPopupMenuShowing(e);
            if (e.Allow && e.Menu != null && e.Menu.Items.Count > 0) DevExpress.Utils.Menu.MenuManagerHelper.StandardEx?.ShowPopupMenu(e.Menu, this, pt);
        }
        internal virtual void OnPopupMenuShowing(PopupMenuShowingEventArgs e) => PopupMenuShowing?.Invoke(this, e);

        // ---- layout ----
        public void SaveLayoutToStream(Stream stream) => SaveLayoutToStream(stream, null);
        /// <summary>
        /// The options argument is ignored, and the XML keeps only the filter and each column's
        /// caption, visibility, visible index, width and sort order; DevExpress uses
        /// OptionsLayoutBase to choose what is stored and restored, and writes its own
        /// serialization format.
        /// </summary>
        public void SaveLayoutToStream(Stream stream, OptionsLayoutBase options) => LayoutXml().Save(stream);
        public void SaveLayoutToXml(string xmlFile) => LayoutXml().Save(xmlFile);
        public void SaveLayoutToXml(string xmlFile, OptionsLayoutBase options) => LayoutXml().Save(xmlFile);
        public void RestoreLayoutFromStream(Stream stream) => ApplyLayout(XDocument.Load(stream));
        public void RestoreLayoutFromStream(Stream stream, OptionsLayoutBase options) => ApplyLayout(XDocument.Load(stream));
        public void RestoreLayoutFromXml(string xmlFile) => ApplyLayout(XDocument.Load(xmlFile));
        public void RestoreLayoutFromXml(string xmlFile, OptionsLayoutBase options) => ApplyLayout(XDocument.Load(xmlFile));

        private XDocument LayoutXml()
        {
            var root = new XElement("TreeListLayout", new XElement("Filter", filterText));
            foreach (var c in Columns)
                root.Add(new XElement("Column", new XAttribute("FieldName", c.FieldName), new XAttribute("Caption", c.Caption), new XAttribute("Visible", c.Visible),
                    new XAttribute("VisibleIndex", c.VisibleIndex), new XAttribute("Width", c.Width), new XAttribute("SortOrder", c.SortOrder)));
            return new XDocument(root);
        }

        private void ApplyLayout(XDocument doc)
        {
            if (doc.Root == null || doc.Root.Name != "TreeListLayout") throw new InvalidDataException("Not a tree list layout.");
            updateLock++;
            foreach (var e in doc.Root.Elements("Column"))
            {
                var c = Columns[(string)e.Attribute("FieldName")] ?? Columns.AddField((string)e.Attribute("FieldName"));
                c.Caption = (string)e.Attribute("Caption") ?? c.Caption;
                c.Width = (int?)e.Attribute("Width") ?? c.Width;
                c.SortOrder = Enum.TryParse<DevExpress.Data.ColumnSortOrder>((string)e.Attribute("SortOrder"), out var so) ? so : default(DevExpress.Data.ColumnSortOrder);
                c.visibleIndex = ((bool?)e.Attribute("Visible") ?? false) ? (int?)e.Attribute("VisibleIndex") ?? 0 : -1;
            }
            updateLock--;
            ActiveFilterString = (string)doc.Root.Element("Filter") ?? "";
        }

        // ---- export of the visible nodes ----
        internal (string[] head, List<object[]> values, List<string[]> texts) Snapshot()
        {
            var cols = Columns.VisibleColumns.ToList();
            var values = new List<object[]>(); var texts = new List<string[]>();
            void Walk(IEnumerable<TreeListNode> nodes, int level)
            {
                foreach (var n in nodes.Where(x => x.visible))
                {
                    values.Add(cols.Select(c => n.GetValue(c.FieldName)).ToArray());
                    texts.Add(cols.Select((c, i) => (i == 0 ? new string(' ', level * 2) : "") + n.GetDisplayText(c)).ToArray());
                    Walk(n.Nodes, level + 1);
                }
            }
            Walk(Nodes, 0);
            return (cols.Select(c => c.GetCaption()).ToArray(), values, texts);
        }
        public void ExportToXlsx(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Excel(f, true, s.head, s.values, s.texts, false, Name); } }
        /// <summary>
        /// Only TextExportMode is read from the options, while DevExpress also applies the other
        /// XlsxExportOptions settings.
        /// </summary>
        public void ExportToXlsx(string filePath, XlsxExportOptions options) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Excel(f, true, s.head, s.values, s.texts, options?.TextExportMode == TextExportMode.Text, Name); } }
        public void ExportToXls(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Excel(f, false, s.head, s.values, s.texts, false, Name); } }
        public void ExportToCsv(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Csv(f, s.head, s.texts, null); } }
        public void ExportToHtml(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Html(f, s.head, s.texts, Name); } }
        public void ExportToPdf(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Pdf(f, s.head, s.texts, false); } }
        public void ExportToRtf(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Rtf(f, s.head, s.texts); } }
        public void ExportToText(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Text(f, s.head, s.texts); } }
        public void ExportToDocx(string filePath) { using (var f = File.Create(filePath)) { var s = Snapshot(); TableExport.Docx(f, s.head, s.texts); } }
        public void ShowPrintPreview() { var s = Snapshot(); TableExport.Preview(s.head, s.texts, null); }
        public void ShowRibbonPrintPreview() => ShowPrintPreview();
    }

    public partial class TreeListHitInfo
    {
        public TreeListNode Node { get; internal set; }
        public TreeListColumn Column { get; internal set; }
        public HitInfoType HitInfoType { get; internal set; }
        public bool InColumnPanel => HitInfoType == HitInfoType.Column || HitInfoType == HitInfoType.ColumnPanel;
        public bool InColumn => HitInfoType == HitInfoType.Column;
        public bool InRow => Node != null;
        public bool InRowCell => HitInfoType == HitInfoType.Cell;
    }

    public partial class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(Menu.TreeListMenu menu, TreeListHitInfo hitInfo, Point point) { Menu = menu; HitInfo = hitInfo; Point = point; }
        public Menu.TreeListMenu Menu { get; set; }
        public TreeListHitInfo HitInfo { get; }
        public Point Point { get; }
        public bool Allow { get; set; } = true;
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public partial class FocusedNodeChangedEventArgs : EventArgs
    {
        public FocusedNodeChangedEventArgs(TreeListNode oldNode, TreeListNode node) { OldNode = oldNode; Node = node; }
        public TreeListNode OldNode { get; }
        public TreeListNode Node { get; }
    }
    public delegate void FocusedNodeChangedEventHandler(object sender, FocusedNodeChangedEventArgs e);

    // ---- options (cosmetic) ----
    public partial class TreeListOptionsView
    {
        /// <summary>
        /// Nothing in this stub reads these options, so lines, footer, auto-filter row and
        /// indicator never change the TreeView; in DevExpress they show or hide those parts.
        /// </summary>
        public DefaultBoolean ColumnHeaderAutoHeight { get; set; }
        public bool ShowHorzLines { get; set; } = true;
        public bool ShowVertLines { get; set; } = true;
        public bool ShowSummaryFooter { get; set; }
        public bool ShowAutoFilterRow { get; set; }
        public bool ShowIndicator { get; set; } = true;
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    public enum AutoFilterCondition { Default, Like, Equals, Contains, BeginsWith, EndsWith }

    /// <summary>Stand-in: a tree list column.</summary>
    public partial class TreeListColumn : Component
    {
        internal TreeListColumnCollection Owner;
        internal int visibleIndex = -1;
        public string FieldName { get; set; } = "";
        public string Caption { get; set; } = "";
        public string Name { get; set; } = "";
        public int Width { get; set; } = 75;
        public bool Visible { get => visibleIndex >= 0; set { if (value && visibleIndex < 0) visibleIndex = Owner?.Count(c => c.visibleIndex >= 0) ?? 0; else if (!value) visibleIndex = -1; Owner?.Changed(); } }
        public int VisibleIndex { get => visibleIndex; set { visibleIndex = value < 0 ? -1 : value; Owner?.Changed(); } }
        /// <summary>
        /// SortOrder, UnboundType, ColumnEdit, FilterMode and OptionsFilter are only stored and
        /// Width sizes nothing, whereas DevExpress sorts nodes by SortOrder, edits cells with
        /// ColumnEdit and draws each column at its Width.
        /// </summary>
        public DevExpress.Data.ColumnSortOrder SortOrder { get; set; }
        public DevExpress.Data.UnboundColumnType UnboundType { get; set; }
        public DevExpress.XtraEditors.Repository.RepositoryItem ColumnEdit { get; set; }
        public ColumnFilterMode FilterMode { get; set; }
        public FormatInfo Format { get; } = new FormatInfo();
        public TreeListOptionsColumnFilter OptionsFilter { get; } = new TreeListOptionsColumnFilter();
        public string GetCaption() => string.IsNullOrEmpty(Caption) ? FieldName : Caption;
        public override string ToString() => GetCaption();
    }
    public partial class TreeListOptionsColumnFilter
    {
        public AutoFilterCondition AutoFilterCondition { get; set; }
    }

    public partial class TreeListColumnCollection : Collection<TreeListColumn>
    {
        private readonly TreeList tree;
        public TreeListColumnCollection(TreeList tree) { this.tree = tree; }
        public TreeListColumn this[string fieldName] => this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)) ?? this.FirstOrDefault(c => c.Name == fieldName);
        public TreeListColumn ColumnByFieldName(string fieldName) => this[fieldName];
        public TreeListColumn AddField(string fieldName) { var c = new TreeListColumn { FieldName = fieldName, Caption = fieldName, Name = "col" + fieldName }; Add(c); return c; }
        public TreeListColumn AddVisible(string fieldName) { var c = AddField(fieldName); c.Visible = true; return c; }
        public TreeListColumn AddVisible(string fieldName, string caption) { var c = AddVisible(fieldName); c.Caption = caption; return c; }
        public void AddRange(TreeListColumn[] columns) { foreach (var c in columns) Add(c); }
        internal IEnumerable<TreeListColumn> VisibleColumns => this.Where(c => c.Visible).OrderBy(c => c.VisibleIndex);
        protected override void InsertItem(int index, TreeListColumn item) { item.Owner = this; base.InsertItem(index, item); Changed(); }
        protected override void RemoveItem(int index) { this[index].Owner = null; base.RemoveItem(index); Changed(); }
        internal void Changed() => tree?.Redraw();
    }
}

namespace DevExpress.XtraTreeList.Nodes
{
    /// <summary>Stand-in: a node; its values are its data row's fields.</summary>
    public partial class TreeListNode
    {
        private readonly TreeList tree;
        private readonly PropertyDescriptorCollection props;
        private readonly Dictionary<string, object> own = new Dictionary<string, object>();
        internal bool visible = true, expanded;
        internal TreeNode ViewNode;

        internal TreeListNode(TreeList tree, object row, PropertyDescriptorCollection props)
        {
            this.tree = tree; this.props = props; Row = row;
            Nodes = new TreeListNodes(tree, this);
            if (props == null && row is object[] values) for (int i = 0; i < values.Length && i < tree.Columns.Count; i++) own[tree.Columns[i].FieldName] = values[i];
        }

        internal object Row { get; }
        public int Id { get; internal set; }
        public TreeList TreeList => tree;
        public TreeListNodes Nodes { get; }
        public TreeListNode ParentNode { get; internal set; }
        public int Level => ParentNode == null ? 0 : ParentNode.Level + 1;
        public bool HasChildren => Nodes.Count > 0;
        public object Tag { get; set; }
        public bool Checked { get; set; }
        public bool Visible { get => visible; set { visible = value; tree?.Redraw(); } }
        /// <summary>
        /// The flag changes only through this API; expanding a node with the mouse in the TreeView
        /// leaves it false, so the next Redraw shows that node collapsed again, while in DevExpress
        /// Expanded follows the user's expansion.
        /// </summary>
        public bool Expanded { get => expanded; set { expanded = value; tree?.Redraw(); } }
        public bool Selected => tree?.FocusedNode == this;
        public void Expand() => Expanded = true;
        public void Expand(bool recursive) { expanded = true; if (recursive) foreach (var n in Nodes) n.Expand(true); tree?.Redraw(); }
        public void ExpandAll() => Expand(true);

        public object GetValue(string fieldName)
        {
            if (own.TryGetValue(fieldName, out var v)) return v;
            var p = props?.Find(fieldName, true);
            return p == null ? null : p.GetValue(Row);
        }
        public object GetValue(TreeListColumn column) => GetValue(column.FieldName);
        public object GetValue(int columnIndex) => GetValue(tree.Columns[columnIndex].FieldName);
        public object this[object column] => column is TreeListColumn c ? GetValue(c) : column is int i ? GetValue(i) : GetValue(Convert.ToString(column));
        public void SetValue(object column, object value)
        {
            string f = column is TreeListColumn c ? c.FieldName : column is int i ? tree.Columns[i].FieldName : Convert.ToString(column);
            var p = props?.Find(f, true);
            if (Row is System.Data.DataRowView drv && p != null) drv.Row[p.Name] = value ?? DBNull.Value;
            else if (p != null) p.SetValue(Row, value);
            else own[f] = value;
            tree?.Redraw();
        }
        public string GetDisplayText(TreeListColumn column) => DevExpress.XtraGrid.Views.Base.ColumnView.FormatValue(GetValue(column), column.Format);
        public string GetDisplayText(string fieldName) => GetDisplayText(tree.Columns[fieldName] ?? new TreeListColumn { FieldName = fieldName });
        internal string DisplayText => string.Join("  |  ", tree.Columns.VisibleColumns.Select(GetDisplayText));
    }

    /// <summary>Stand-in: the child nodes of a node (or the roots).</summary>
    public partial class TreeListNodes : IEnumerable<TreeListNode>
    {
        private readonly List<TreeListNode> items = new List<TreeListNode>();
        private readonly TreeList tree;
        internal TreeListNodes(TreeList tree, TreeListNode owner) { this.tree = tree; ParentNode = owner; }
        public TreeListNode ParentNode { get; }
        public int Count => items.Count;
        public TreeListNode this[int index] => items[index];
        internal void AddNode(TreeListNode n) { n.ParentNode = ParentNode; items.Add(n); }
        internal void ClearItems() => items.Clear();
        public void Remove(TreeListNode node) { items.Remove(node); tree?.Redraw(); }
        public void Clear() { items.Clear(); tree?.Redraw(); }
        public IEnumerator<TreeListNode> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>Stand-in: runs an operation on every node, parents before children.</summary>
    public partial class TreeListNodesIterator
    {
        private readonly TreeList tree;
        internal TreeListNodesIterator(TreeList tree) { this.tree = tree; }
        public void DoOperation(TreeListOperation operation) => DoOperation(tree.Nodes, operation);
        public void DoOperation(TreeListNodes nodes, TreeListOperation operation)
        {
            foreach (var n in nodes.ToList())
            {
                // A false CanContinueIteration stops only the current sibling list, skipping
                // FinalizeOperation, and the caller's level goes on; otherwise FinalizeOperation
                // and Redraw run once per call, e.g. three times for one root with one leaf,
                // whereas DevExpress ends the whole iteration and finalizes once.
                if (!operation.CanContinueIteration(n)) return;
                operation.Execute(n);
                if (operation.NeedsVisitChildren(n)) DoOperation(n.Nodes, operation);
            }
            operation.FinalizeOperation();
            tree.Redraw();
        }
    }
}

namespace DevExpress.XtraTreeList.Nodes.Operations
{
    /// <summary>Stand-in: an operation run on each node by NodesIterator.DoOperation.</summary>
    public abstract partial class TreeListOperation
    {
        public abstract void Execute(TreeListNode node);
        public virtual bool NeedsVisitChildren(TreeListNode node) => true;
        public virtual bool CanContinueIteration(TreeListNode node) => true;
        public virtual void FinalizeOperation() { }
    }
}

namespace DevExpress.XtraTreeList.Menu
{
    /// <summary>Stand-in: a tree list's context menu.</summary>
    public partial class TreeListMenu : DevExpress.Utils.Menu.DXPopupMenu
    {
        public TreeListMenu(TreeList treeList) { TreeList = treeList; }
        public TreeList TreeList { get; }
    }
}

namespace DevExpress.XtraGantt
{
    public enum GanttPanelVisibility { Default, Both, TreeList, Chart }

    /// <summary>Stand-in: a Gantt control - its task list is a TreeList; the chart area is not drawn.</summary>
    public partial class GanttControl : DevExpress.XtraTreeList.TreeList
    {
        public GanttControlOptionsSplitter OptionsSplitter { get; } = new GanttControlOptionsSplitter();
        public event GanttTaskPopupMenuShowingEventHandler TaskPopupMenuShowing;
        public event DevExpress.XtraTreeList.PopupMenuShowingEventHandler TreeListPopupMenuShowing;
        internal override void OnPopupMenuShowing(DevExpress.XtraTreeList.PopupMenuShowingEventArgs e)
        {
            base.OnPopupMenuShowing(e);
            TreeListPopupMenuShowing?.Invoke(this, e);
            // The task event's Allow is never read, so a handler cannot suppress the menu through
            // it as in DevExpress.
            if (e.HitInfo.Node != null && TaskPopupMenuShowing != null)
            {
                var t = new GanttTaskPopupMenuShowingEventArgs(e.Menu.Items);
                TaskPopupMenuShowing(this, t);
            }
        }
    }

    public partial class GanttControlOptionsSplitter
    {
        public GanttPanelVisibility PanelVisibility { get; set; } = GanttPanelVisibility.Both;
    }

    public partial class GanttTaskPopupMenuShowingEventArgs : EventArgs
    {
        public GanttTaskPopupMenuShowingEventArgs(DevExpress.Utils.Menu.DXMenuItemCollection items) { Items = items; }
        public DevExpress.Utils.Menu.DXMenuItemCollection Items { get; }
        public bool Allow { get; set; } = true;
    }
    public delegate void GanttTaskPopupMenuShowingEventHandler(object sender, GanttTaskPopupMenuShowingEventArgs e);
}

namespace DevExpress.XtraTreeList.Localization
{
    public enum TreeListStringId { MenuColumnColumnCustomization }
}
