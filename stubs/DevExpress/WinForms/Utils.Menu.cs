// Stand-in for DevExpress.Utils.Menu (WinForms): context-menu items and popup menus. Items raise Click for real;
// a popup menu is shown as a WinForms ContextMenuStrip built from its items.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils.Svg;

namespace DevExpress.Utils.Menu
{
    public enum MenuViewType { Menu, RibbonMiniToolbar, Toolbar }

    public interface IDXMenuManager
    {
        void ShowPopupMenu(DXPopupMenu menu, Control control, Point pos);
    }

    public partial class DXMenuItemImageOptions
    {
        public Image Image { get; set; }
        /// <summary>
        /// Never read when a menu is built: only Image reaches the ToolStripMenuItem, so an
        /// SvgImage shows nothing in this stub, whereas DevExpress draws it on the item.
        /// </summary>
        public SvgImage SvgImage { get; set; }
    }

    public partial class DXSubMenuItemImageOptions : DXMenuItemImageOptions { }

    public partial class DXMenuItemCollection : Collection<DXMenuItem>
    {
        public DXMenuItemCollection() { }
        public DXMenuItemCollection(DXSubMenuItem owner) { Owner = owner; }
        public DXSubMenuItem Owner { get; }
        public new DXMenuItem this[int index] { get => base[index]; set => base[index] = value; }
        public new DXMenuItem Add(DXMenuItem item) { base.Add(item); return item; }
        protected override void InsertItem(int index, DXMenuItem item) { item.Collection = this; base.InsertItem(index, item); }
    }

    public partial class DXMenuItem
    {
        public DXMenuItem() { }
        public DXMenuItem(string caption) { Caption = caption; }
        public DXMenuItem(string caption, EventHandler click) : this(caption) { if (click != null) Click += click; }
        public DXMenuItem(string caption, EventHandler click, Image image) : this(caption, click) { Image = image; }
        public event EventHandler Click;
        public string Caption { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool BeginGroup { get; set; }
        public object Tag { get; set; }
        DXMenuItemImageOptions imageOptions;
        public DXMenuItemImageOptions ImageOptions => imageOptions ?? (imageOptions = CreateImageOptions());
        protected virtual DXMenuItemImageOptions CreateImageOptions() => new DXMenuItemImageOptions();
        public Image Image { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public DXMenuItemCollection Collection { get; internal set; }
        /// <summary>Raises Click as a user's choice does.</summary>
        public virtual void GenerateClickEvent() => OnClick(EventArgs.Empty);
        protected virtual void OnClick(EventArgs e) { if (Enabled) Click?.Invoke(this, e); }

        internal virtual ToolStripItem CreateToolStripItem()
        {
            var t = new ToolStripMenuItem(Caption, Image) { Enabled = Enabled, Tag = this };
            t.Click += (s, e) => GenerateClickEvent();
            return t;
        }
    }

    public partial class DXMenuCheckItem : DXMenuItem
    {
        public DXMenuCheckItem() { }
        public DXMenuCheckItem(string caption, bool check, Image image, EventHandler checkedChanged) : base(caption, null, image) { Checked = check; if (checkedChanged != null) CheckedChanged += checkedChanged; }
        bool isChecked;
        public event EventHandler CheckedChanged;
        public bool Checked { get => isChecked; set { if (isChecked == value) return; isChecked = value; CheckedChanged?.Invoke(this, EventArgs.Empty); } }
        /// <summary>A choice toggles the check (raising CheckedChanged), then raises Click.</summary>
        public override void GenerateClickEvent() { if (!Enabled) return; Checked = !Checked; OnClick(EventArgs.Empty); }
        internal override ToolStripItem CreateToolStripItem() { var t = (ToolStripMenuItem)base.CreateToolStripItem(); t.Checked = Checked; return t; }
    }

    public partial class DXSubMenuItem : DXMenuItem
    {
        public DXSubMenuItem() { Items = new DXMenuItemCollection(this); }
        public DXSubMenuItem(string caption) : base(caption) { Items = new DXMenuItemCollection(this); }
        public DXSubMenuItem(string caption, EventHandler beforePopup) : this(caption) { if (beforePopup != null) BeforePopup += beforePopup; }
        public event EventHandler BeforePopup;
        public DXMenuItemCollection Items { get; }
        public new DXSubMenuItemImageOptions ImageOptions => (DXSubMenuItemImageOptions)base.ImageOptions;
        protected override DXMenuItemImageOptions CreateImageOptions() => new DXSubMenuItemImageOptions();
        protected internal void RaiseBeforePopup() => BeforePopup?.Invoke(this, EventArgs.Empty);

        internal void FillItems(ToolStripItemCollection target)
        {
            foreach (var item in Items)
            {
                if (!item.Visible) continue;
                if (item.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                target.Add(item.CreateToolStripItem());
            }
        }

        internal override ToolStripItem CreateToolStripItem()
        {
            var t = new ToolStripMenuItem(Caption, Image) { Enabled = Enabled, Tag = this };
            t.DropDownItems.Add(new ToolStripSeparator()); // lets the arrow show; replaced on opening
            t.DropDownOpening += (s, e) => { RaiseBeforePopup(); t.DropDownItems.Clear(); FillItems(t.DropDownItems); };
            return t;
        }
    }

    public partial class DXPopupMenu : DXSubMenuItem
    {
        public DXPopupMenu() { }
        public DXPopupMenu(EventHandler beforePopup) : base("", beforePopup) { }
        /// <summary>
        /// Stored but never read: ShowPopup builds the same ContextMenuStrip for every value, while
        /// DevExpress shows RibbonMiniToolbar and Toolbar menus in other forms.
        /// </summary>
        public MenuViewType MenuViewType { get; set; }

        /// <summary>Shows the items as a ContextMenuStrip at a point of the control.</summary>
        public void ShowPopup(Control control, Point pos)
        {
            RaiseBeforePopup();
            var strip = new ContextMenuStrip();
            FillItems(strip.Items);
            strip.Closed += (s, e) => { if (control != null && control.IsHandleCreated) control.BeginInvoke((Action)strip.Dispose); };
            if (control != null) strip.Show(control, pos); else strip.Show(pos);
        }
    }

    public partial class MenuManagerHelper
    {
        sealed class StandardMenuManager : IDXMenuManager
        {
            public void ShowPopupMenu(DXPopupMenu menu, Control control, Point pos) => menu?.ShowPopup(control, pos);
        }
        public static IDXMenuManager Standard { get; } = new StandardMenuManager();
        public static IDXMenuManager StandardEx => Standard;
    }
}
