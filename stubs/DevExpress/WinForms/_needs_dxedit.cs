// Stand-in declarations that the XtraEditors stand-in needs from types other helpers own (deleted at merge; the owners' declarations win).
using System;
using System.Windows.Forms;

namespace DevExpress.XtraGrid
{
    public partial class GridControl : Control
    {
        public object DataSource { get; set; }
        public DevExpress.XtraGrid.Views.Base.BaseView MainView { get; set; }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public partial class BaseView : System.ComponentModel.Component { }
    public partial class ColumnView : BaseView { }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public partial class GridView : DevExpress.XtraGrid.Views.Base.ColumnView
    {
        public object GetFocusedRow() => null;
        public void ApplyFindFilter(string text) { }
        public event EventHandler DoubleClick;
    }
}
