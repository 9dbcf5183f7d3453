// Minimal declarations of other helpers' types that the XtraBars/XtraLayout/XtraScheduler stand-ins use (deleted at merge: the
// owners' declarations win). No logic beyond what the members need to exist.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum Locations { Default, Left, Top, Right, Bottom }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }

    public partial class AppearanceObject { }

    public partial class LayoutAllowEventArgs : EventArgs
    {
        public LayoutAllowEventArgs(string previousVersion) { }
        public bool Allow { get; set; } = true;
    }

    public partial class LayoutUpgradeEventArgs : LayoutAllowEventArgs
    {
        public LayoutUpgradeEventArgs(string previousVersion, System.Collections.IEnumerable newHiddenItems) : base(previousVersion) { }
    }
}

namespace DevExpress.Utils.Menu
{
    public partial class DXMenuItem
    {
        public DXMenuItem() { }
        public DXMenuItem(string caption, EventHandler click) { Caption = caption; Click += click; }
        public string Caption { get; set; }
        public Image Image { get; set; }
        public bool Enabled { get; set; } = true;
        public bool BeginGroup { get; set; }
        public event EventHandler Click;
        public void GenerateClickEvent() => Click?.Invoke(this, EventArgs.Empty);
    }

    public partial class DXMenuItemCollection : Collection<DXMenuItem> { }

    public partial class DXSubMenuItem : DXMenuItem
    {
        public DXMenuItemCollection Items { get; } = new DXMenuItemCollection();
    }

    public partial class DXPopupMenu : DXSubMenuItem
    {
        public void ShowPopup(Control control, Point pos) { }
    }
}

namespace DevExpress.XtraEditors
{
    public partial class XtraForm : Form { }

    public partial class CheckedListBoxControl : Control
    {
        public bool CheckOnClick { get; set; }
        public System.Collections.Generic.List<int> CheckedIndices { get; } = new System.Collections.Generic.List<int>();
        public void CheckAll() { }
        public void UnCheckAll() { }
        public Controls.CheckedListBoxItemCollection Items { get; } = new Controls.CheckedListBoxItemCollection();
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public partial class CheckedListBoxItem
    {
        public CheckedListBoxItem(object value, bool isChecked) { }
        public object Value { get; set; }
        public CheckState CheckState { get; set; }
    }

    public partial class CheckedListBoxItemCollection
    {
        public int Count => 0;
        public object this[int index] => null;
        public void Clear() { }
        public int Add(object item, bool isChecked) => 0;
    }
}

namespace DevExpress.XtraEditors.Repository
{
    public partial class RepositoryItemTimeEdit { }
}
