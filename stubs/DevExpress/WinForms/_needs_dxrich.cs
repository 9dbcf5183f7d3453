// dxrich's needs from other owners' namespaces (declarations only; deleted at merge in favour of the owners' types).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils.Behaviors
{
    public abstract partial class Behavior
    {
        protected abstract Behavior Clone();
        protected internal virtual void OnAttach(object source) { }
        protected internal virtual void OnDetach() { }
    }
    public partial class BehaviorManager : Component
    {
        public static void Register<TControl, TBehavior, TSource>(Func<TControl, TSource> factory) { }
    }
}

namespace DevExpress.Utils.Menu
{
    public partial class DXMenuItem
    {
        public DXMenuItem() { }
        public DXMenuItem(string caption) { }
        public DXMenuItem(string caption, EventHandler click) { }
        public DXMenuItem(string caption, EventHandler click, Image image) { }
        public string Caption { get; set; }
        public bool Enabled { get; set; }
        public bool Visible { get; set; }
        public bool BeginGroup { get; set; }
        public void GenerateClickEvent() { }
    }
    public partial class DXMenuItemCollection : System.Collections.CollectionBase { public void Add(DXMenuItem item) { } }
    public partial class DXSubMenuItem : DXMenuItem
    {
        public DXSubMenuItem() { }
        public DXSubMenuItem(string caption) { }
        public DXMenuItemCollection Items { get; } = new DXMenuItemCollection();
    }
    public partial class DXPopupMenu : DXSubMenuItem { }
}

namespace DevExpress.Drawing
{
    public partial class DXImage { }
}

namespace DevExpress.Drawing.Printing
{
    public enum DXPaperKind { A4, A5 }
}

namespace DevExpress.XtraBars
{
    public partial class BarItem : Component { }
    public partial class BarButtonItem : BarItem { }
    public partial class BarCheckItem : BarItem { }
    public partial class BarSubItem : BarItem { }
    public partial class BarItemLinkCollection { public BarItemLinkCollection() { } }
}

namespace DevExpress.XtraBars.Ribbon
{
    public partial class RibbonPage : Component { }
    public partial class RibbonPageGroup : Component { }
}

namespace DevExpress.XtraEditors
{
    public partial class TextEdit : Control { }
    public partial class MemoEdit : TextEdit { }
}
