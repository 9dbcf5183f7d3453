// dxrich's needs from other owners' namespaces (declarations only; deleted at merge in favour of the owners' types).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }
    public partial class BarShortcut { public BarShortcut(Keys key) { } }
    public partial class LinkPersistInfo { public LinkPersistInfo(BarItem item) { } public LinkPersistInfo(BarItem item, bool beginGroup) { } }
    public partial class LinksInfo : System.Collections.CollectionBase { public void AddRange(LinkPersistInfo[] items) { } }
    public partial class BarItemLink { public string Caption { get; } }
    public partial class BarItemLinkCollection : System.Collections.CollectionBase
    {
        public BarItemLinkCollection() { }
        public BarItemLink this[int index] => null;
        public void Add(BarItem item) { }
        public void Remove(BarItemLink link) { }
    }
    public partial class BarItem : Component
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public string Caption { get; set; }
        public BarShortcut ItemShortcut { get; set; }
        public BarItemVisibility Visibility { get; set; }
        public BarItemPaintStyle PaintStyle { get; set; }
    }
    public partial class BarButtonItem : BarItem { }
    public partial class BarCheckItem : BarItem { }
    public partial class BarSubItem : BarItem { public LinksInfo LinksPersistInfo { get; } = new LinksInfo(); }
}

namespace DevExpress.XtraBars.Ribbon
{
    public partial class RibbonPageGroupCollection : System.Collections.CollectionBase { public void AddRange(RibbonPageGroup[] groups) { } }
    public partial class RibbonPage : Component
    {
        public string Name { get; set; }
        public bool Visible { get; set; }
        public RibbonPageGroupCollection Groups { get; } = new RibbonPageGroupCollection();
    }
    public partial class RibbonPageGroup : Component
    {
        public string Name { get; set; }
        public bool Visible { get; set; }
        public DevExpress.Utils.DefaultBoolean CaptionButtonVisible { get; set; }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }
}

