// Stand-in needs of the grid helper: the minimum of other namespaces' DevExpress types that XtraGrid/XtraTreeList/XtraPrinting
// use (owners: dxutil for Utils/Data/Drawing, dxedit for XtraEditors). Deleted at merge; the owners' declarations win.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public partial class AppearanceObject
    {
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color ForeColor { get; set; }
        public Font Font { get; set; }
    }
    public partial class DXMouseEventArgs : MouseEventArgs
    {
        public DXMouseEventArgs(MouseButtons buttons, int clicks, int x, int y, int delta) : base(buttons, clicks, x, y, delta) { }
    }
    public partial class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";
    }
    public partial class OptionsLayoutBase
    {
        public static OptionsLayoutBase FullLayout => new OptionsLayoutBase();
    }
    public partial class OptionsLayoutGrid : OptionsLayoutBase { }
}

namespace DevExpress.Utils.Menu
{
    public partial class DXMenuItem { }
    public partial class DXMenuItemCollection : System.Collections.ObjectModel.Collection<DXMenuItem> { }
    public partial class DXSubMenuItem : DXMenuItem
    {
        public DXMenuItemCollection Items { get; } = new DXMenuItemCollection();
    }
    public partial class DXPopupMenu : DXSubMenuItem { }
    public partial class MenuManagerHelper
    {
        public static MenuManagerHelper StandardEx => null;
        public void ShowPopupMenu(DXPopupMenu menu, Control control, Point pos) { }
    }
}

namespace DevExpress.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
    public enum CustomSummaryProcess { Start, Calculate, Finalize }
    public partial class CustomSummaryEventArgs : EventArgs
    {
        public object Item { get; set; }
        public CustomSummaryProcess SummaryProcess { get; set; }
        public object TotalValue { get; set; }
    }
    public delegate void CustomSummaryEventHandler(object sender, CustomSummaryEventArgs e);
    public partial class RowDeletedEventArgs : EventArgs
    {
        public RowDeletedEventArgs(int rowHandle, object row) { }
        public int RowHandle { get; }
    }
    public delegate void RowDeletedEventHandler(object sender, RowDeletedEventArgs e);
}

namespace DevExpress.Drawing
{
    public enum DXGraphicsUnit { World, Display, Pixel, Point, Inch, Document, Millimeter }
    public partial class DXFont { }
}

namespace DevExpress.XtraEditors.Repository
{
    public partial class RepositoryItem : System.ComponentModel.Component
    {
        public bool ReadOnly { get; set; }
    }
    public partial class RepositoryItemCollection : System.Collections.ObjectModel.Collection<RepositoryItem> { }
}

namespace DevExpress.XtraEditors
{
    public partial class BaseEdit : Control { }
}

namespace DevExpress.Data
{
    public partial class SelectionChangedEventArgs : EventArgs
    {
        public SelectionChangedEventArgs(System.ComponentModel.CollectionChangeAction action, int controllerRow) { }
    }
    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);
}
