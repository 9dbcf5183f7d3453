// Stand-in declarations that the XtraEditors stand-in needs from types other helpers own (deleted at merge; the owners' declarations win).
using System;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum HorzAlignment { Default, Near, Center, Far }
    public partial class AppearanceObject { }
    public partial class HyperlinkClickEventArgs : EventArgs { public string Link { get; set; } public string Text { get; set; } }
    public partial class ToolTipController : System.ComponentModel.Component { }
}

namespace DevExpress.Utils.Svg { public partial class SvgImage { } }
namespace DevExpress.Utils.Html { public partial class DxHtmlElementMouseEventArgs : EventArgs { } }
namespace DevExpress.Utils.Win { public interface IPopupControl { Control PopupWindow { get; } } }
namespace DevExpress.LookAndFeel { public partial class UserLookAndFeel { } }

namespace DevExpress.Data.Mask
{
    public abstract partial class MaskManager
    {
        public abstract void SetInitialEditValue(object initialEditValue);
        public abstract object GetCurrentEditValue();
    }
}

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
