// Stand-in for DevExpress XtraBars (WinForms): BarManager, bar items, PopupMenu (shown as a ContextMenuStrip), BarDockControl,
// Ribbon (a plain control showing its items as a ToolStrip), Navigation.AccordionControl and Alerter (AlertControl shows a plain window).
// Cosmetic settings are plain properties.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
    public enum BarButtonStyle { Default, Check, DropDown, CheckDropDown }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public partial class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }

    public partial class ItemCancelEventArgs : CancelEventArgs
    {
        public ItemCancelEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }

    public partial class BarShortcut
    {
        public BarShortcut(Keys key) { Key = key; }
        public Keys Key { get; }
    }

    public partial class BarItemImageOptions
    {
        public Image Image { get; set; }
        public Image LargeImage { get; set; }
    }

    public partial class BarButtonItemImageOptions : BarItemImageOptions { }

    public partial class BarItem : Component
    {
        public BarItem() { }
        public BarItem(BarManager manager, string caption) { Caption = caption; manager?.Items.Add(this); }
        public string Caption { get; set; }
        public int Id { get; set; }
        public string Name { get; set; }
        public string Hint { get; set; }
        public BarItemVisibility Visibility { get; set; }
        public BarShortcut ItemShortcut { get; set; }
        public BarManager Manager { get; set; }
        public BarItemImageOptions ImageOptions { get; } = new BarButtonItemImageOptions();
        public event ItemClickEventHandler ItemClick;
        /// <summary>
        /// Raises only the item's own ItemClick, with a null link; DevExpress's PerformClick also
        /// raises the BarManager's ItemClick.
        /// </summary>
        public void PerformClick() => ItemClick?.Invoke(this, new ItemClickEventArgs(this, null));
        internal bool IsShown => Visibility != BarItemVisibility.Never && Visibility != BarItemVisibility.OnlyInCustomizing;
    }

    public partial class BarButtonItem : BarItem
    {
        public BarButtonItem() { }
        /// <summary>
        /// The imageIndex argument is ignored in this stub, unlike DevExpress, which uses it as the
        /// new button's image index.
        /// </summary>
        public BarButtonItem(BarManager manager, string caption, int imageIndex) : base(manager, caption) { }
        public new BarButtonItemImageOptions ImageOptions => (BarButtonItemImageOptions)base.ImageOptions;
        public BarButtonStyle ButtonStyle { get; set; }
        public object DropDownControl { get; set; }
        public Ribbon.RibbonItemStyles RibbonStyle { get; set; }
    }

    public partial class BarCheckItem : BarItem { }

    public partial class BarEditItem : BarItem { }

    public partial class BarSubItem : BarItem
    {
        public BarSubItem() { }
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        public BarItemPaintStyle PaintStyle { get; set; }
    }

    public partial class BarItemLink
    {
        public BarItemLink(BarItem item) { Item = item; }
        public BarItem Item { get; }
        public bool BeginGroup { get; set; }
        public string Caption => Item?.Caption;
    }

    public partial class BarItemLinkCollection : Collection<BarItemLink>
    {
        public BarItemLink Add(BarItem item) { var l = new BarItemLink(item); Add(l); return l; }
        public void Remove(BarItem item) { foreach (var l in this.Where(l => l.Item == item).ToList()) Remove(l); }
    }

    public partial class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) { Item = item; }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        public BarItem Item { get; }
        public bool BeginGroup { get; }
    }

    public partial class LinksInfo : Collection<LinkPersistInfo>
    {
        public void AddRange(LinkPersistInfo[] items) { foreach (var i in items) Add(i); }
    }

    public partial class BarItems : Collection<BarItem>
    {
        public void AddRange(BarItem[] items) { foreach (var i in items) Add(i); }
        public BarButtonItem CreateButton(string caption) { var b = new BarButtonItem { Caption = caption }; Add(b); return b; }
    }

    public partial class BarDockControls : Collection<BarDockControl> { }

    public partial class BarManager : Component, ISupportInitialize
    {
        public BarManager() { Items = new OwnedItems(this); }
        public BarManager(IContainer container) : this() { container?.Add(this); }
        public BarItems Items { get; }
        public BarDockControls DockControls { get; } = new BarDockControls();
        public ContainerControl Form { get; set; }
        public int MaxItemId { get; set; }
        public int GetNewItemId() => MaxItemId++;
        public void SetPopupContextMenu(Control control, PopupMenu menu)
        {
            control.MouseUp -= ShowContextMenu;
            popups[control] = menu;
            if (menu != null) control.MouseUp += ShowContextMenu;
        }
        readonly Dictionary<Control, PopupMenu> popups = new Dictionary<Control, PopupMenu>();
        void ShowContextMenu(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right && popups.TryGetValue((Control)sender, out var menu)) menu.ShowPopup(Control.MousePosition);
        }
        public void BeginInit() { }
        public void EndInit() { }

        sealed class OwnedItems : BarItems
        {
            readonly BarManager owner;
            public OwnedItems(BarManager owner) { this.owner = owner; }
            protected override void InsertItem(int index, BarItem item) { item.Manager = owner; base.InsertItem(index, item); }
        }
    }

    public partial class BarDockControl : Control
    {
        public BarManager Manager { get; set; }
    }

    public partial class PopupMenu : Component, ISupportInitialize
    {
        public PopupMenu() { }
        public PopupMenu(IContainer container) { container?.Add(this); }
        public string Name { get; set; }
        public BarManager Manager { get; set; }
        public Ribbon.RibbonControl Ribbon { get; set; }
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }

        /// <summary>Shows the links (persisted ones first) as a context menu at a screen point; a click raises the item's ItemClick.</summary>
        public void ShowPopup(Point screenPoint)
        {
            var strip = new ContextMenuStrip();
            var links = LinksPersistInfo.Select(p => new BarItemLink(p.Item) { BeginGroup = p.BeginGroup }).Concat(ItemLinks);
            foreach (var link in links.Where(l => l.Item != null && l.Item.IsShown))
            {
                if (link.BeginGroup && strip.Items.Count > 0) strip.Items.Add(new ToolStripSeparator());
                var item = link.Item;
                var mi = new ToolStripMenuItem(item.Caption, item.ImageOptions.Image);
                mi.Click += (s, e) => item.PerformClick();
                strip.Items.Add(mi);
            }
            strip.Closed += (s, e) => { if (strip.IsHandleCreated) strip.BeginInvoke((Action)strip.Dispose); };
            strip.Show(screenPoint);
        }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraBars.Ribbon
{
    public enum CommandLayout { Classic, Simplified }
    [Flags] public enum RibbonItemStyles { Default = 0, Large = 1, SmallWithText = 2, SmallWithoutText = 4, All = 7 }
    public enum RibbonQuickAccessToolbarLocation { Default, Above, Below, Hidden }

    public partial class RibbonPageGroup : Component
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
        public Utils.DefaultBoolean CaptionButtonVisible { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }

    public partial class RibbonPageGroupCollection : Collection<RibbonPageGroup>
    {
        public void AddRange(RibbonPageGroup[] groups) { foreach (var g in groups) Add(g); }
    }

    public partial class RibbonPage : Component
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
        public RibbonPageGroupCollection Groups { get; } = new RibbonPageGroupCollection();
    }

    public partial class RibbonPageCollection : Collection<RibbonPage>
    {
        public void AddRange(RibbonPage[] pages) { foreach (var p in pages) Add(p); }
    }

    public partial class RibbonBarManager : BarManager
    {
        public RibbonBarManager(RibbonControl ribbon) { Ribbon = ribbon; }
        public RibbonControl Ribbon { get; }
    }

    public partial class RibbonEmptyAreaImageOptions
    {
        public Padding ImagePadding { get; set; }
    }

    /// <summary>A plain control that shows the items of its visible pages as ToolStrip buttons (rebuilt when shown or its pages change).</summary>
    public partial class RibbonControl : Control, ISupportInitialize
    {
        readonly ToolStrip strip = new ToolStrip { Dock = DockStyle.Fill, GripStyle = ToolStripGripStyle.Hidden };

        public RibbonControl()
        {
            Manager = new RibbonBarManager(this);
            Controls.Add(strip);
            Dock = DockStyle.Top;
            Height = 32;
        }
        public RibbonBarManager Manager { get; }
        public BarItems Items => Manager.Items;
        public RibbonPageCollection Pages { get; } = new RibbonPageCollection();
        public BarButtonItem ExpandCollapseItem { get; } = new BarButtonItem();
        public BarEditItem SearchEditItem { get; } = new BarEditItem();
        public RibbonEmptyAreaImageOptions EmptyAreaImageOptions { get; } = new RibbonEmptyAreaImageOptions();
        public CommandLayout CommandLayout { get; set; }
        public Utils.DefaultBoolean ShowApplicationButton { get; set; }
        public bool ShowToolbarCustomizeItem { get; set; } = true;
        public RibbonQuickAccessToolbarLocation ToolbarLocation { get; set; }
        public int OptionsMenuMinWidth { get; set; }
        public bool Minimized { get; set; }
        public int MaxItemId { get => Manager.MaxItemId; set => Manager.MaxItemId = value; }

        public RibbonPageGroup GetGroupByName(string name) =>
            Pages.SelectMany(p => p.Groups).FirstOrDefault(g => g.Name == name);

        internal void RefreshItems()
        {
            strip.Items.Clear();
            foreach (var group in Pages.Where(p => p.Visible).SelectMany(p => p.Groups).Where(g => g.Visible))
            {
                if (strip.Items.Count > 0) strip.Items.Add(new ToolStripSeparator());
                foreach (var item in group.ItemLinks.Select(l => l.Item).Where(i => i != null && i.IsShown))
                    strip.Items.Add(ToolItem(item));
            }
        }
        /// <summary>A button for an item; a sub item or a drop-down button lists its links (or its drop-down menu's) under an arrow.</summary>
        static ToolStripItem ToolItem(BarItem item)
        {
            var links = item is BarSubItem sub ? sub.LinksPersistInfo.Select(l => l.Item)
                : item is BarButtonItem b && b.ButtonStyle == BarButtonStyle.DropDown && b.DropDownControl is PopupMenu menu
                    ? menu.LinksPersistInfo.Select(l => l.Item).Concat(menu.ItemLinks.Select(l => l.Item)) : null;
            if (links == null)
            {
                var button = new ToolStripButton(item.Caption, item.ImageOptions.Image) { ToolTipText = item.Hint };
                button.Click += (s, e) => item.PerformClick();
                return button;
            }
            var split = new ToolStripSplitButton(item.Caption, item.ImageOptions.Image) { ToolTipText = item.Hint };
            split.ButtonClick += (s, e) => item.PerformClick();
            foreach (var child in links.Where(i => i != null && i.IsShown))
            {
                var mi = new ToolStripMenuItem(child.Caption, child.ImageOptions.Image);
                mi.Click += (s, e) => child.PerformClick();
                split.DropDownItems.Add(mi);
            }
            return split;
        }

        protected override void OnVisibleChanged(EventArgs e) { if (Visible) RefreshItems(); base.OnVisibleChanged(e); }
        public void BeginInit() { }
        /// <summary>
        /// The ToolStrip is rebuilt only here and when the control becomes visible, so pages,
        /// groups or links added later appear only after the ribbon is hidden and shown again; a
        /// DevExpress RibbonControl shows such changes at once.
        /// </summary>
        public void EndInit() { RefreshItems(); }
    }
}

namespace DevExpress.XtraBars.Navigation
{
    public partial class AccordionControl : Control { }
}

namespace DevExpress.XtraBars.Alerter
{
    public enum AlertFormLocation { TopLeft, TopRight, BottomLeft, BottomRight }
    public enum AlertFormShowingEffect { FadeIn, SlideHorizontal, SlideVertical, MoveHorizontal, MoveVertical }

    public delegate void AlertFormEventHandler(object sender, AlertFormEventArgs e);
    public delegate void AlertButtonClickEventHandler(object sender, AlertButtonClickEventArgs e);

    public partial class AlertInfo
    {
        public AlertInfo(string caption, string text) { Caption = caption; Text = text; }
        public AlertInfo(string caption, string text, Image image) : this(caption, text) { Image = image; }
        public string Caption { get; set; }
        public string Text { get; set; }
        public Image Image { get; set; }
        public object Tag { get; set; }
    }

    public partial class AlertButton
    {
        public AlertButton() { }
        public AlertButton(Image image) { Image = image; }
        public string Name { get; set; }
        public string Hint { get; set; }
        public Image Image { get; set; }
    }

    public partial class AlertButtonCollection : Collection<AlertButton> { }

    public partial class AlertFormEventArgs : EventArgs
    {
        public AlertFormEventArgs(AlertForm form) { AlertForm = form; }
        public AlertForm AlertForm { get; }
    }

    public partial class AlertButtonClickEventArgs : EventArgs
    {
        public AlertButtonClickEventArgs(AlertButton button, AlertInfo info) { Button = button; Info = info; }
        public AlertButton Button { get; }
        public string ButtonName => Button?.Name;
        public AlertInfo Info { get; }
    }

    /// <summary>The plain window an AlertControl shows: caption, text (HTML tags stripped) and a row of the control's buttons.</summary>
    public partial class AlertForm : Form
    {
        public AlertForm(AlertInfo info)
        {
            Info = info;
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            TopMost = true;
            Text = info.Caption;
            Size = new Size(320, 120);
            // Tags are stripped and <br> becomes a line break whatever AllowHtmlText says, unlike
            // DevExpress, which formats the tags when AllowHtmlText is on and shows the raw text
            // when it is off.
            Controls.Add(TextLabel = new Label { Dock = DockStyle.Fill, Text = System.Text.RegularExpressions.Regex.Replace(info.Text ?? "", "<br>", "\n").Replace("\r", "") });
            TextLabel.Text = System.Text.RegularExpressions.Regex.Replace(TextLabel.Text, "<.*?>", "");
            Controls.Add(ButtonPanel = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 28 });
        }
        public AlertInfo Info { get; }
        public double OpacityLevel { get => Opacity; set => Opacity = value; }
        internal readonly Label TextLabel;
        internal readonly FlowLayoutPanel ButtonPanel;
    }

    public partial class AlertControl : Component
    {
        public bool AllowHotTrack { get; set; }
        public bool AllowHtmlText { get; set; }
        public int AutoFormDelay { get; set; } = 7000;
        public bool AutoHeight { get; set; }
        public AlertFormLocation FormLocation { get; set; } = AlertFormLocation.BottomRight;
        public AlertFormShowingEffect FormShowingEffect { get; set; }
        public bool ShowPinButton { get; set; }
        public AlertButtonCollection Buttons { get; } = new AlertButtonCollection();
        public event AlertFormEventHandler BeforeFormShow;
        public event AlertButtonClickEventHandler ButtonClick;

        /// <summary>Shows the alert in a plain window at the chosen corner of the screen and closes it after AutoFormDelay ms.</summary>
        public void Show(Form owner, AlertInfo info)
        {
            var form = new AlertForm(info);
            BeforeFormShow?.Invoke(this, new AlertFormEventArgs(form));
            foreach (var button in Buttons.ToList())
            {
                var b = new Button { Text = button.Hint ?? button.Name, AutoSize = true };
                b.Click += (s, e) => ButtonClick?.Invoke(this, new AlertButtonClickEventArgs(button, info));
                form.ButtonPanel.Controls.Add(b);
            }
            var area = (owner != null ? Screen.FromControl(owner) : Screen.PrimaryScreen).WorkingArea;
            // Every alert is placed at the very corner of the working area, so several alerts open
            // at once cover each other, unlike DevExpress, which stacks them.
            int x = FormLocation == AlertFormLocation.TopLeft || FormLocation == AlertFormLocation.BottomLeft ? area.Left : area.Right - form.Width;
            int y = FormLocation == AlertFormLocation.TopLeft || FormLocation == AlertFormLocation.TopRight ? area.Top : area.Bottom - form.Height;
            form.Location = new Point(x, y);
            if (AutoFormDelay > 0)
            {
                // The timer closes the window after AutoFormDelay even while the mouse is over it,
                // unlike DevExpress, which keeps a hovered alert open; FormShowingEffect is not
                // applied and the window simply appears.
                var timer = new Timer { Interval = AutoFormDelay };
                timer.Tick += (s, e) => { timer.Dispose(); if (!form.IsDisposed) form.Close(); };
                form.Shown += (s, e) => timer.Start();
            }
            if (owner != null && !owner.IsDisposed) form.Show(owner); else form.Show();
        }
    }
}
