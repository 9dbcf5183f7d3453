// Stand-in for Infragistics.Win (the shared part of the Infragistics Windows Forms controls): appearances, the embeddable
// editors a grid cell edits through, UI elements for hit-testing, and the shared enums. Appearances are plain settings; the
// editors select and replace text in the text box a grid cell is being edited in.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
    public enum Alpha { Default, UseAlphaLevel, Opaque, Transparent }
    public enum AutoCompleteMode { Default, None, Append, Suggest, SuggestAppend }
    public enum GradientStyle { Default, None, Vertical, Horizontal }
    public enum HAlign { Default, Left, Center, Right }
    public enum VAlign { Default, Top, Middle, Bottom }
    public enum TextTrimming { Default, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }
    public enum UIElementBorderStyle { Default, None, Dotted, Solid, Inset, Raised }
    public enum UIElementButtonStyle { Default, Button, Flat, Office2003Button }

    /// <summary>Font settings of an appearance; the *AsString forms take "True"/"False"/"Default".</summary>
    public partial class FontData
    {
        public DefaultableBoolean Bold { get; set; }
        public DefaultableBoolean Italic { get; set; }
        public string Name { get; set; }
        public float SizeInPoints { get; set; }
        public string BoldAsString { get => Bold.ToString(); set => Bold = Parse(value); }
        public string ItalicAsString { get => Italic.ToString(); set => Italic = Parse(value); }

        private static DefaultableBoolean Parse(string s) =>
            Enum.TryParse(s, true, out DefaultableBoolean b) ? b : DefaultableBoolean.Default;
    }

    public partial class Appearance
    {
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public Color BorderColor { get; set; }
        public Color BorderColor2 { get; set; }
        public Color ForeColor { get; set; }
        public FontData FontData { get; } = new FontData();
        public Image ImageBackground { get; set; }
        public object Image { get; set; }
        public HAlign ImageHAlign { get; set; }
        public VAlign ImageVAlign { get; set; }
        public HAlign TextHAlign { get; set; }
        public VAlign TextVAlign { get; set; }
        public TextTrimming TextTrimming { get; set; }
        public Alpha ThemedElementAlpha { get; set; }
        public Alpha ForegroundAlpha { get; set; }
        public short AlphaLevel { get; set; }
    }

    /// <summary>An editor a grid column edits and shows its cells with. While a cell is in edit mode, <see cref="EditBox"/> is the
    /// text box it is edited in, and the selection members act on it.</summary>
    public partial class EmbeddableEditorBase
    {
        protected internal TextBoxBase EditBox { get; set; }
        public virtual bool SupportsSelectableText => EditBox != null;
        public int TextLength => EditBox?.TextLength ?? 0;
        public int SelectionStart { get => EditBox?.SelectionStart ?? 0; set { if (EditBox != null) EditBox.SelectionStart = value; } }
        public int SelectionLength { get => EditBox?.SelectionLength ?? 0; set { if (EditBox != null) EditBox.SelectionLength = value; } }
        public string SelectedText { get => EditBox?.SelectedText ?? ""; set { if (EditBox != null) EditBox.SelectedText = value; } }
    }

    public partial class EditorWithText : EmbeddableEditorBase { }
    public partial class EditorWithMask : EmbeddableEditorBase { }

    /// <summary>Shows a cell's image (Image or image bytes) instead of text.</summary>
    public partial class EmbeddableImageRenderer : EmbeddableEditorBase
    {
        public override bool SupportsSelectableText => false;
    }

    /// <summary>The text box an Infragistics editor edits in.</summary>
    public partial class EmbeddableTextBoxWithUIPermissions : TextBox { }

    /// <summary>A part of a control under the mouse; its contexts are the objects it shows (a grid cell and row, a tree node).</summary>
    public partial class UIElement
    {
        private readonly object[] contexts;
        private readonly Func<Point, UIElement> hitTest;

        public UIElement(params object[] contexts) { this.contexts = contexts ?? new object[0]; }
        internal UIElement(Func<Point, UIElement> hitTest) : this() { this.hitTest = hitTest; }

        public object GetContext(Type type) =>
            type.IsInstanceOfType(this) ? this : contexts.FirstOrDefault(c => c != null && type.IsInstanceOfType(c));

        public UIElement ElementFromPoint(Point point) => hitTest?.Invoke(point);
    }

    public partial class UIElementEventArgs : EventArgs
    {
        public UIElementEventArgs(UIElement element) { Element = element; }
        public UIElement Element { get; }
    }
}

namespace Infragistics.Win.UltraWinScrollBar
{
    public enum ScrollBarArrowStyle { Default, BothAtLeftTop, BothAtRightBottom, Standard }

    public partial class ScrollBarLook
    {
        public ScrollBarArrowStyle ScrollBarArrowStyle { get; set; }
    }

    /// <summary>The vertical scroll bar of a control, as a UI element.</summary>
    public partial class VerticalScrollbarUIElement : UIElement { }
}

namespace Infragistics.Win.SupportDialogs.FilterUIProvider
{
    /// <summary>The advanced row-filter dialog a grid can use; filtering itself is the grid's.</summary>
    public partial class UltraGridFilterUIProvider : System.ComponentModel.Component { }
}
