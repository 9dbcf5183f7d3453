// Stand-in for Infragistics.Win.UltraWinEditors: UltraTextEditor is a WinForms TextBox (text, MaxLength, ReadOnly and selection
// are the TextBox's); UltraPictureBox is a PictureBox. Appearances and border settings are plain properties.
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    public partial class UltraTextEditor : TextBox
    {
        public Appearance Appearance { get; set; } = new Appearance();
    }

    public partial class UltraPictureBox : PictureBox
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public Color BorderShadowColor { get; set; }
        public new UIElementBorderStyle BorderStyle { get; set; }
    }
}
