// Stand-in for DevExpress XtraLayout (WinForms): LayoutControl is a plain container that places each item's control at the item's
// location and size (inside its groups) and paints the item's caption; items, groups and visibility behave for real, and
// Save/RestoreLayoutToStream/Xml round-trip item visibility, text, location, size and order in a plain XML of this stand-in's own.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.XtraLayout.Utils
{
    public enum LayoutVisibility { Always, Never, OnlyInCustomization, OnlyInRuntime }

    public partial struct Padding
    {
        public Padding(int all) : this(all, all, all, all) { }
        public Padding(int left, int right, int top, int bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public int Left { get; set; }
        public int Right { get; set; }
        public int Top { get; set; }
        public int Bottom { get; set; }
    }

    public delegate void UniqueNameRequestHandler(object sender, UniqueNameRequestArgs e);

    public partial class UniqueNameRequestArgs : EventArgs
    {
        public UniqueNameRequestArgs(BaseLayoutItem targetItem, ICollection<string> existingNames) { TargetItem = targetItem; ExistingNames = existingNames; }
        public BaseLayoutItem TargetItem { get; }
        public ICollection<string> ExistingNames { get; }
    }
}

namespace DevExpress.XtraLayout
{
    public enum SizeConstraintsType { Default, SupportHorzAlignment, Custom }
    public enum CustomizationPage { HiddenItems, LayoutTreeView }

    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public partial class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(DXPopupMenu menu) { Menu = menu; }
        public DXPopupMenu Menu { get; set; }
        public bool Allow { get; set; } = true;
    }

    public partial class LayoutOptionsPrint
    {
        public AppearanceObject AppearanceItem { get; } = new AppearanceObject();
    }

    public partial class BaseLayoutItem : Component, ISupportInitialize
    {
        public string Name { get; set; }
        string text;
        public string Text { get => text; set { text = value; Owner?.Invalidate(); } }
        public string CustomizationFormText { get; set; }
        Point location; Size size;
        public Point Location { get => location; set { location = value; Owner?.ArrangeItems(); } }
        public Size Size { get => size; set { size = value; Owner?.ArrangeItems(); } }
        LayoutVisibility visibility;
        public LayoutVisibility Visibility { get => visibility; set { visibility = value; Owner?.ArrangeItems(); } }
        public bool TextVisible { get; set; } = true;
        public Size TextSize { get; set; }
        public Locations TextLocation { get; set; }
        public bool AllowHotTrack { get; set; }
        public LayoutGroup Parent { get; internal set; }
        public LayoutControl Owner => Parent?.Owner ?? (this as LayoutGroup)?.RootOwner;
        internal bool IsShown => Visibility != LayoutVisibility.Never && Visibility != LayoutVisibility.OnlyInCustomization && (Parent == null || Parent.IsShown);
        public void Update() => Owner?.ArrangeItems();
        public void BeginInit() { }
        public void EndInit() { Owner?.ArrangeItems(); }
    }

    public partial class LayoutControlItem : BaseLayoutItem
    {
        Control control;
        public Control Control { get => control; set { control = value; Owner?.ArrangeItems(); } }
        /// <summary>
        /// MinSize, MaxSize and SizeConstraintsType are only stored here. The control is placed at
        /// the item's own size, whereas DevExpress keeps a Custom-constrained item within these
        /// sizes.
        /// </summary>
        public Size MinSize { get; set; }
        public Size MaxSize { get; set; }
        public SizeConstraintsType SizeConstraintsType { get; set; }
        /// <summary>
        /// Content and control alignment are ignored here, so the control always fills the item's
        /// area less its caption. DevExpress aligns the control within the item by these settings.
        /// </summary>
        public HorzAlignment ContentHorzAlignment { get; set; }
        public VertAlignment ContentVertAlignment { get; set; }
        public ContentAlignment ControlAlignment { get; set; }
    }

    public partial class EmptySpaceItem : BaseLayoutItem { }

    public partial class SplitterItem : BaseLayoutItem { }

    public partial class SimpleLabelItem : BaseLayoutItem
    {
        public HorzAlignment ContentHorzAlignment { get; set; }
        public LayoutOptionsPrint OptionsPrint { get; } = new LayoutOptionsPrint();
    }

    public partial class LayoutGroupCaptionImageOptions
    {
        public Image Image { get; set; }
    }

    public partial class LayoutGroupItemCollection : Collection<BaseLayoutItem>
    {
        readonly LayoutGroup group;
        public LayoutGroupItemCollection(LayoutGroup group) { this.group = group; }
        public void AddRange(BaseLayoutItem[] items) { foreach (var i in items) Add(i); }
        protected override void InsertItem(int index, BaseLayoutItem item) { item.Parent = group; base.InsertItem(index, item); group.Owner?.ArrangeItems(); }
        protected override void RemoveItem(int index) { this[index].Parent = null; base.RemoveItem(index); group.Owner?.ArrangeItems(); }
    }

    public partial class LayoutGroup : BaseLayoutItem
    {
        public LayoutGroup() { Items = new LayoutGroupItemCollection(this); }
        public LayoutGroupItemCollection Items { get; }
        public bool GroupBordersVisible { get; set; } = true;
        public DefaultBoolean EnableIndentsWithoutBorders { get; set; }
        public Utils.Padding Padding { get; set; }
        public LayoutGroupCaptionImageOptions CaptionImageOptions { get; } = new LayoutGroupCaptionImageOptions();
        internal LayoutControl RootOwner { get; set; }
        internal bool HasBorder => GroupBordersVisible && Parent != null;
        /// <summary>
        /// The 20-pixel caption height and the fixed 12-pixel indent below ignore Padding and the
        /// skin. DevExpress derives both from those.
        /// </summary>
        internal int CaptionHeight => HasBorder && TextVisible ? 20 : 0;
        // Where the group's items start inside it: a border's indent, plus the caption line.
        internal Point ContentOffset => HasBorder ? new Point(12, 12 + CaptionHeight) : Point.Empty;
        internal IEnumerable<BaseLayoutItem> AllItems() =>
            Items.SelectMany(i => new[] { i }.Concat(i is LayoutGroup g ? g.AllItems() : Enumerable.Empty<BaseLayoutItem>()));
    }

    public partial class LayoutControlGroup : LayoutGroup
    {
        public LayoutControlGroup() { }
    }

    public partial class ReadOnlyItemCollection : ReadOnlyCollection<BaseLayoutItem>
    {
        public ReadOnlyItemCollection(IList<BaseLayoutItem> items) : base(items) { }
        public BaseLayoutItem FindByName(string name) => this.FirstOrDefault(i => i.Name == name);
    }

    public partial class OptionsCustomizationForm
    {
        public CustomizationPage DefaultPage { get; set; }
        public Rectangle DesignTimeCustomizationFormPositionAndSize { get; set; }
    }

    public partial class LayoutSerializationOptions
    {
        public DefaultBoolean StoreAppearance { get; set; }
        public DefaultBoolean StoreEnabledState { get; set; }
        public DefaultBoolean StorePrintOptions { get; set; }
        public DefaultBoolean StoreSpaceOptions { get; set; }
        public DefaultBoolean StoreText { get; set; }
    }

    public partial class LayoutControl : ContainerControl, ISupportInitialize
    {
        LayoutControlGroup root;
        string defaultLayout;
        int initCount;
        // Controls hidden because their item was hidden: shown again when it is (a control the code hid itself stays hidden).
        readonly HashSet<Control> hidden = new HashSet<Control>();

        public LayoutControl() { Root = new LayoutControlGroup { Name = "Root", TextVisible = false, GroupBordersVisible = false }; }

        public LayoutControlGroup Root
        {
            get => root;
            set { if (root != null) root.RootOwner = null; root = value; if (root != null) root.RootOwner = this; ArrangeItems(); }
        }
        public bool AllowCustomization { get; set; } = true;
        public OptionsCustomizationForm OptionsCustomizationForm { get; } = new OptionsCustomizationForm();
        public LayoutSerializationOptions OptionsSerialization { get; } = new LayoutSerializationOptions();
        public ReadOnlyItemCollection Items => new ReadOnlyItemCollection((root?.AllItems() ?? Enumerable.Empty<BaseLayoutItem>()).ToList());

        public event EventHandler<LayoutAllowEventArgs> BeforeLoadLayout;
        public event EventHandler DefaultLayoutLoaded;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        /// <summary>
        /// This event is never raised here, whereas DevExpress raises it when an item that needs a
        /// unique name is created.
        /// </summary>
        public event UniqueNameRequestHandler RequestUniqueName;

        public LayoutControlItem GetItemByControl(Control control) => Items.OfType<LayoutControlItem>().FirstOrDefault(i => i.Control == control);

        /// <summary>Places each visible item's control at the item's bounds (offset by its groups), leaving room for a left or top caption.</summary>
        internal void ArrangeItems()
        {
            if (root == null || initCount > 0) return;
            foreach (var item in root.AllItems().OfType<LayoutControlItem>().Where(i => i.Control != null))
            {
                var c = item.Control;
                if (!item.IsShown) { c.Visible = false; hidden.Add(c); continue; }
                c.Bounds = CaptionlessBounds(item);
                if (hidden.Remove(c)) c.Visible = true;
            }
            Invalidate();
        }

        /// <summary>The item's bounds in the control; as the real root group fills the control, the designer's widths are stretched or
        /// narrowed to the control's width (heights stay as designed).</summary>
        Rectangle AbsoluteBounds(BaseLayoutItem item)
        {
            var p = item.Location;
            for (var g = item.Parent; g != null && g != root; g = g.Parent) p.Offset(g.Location.X + g.ContentOffset.X, g.Location.Y + g.ContentOffset.Y);
            int design = root.Items.Count == 0 ? 0 : root.Items.Max(i => i.Location.X + i.Size.Width);
            if (design <= 0 || ClientSize.Width <= 0) return new Rectangle(p, item.Size);
            double k = ClientSize.Width / (double)design;
            int x = (int)Math.Round(p.X * k), right = (int)Math.Round((p.X + item.Size.Width) * k);
            return new Rectangle(x, p.Y, right - x, item.Size.Height);
        }

        Rectangle CaptionlessBounds(BaseLayoutItem item)
        {
            var r = AbsoluteBounds(item);
            r.Inflate(-2, -2);
            if (!item.TextVisible || string.IsNullOrEmpty(item.Text) || item is LayoutGroup) return r;
            // Only Top is handled as its own case, so Right, Bottom and Default captions all take
            // room on the left here. DevExpress places Right and Bottom captions on those sides.
            if (item.TextLocation == Locations.Top) { int h = Math.Max(item.TextSize.Height, Font.Height); r.Y += h; r.Height -= h; }
            else { int w = item.TextSize.Width > 0 ? item.TextSize.Width + 4 : TextRenderer.MeasureText(item.Text, Font).Width + 4; r.X += w; r.Width -= w; }
            return r;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (root == null) return;
            foreach (var item in root.AllItems().Where(i => i.IsShown && i.TextVisible && !string.IsNullOrEmpty(i.Text) && !(i is EmptySpaceItem)))
            {
                var r = AbsoluteBounds(item);
                if (item is LayoutGroup g) { if (g.CaptionHeight > 0) { TextRenderer.DrawText(e.Graphics, item.Text, Font, new Point(r.X + 8, r.Y + 6), ForeColor); e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X + 2, r.Y + 2, r.Width - 5, r.Height - 5); } continue; }
                TextRenderer.DrawText(e.Graphics, item.Text, Font, new Rectangle(r.X, r.Y, r.Width, Math.Max(Font.Height, item.TextSize.Height)), ForeColor, TextFormatFlags.Left | TextFormatFlags.VerticalCenter);
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            // A right click here offers only the menu that PopupMenuShowing handlers fill,
            // starting empty. DevExpress adds its own customization commands and opens a
            // customization form, which OptionsCustomizationForm configures but which does not
            // exist here.
            if (e.Button != MouseButtons.Right || !AllowCustomization) return;
            var args = new PopupMenuShowingEventArgs(new DXPopupMenu());
            PopupMenuShowing?.Invoke(this, args);
            if (args.Allow && args.Menu != null && args.Menu.Items.Count > 0) args.Menu.ShowPopup(this, e.Location);
        }

        protected override void OnLayout(LayoutEventArgs e) { base.OnLayout(e); if (root != null && Dock == DockStyle.Fill) root.Size = ClientSize; else ArrangeItems(); }

        // Layout persistence: a plain XML of this stand-in's own (one element per item, in order within its group).
        public void SaveLayoutToStream(Stream stream) => LayoutXml().Save(stream);
        public void SaveLayoutToXml(string xmlFile) => LayoutXml().Save(xmlFile);
        public void RestoreLayoutFromStream(Stream stream) => ApplyLayout(Load(() => XDocument.Load(stream)));
        public void RestoreLayoutFromXml(string xmlFile) => ApplyLayout(Load(() => XDocument.Load(xmlFile)));

        // A layout this stand-in did not write (e.g. one saved by the real library) is left unapplied.
        static XDocument Load(Func<XDocument> load)
        {
            try { var doc = load(); return doc.Root?.Name == "LayoutControl" ? doc : null; }
            catch (System.Xml.XmlException) { return null; }
        }

        /// <summary>Remembers the current layout so RestoreDefaultLayout can return to it.</summary>
        public void SetDefaultLayout() { using (var w = new StringWriter()) { LayoutXml().Save(w); defaultLayout = w.ToString(); } }

        public void RestoreDefaultLayout()
        {
            if (defaultLayout == null) return;
            ApplyLayout(XDocument.Parse(defaultLayout));
            DefaultLayoutLoaded?.Invoke(this, EventArgs.Empty);
        }

        XDocument LayoutXml()
        {
            // Of OptionsSerialization, only StoreText is honoured here. Appearance, enabled state,
            // print and space options are never written, whatever those settings say.
            bool storeText = OptionsSerialization.StoreText != DefaultBoolean.False;
            var items = root?.AllItems() ?? Enumerable.Empty<BaseLayoutItem>();
            return new XDocument(new XElement("LayoutControl", items.Where(i => !string.IsNullOrEmpty(i.Name)).Select(i =>
                new XElement("Item",
                    new XAttribute("Name", i.Name),
                    new XAttribute("Parent", i.Parent?.Name ?? ""),
                    new XAttribute("Index", i.Parent?.Items.IndexOf(i) ?? 0),
                    new XAttribute("Visibility", i.Visibility),
                    new XAttribute("X", i.Location.X), new XAttribute("Y", i.Location.Y),
                    new XAttribute("Width", i.Size.Width), new XAttribute("Height", i.Size.Height),
                    storeText && i.Text != null ? new XAttribute("Text", i.Text) : null))));
        }

        /// <summary>Applies a saved layout; named items the layout does not know (added to the form since) are hidden, as
        /// BeforeLoadLayout's NewHiddenItems tells the handler, which may refuse the layout.</summary>
        void ApplyLayout(XDocument doc)
        {
            if (root == null || doc == null) return;
            var all = root.AllItems().Where(i => !string.IsNullOrEmpty(i.Name)).ToDictionary(i => i.Name);
            var saved = doc.Root.Elements("Item").ToList();
            var known = new HashSet<string>(saved.Select(x => (string)x.Attribute("Name")));
            var newItems = all.Values.Where(i => !known.Contains(i.Name)).ToList();
            if (!string.IsNullOrEmpty(root.Name)) all[root.Name] = root;
            // The version string handed to BeforeLoadLayout is always empty here, because the
            // saved XML holds no version. DevExpress passes the stored layout's version instead.
            var args = new LayoutUpgradeEventArgs("", newItems.Cast<object>().ToArray());
            BeforeLoadLayout?.Invoke(this, args);
            if (!args.Allow) return;
            initCount++;
            try
            {
                foreach (var x in saved)
                {
                    if (!all.TryGetValue((string)x.Attribute("Name"), out var item)) continue;
                    item.Visibility = (LayoutVisibility)Enum.Parse(typeof(LayoutVisibility), (string)x.Attribute("Visibility"));
                    item.Location = new Point((int)x.Attribute("X"), (int)x.Attribute("Y"));
                    item.Size = new Size((int)x.Attribute("Width"), (int)x.Attribute("Height"));
                    if (x.Attribute("Text") != null && OptionsSerialization.StoreText != DefaultBoolean.False) item.Text = (string)x.Attribute("Text");
                    if (all.TryGetValue((string)x.Attribute("Parent") ?? "", out var p) && p is LayoutGroup group && item.Parent != group)
                    {
                        item.Parent?.Items.Remove(item);
                        group.Items.Add(item);
                    }
                }
                foreach (var x in saved.OrderBy(x => (int)x.Attribute("Index")))
                {
                    if (!all.TryGetValue((string)x.Attribute("Name"), out var item) || item.Parent == null) continue;
                    var items = item.Parent.Items;
                    int index = Math.Min((int)x.Attribute("Index"), items.Count - 1);
                    if (items.IndexOf(item) != index) { items.Remove(item); items.Insert(index, item); }
                }
            }
            finally { initCount--; }
            foreach (var item in newItems) item.Visibility = LayoutVisibility.Never;
            ArrangeItems();
        }

        public void BeginInit() { initCount++; }
        public void EndInit() { initCount--; ArrangeItems(); }
    }
}
