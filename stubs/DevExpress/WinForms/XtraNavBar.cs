// Stand-in for DevExpress.XtraNavBar (WinForms): a navigation bar over a Panel that shows the active group's links
// as flat buttons. Pressing a link selects it, raises the item's LinkPressed and the bar's Click; CustomDrawLink
// handlers choose each link's image. Appearance and view settings are plain properties.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraNavBar.ViewInfo;

namespace DevExpress.XtraNavBar
{
    public enum LinkSelectionModeType { None, OneInGroup, OneInControl }
    public enum NavBarGroupStyle { Default, SmallIconsText, LargeIconsText, SmallIconsList, LargeIconsList, ControlContainer }
    public enum NavBarViewKind { Default, ExplorerBar, NavigationPane, SideBar }
    public enum SkinExplorerBarViewScrollStyle { Default, Button, ScrollBar }

    public delegate void NavBarLinkEventHandler(object sender, NavBarLinkEventArgs e);

    public partial class NavBarLinkEventArgs : EventArgs
    {
        public NavBarLinkEventArgs(NavBarItemLink link) { Link = link; }
        public NavBarItemLink Link { get; }
    }

    public partial class NavBarAppearances
    {
        public AppearanceObject Background { get; } = new AppearanceObject();
        public AppearanceObject GroupHeader { get; } = new AppearanceObject();
        public AppearanceObject GroupHeaderActive { get; } = new AppearanceObject();
        public AppearanceObject Hint { get; } = new AppearanceObject();
        public AppearanceObject NavigationPaneHeader { get; } = new AppearanceObject();
    }

    public partial class NavPaneOptions
    {
        public int ExpandedWidth { get; set; }
        public bool ShowExpandButton { get; set; } = true;
        public bool ShowOverflowButton { get; set; } = true;
        public bool ShowOverflowPanel { get; set; } = true;
        public bool ShowSplitter { get; set; } = true;
    }

    public partial class NavBarItemImageOptions
    {
        public int LargeImageIndex { get; set; } = -1;
        public Size LargeImageSize { get; set; }
        public Size SmallImageSize { get; set; }
        public Image LargeImage { get; set; }
    }

    public abstract partial class NavElement : Component
    {
        string caption = "";
        public string Caption { get => caption; set { caption = value ?? ""; NavBar?.RefreshLinks(); } }
        public string Name { get; set; }
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        internal NavBarControl NavBar { get; set; }
    }

    public partial class NavBarItem : NavElement
    {
        public NavBarItem() { }
        public event NavBarLinkEventHandler LinkPressed;
        public NavBarItemImageOptions ImageOptions { get; } = new NavBarItemImageOptions();
        public Image LargeImage { get => ImageOptions.LargeImage; set { ImageOptions.LargeImage = value; NavBar?.RefreshLinks(); } }
        public bool Enabled { get; set; } = true;
        internal readonly List<NavBarItemLink> links = new List<NavBarItemLink>();
        public ReadOnlyCollection<NavBarItemLink> Links => links.AsReadOnly();
        internal void RaiseLinkPressed(NavBarItemLink link) { LinkPressed?.Invoke(this, new NavBarLinkEventArgs(link)); }
    }

    public partial class NavBarItemLink
    {
        public NavBarItemLink(NavBarItem item) { Item = item; item?.links.Add(this); }
        public NavBarItem Item { get; }
        public NavBarGroup Group { get; internal set; }
        public string Caption => Item?.Caption ?? "";
        public bool Visible { get; set; } = true;
    }

    public partial class NavLinkCollection : Collection<NavBarItemLink>
    {
        public new NavBarItemLink this[int index] { get => base[index]; set => base[index] = value; }
        readonly NavBarGroup group;
        internal NavLinkCollection(NavBarGroup group) { this.group = group; }
        public void AddRange(NavBarItemLink[] links) { foreach (var l in links) Add(l); }
        protected override void InsertItem(int index, NavBarItemLink item) { item.Group = group; base.InsertItem(index, item); group.NavBar?.RefreshLinks(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); group.NavBar?.RefreshLinks(); }
    }

    public partial class NavBarGroup : NavElement
    {
        int selectedIndex = -1;
        public NavBarGroup() { ItemLinks = new NavLinkCollection(this); }
        public NavLinkCollection ItemLinks { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceBackground { get; } = new AppearanceObject();
        public bool Expanded { get; set; }
        public NavBarGroupStyle GroupStyle { get; set; }
        public bool NavigationPaneVisible { get; set; } = true;
        public int SelectedLinkIndex { get => selectedIndex; set { selectedIndex = value; NavBar?.RefreshLinks(); } }
        public NavBarItemLink SelectedLink { get => selectedIndex >= 0 && selectedIndex < ItemLinks.Count ? ItemLinks[selectedIndex] : null; set => SelectedLinkIndex = value == null ? -1 : ItemLinks.IndexOf(value); }
    }

    public partial class NavGroupCollection : Collection<NavBarGroup>
    {
        public new NavBarGroup this[int index] { get => base[index]; set => base[index] = value; }
        readonly NavBarControl owner;
        internal NavGroupCollection(NavBarControl owner) { this.owner = owner; }
        public void AddRange(NavBarGroup[] groups) { foreach (var g in groups) Add(g); }
        protected override void InsertItem(int index, NavBarGroup item) { item.NavBar = owner; foreach (var l in item.ItemLinks) if (l.Item != null) l.Item.NavBar = owner; base.InsertItem(index, item); owner.RefreshLinks(); }
    }

    public partial class NavItemCollection : Collection<NavBarItem>
    {
        public new NavBarItem this[int index] { get => base[index]; set => base[index] = value; }
        readonly NavBarControl owner;
        internal NavItemCollection(NavBarControl owner) { this.owner = owner; }
        public void AddRange(NavBarItem[] items) { foreach (var i in items) Add(i); }
        protected override void InsertItem(int index, NavBarItem item) { item.NavBar = owner; base.InsertItem(index, item); }
    }

    public partial class NavBarControl : Panel, ISupportInitialize
    {
        readonly FlowLayoutPanel linkPanel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, WrapContents = false, AutoScroll = true, BackColor = Color.Transparent };
        NavBarGroup activeGroup;
        bool initializing;
        NavBarItemLink hotLink;

        public NavBarControl()
        {
            Groups = new NavGroupCollection(this);
            Items = new NavItemCollection(this);
            Controls.Add(linkPanel);
        }

        public event CustomDrawNavBarElementEventHandler CustomDrawLink;
        public NavGroupCollection Groups { get; }
        public NavItemCollection Items { get; }
        public NavBarAppearances Appearance { get; } = new NavBarAppearances();
        /// <summary>
        /// These options are only stored. No expand button, overflow panel or splitter of a
        /// navigation pane is drawn here.
        /// </summary>
        public NavPaneOptions OptionsNavPane { get; } = new NavPaneOptions();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public NavBarGroup ActiveGroup { get => activeGroup ?? Groups.FirstOrDefault(); set { activeGroup = value; RefreshLinks(); } }
        public new DevExpress.XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public bool ExplorerBarShowGroupButtons { get; set; } = true;
        public bool HideGroupCaptions { get; set; }
        public object LargeImages { get; set; }
        public LinkSelectionModeType LinkSelectionMode { get; set; }
        public NavBarViewKind PaintStyleKind { get; set; }
        /// <summary>
        /// No hints are shown here, whatever ShowGroupHint and the Hint appearance say.
        /// </summary>
        public bool ShowGroupHint { get; set; } = true;
        public SkinExplorerBarViewScrollStyle SkinExplorerBarViewScrollStyle { get; set; }
        public BaseViewInfoRegistrator View { get; set; }

        public void BeginInit() => initializing = true;
        public void EndInit() { initializing = false; RefreshLinks(); }
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); RefreshLinks(); }

        Image ImageFromList(int index)
        {
            if (index < 0) return null;
            if (LargeImages is ImageList il) return index < il.Images.Count ? il.Images[index] : null;
            if (LargeImages is ImageCollection ic) return ic.Images[index];
            return null;
        }

        Image LinkImage(NavBarItemLink link, NavBarGroup group)
        {
            var state = link == group.SelectedLink ? ObjectState.Pressed : link == hotLink ? ObjectState.Hot : ObjectState.Normal;
            var e = new CustomDrawNavBarElementEventArgs(new NavLinkInfoArgs(link) { State = state }, link.Caption,
                link.Item?.LargeImage ?? ImageFromList(link.Item?.ImageOptions.LargeImageIndex ?? -1));
            // Handlers can only choose the image here. Handled and a changed Caption are ignored,
            // and no graphics are passed. DevExpress lets a handler paint the link itself and
            // skips its own painting when Handled is set.
            CustomDrawLink?.Invoke(this, e);
            return e.Image;
        }

        /// <summary>Rebuilds the buttons of the active group's links.</summary>
        internal void RefreshLinks()
        {
            if (initializing) return;
            linkPanel.SuspendLayout();
            foreach (Control c in linkPanel.Controls.Cast<Control>().ToList()) { linkPanel.Controls.Remove(c); c.Dispose(); }
            // Only the active group is shown and no group headers are drawn, so users cannot
            // switch groups here. DevExpress draws every group's header, and Expanded, GroupStyle,
            // PaintStyleKind and View, which are only stored here, shape what it paints.
            var group = ActiveGroup;
            if (group != null)
            {
                if (!HideGroupCaptions && !string.IsNullOrEmpty(group.Caption)) linkPanel.Controls.Add(new Label { Text = group.Caption, AutoSize = true, Font = new Font(Font, FontStyle.Bold) });
                foreach (var link in group.ItemLinks.Where(l => l.Visible && l.Item != null && l.Item.Visible))
                {
                    var b = new Button { Text = link.Caption, FlatStyle = FlatStyle.Flat, AutoSize = true, Image = LinkImage(link, group), TextImageRelation = TextImageRelation.ImageBeforeText, ForeColor = ForeColor, BackColor = Color.Transparent, Enabled = link.Item.Enabled, Tag = link };
                    b.FlatAppearance.BorderSize = 0;
                    var l = link;
                    b.Click += (s, e) => PressLink(l);
                    b.MouseEnter += (s, e) => { hotLink = l; b.Image = LinkImage(l, group); };
                    b.MouseLeave += (s, e) => { hotLink = null; b.Image = LinkImage(l, group); };
                    linkPanel.Controls.Add(b);
                }
            }
            linkPanel.ResumeLayout();
        }

        /// <summary>A user's press of a link: selects it (OneInGroup), raises the item's LinkPressed, then the bar's Click.</summary>
        public void PressLink(NavBarItemLink link)
        {
            if (link?.Item == null) return;
            // OneInControl acts like OneInGroup here: selecting a link leaves other groups'
            // selected links as they were. In that mode DevExpress keeps only one link selected
            // across the whole control.
            if (LinkSelectionMode != LinkSelectionModeType.None && link.Group != null) link.Group.SelectedLink = link;
            link.Item.RaiseLinkPressed(link);
            OnClick(EventArgs.Empty);
        }
    }
}

namespace DevExpress.XtraNavBar.ViewInfo
{
    public delegate void CustomDrawNavBarElementEventHandler(object sender, CustomDrawNavBarElementEventArgs e);

    public partial class NavLinkInfoArgs : ObjectInfoArgs
    {
        public NavLinkInfoArgs(NavBarItemLink link) { Link = link; }
        public NavBarItemLink Link { get; }
    }

    public partial class CustomDrawNavBarElementEventArgs : EventArgs
    {
        public CustomDrawNavBarElementEventArgs(ObjectInfoArgs objectInfo, string caption, Image image) { ObjectInfo = objectInfo; Caption = caption; Image = image; }
        public ObjectInfoArgs ObjectInfo { get; }
        public string Caption { get; set; }
        public Image Image { get; set; }
        public bool Handled { get; set; }
    }

    public partial class BaseViewInfoRegistrator { }
    public partial class UltraFlatExplorerBarViewInfoRegistrator : BaseViewInfoRegistrator { }
}
