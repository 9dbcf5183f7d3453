// Stand-in for Infragistics.Win.Misc: UltraButton is a WinForms Button (click, dialog result, text and image are the Button's);
// appearance and styling settings are plain properties.
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
    public partial class UltraButton : Button
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public Color BackColorInternal { get; set; }
        public UIElementButtonStyle ButtonStyle { get; set; }
        public Size ImageSize { get; set; }
        public bool ShowFocusRect { get; set; }
        public bool ShowOutline { get; set; }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
    }
}
