// Stand-in for DevExpress.Utils (WinForms): appearances, text options, default booleans, tooltips, image collections,
// format info, layout options and the small helper types 004 names. Cosmetic settings are plain properties; images are
// blank placeholders of the size asked.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True = 0, False = 1, Default = 2 }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum Locations { Default, Left, Top, Right, Bottom }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum ToolTipAnchor { Default, Object, Cursor }
    public enum ToolTipIconType { None, Application, Asterisk, Error, Exclamation, Hand, Information, Question, Warning, WindLogo }

    public partial class TextOptions
    {
        public HorzAlignment HAlignment { get; set; }
        public VertAlignment VAlignment { get; set; }
        public WordWrap WordWrap { get; set; }
    }

    public partial class AppearanceOptions
    {
        public bool UseBackColor { get; set; }
        public bool UseBorderColor { get; set; }
        public bool UseFont { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseImage { get; set; }
        public bool UseTextOptions { get; set; }
    }

    /// <summary>Cosmetic settings of a control part: plain values.</summary>
    public partial class AppearanceObject
    {
        public AppearanceObject() { }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color BorderColor { get; set; }
        public Color ForeColor { get; set; }
        Font font;
        public Font Font { get => font ?? Control.DefaultFont; set => font = value; }
        public FontStyle FontStyleDelta { get; set; }
        public Image Image { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
        /// <summary>
        /// BeginUpdate and EndUpdate are empty here, and nothing in this stub listens for changes,
        /// whereas DevExpress gathers the changes made between them into one change notification.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }

    public partial class SerializableAppearanceObject : AppearanceObject { }

    public partial class FormatInfo
    {
        public string FormatString { get; set; } = "";
        public FormatType FormatType { get; set; }
    }

    public partial class KeyShortcut
    {
        public KeyShortcut() { }
        public KeyShortcut(Keys key) { Key = key; }
        public Keys Key { get; set; }
        public static implicit operator Keys(KeyShortcut k) => k?.Key ?? Keys.None;
    }

    public partial class DXMouseEventArgs : MouseEventArgs
    {
        public DXMouseEventArgs(MouseButtons button, int clicks, int x, int y, int delta) : base(button, clicks, x, y, delta) { }
        public bool Handled { get; set; }
    }

    public delegate void HyperlinkClickEventHandler(object sender, HyperlinkClickEventArgs e);

    public partial class HyperlinkClickEventArgs : EventArgs
    {
        public string Link { get; set; }
        public string Text { get; set; }
        public MouseEventArgs MouseArgs { get; set; }
    }

    public partial class OptionsLayoutBase
    {
        public static OptionsLayoutBase FullLayout => new OptionsLayoutBase();
    }

    public partial class OptionsColumnLayout
    {
        public bool AddNewColumns { get; set; } = true;
        public bool RemoveOldColumns { get; set; } = true;
        public bool StoreAllOptions { get; set; }
    }

    public partial class OptionsLayoutGrid : OptionsLayoutBase
    {
        public OptionsColumnLayout Columns { get; } = new OptionsColumnLayout();
        public bool StoreAllOptions { get; set; }
        public bool StoreAppearance { get; set; }
        public bool StoreFormatRules { get; set; }
        public bool StoreVisualOptions { get; set; } = true;
    }

    public partial class LayoutAllowEventArgs : EventArgs
    {
        public LayoutAllowEventArgs(string previousVersion) { PreviousVersion = previousVersion; }
        public string PreviousVersion { get; }
        public bool Allow { get; set; } = true;
    }

    public partial class LayoutUpgradeEventArgs : LayoutAllowEventArgs
    {
        public LayoutUpgradeEventArgs(string previousVersion, System.Collections.IEnumerable newHiddenItems) : base(previousVersion) { NewHiddenItems = newHiddenItems as List<object> ?? new List<object>(); if (newHiddenItems != null && NewHiddenItems.Count == 0) foreach (var o in newHiddenItems) NewHiddenItems.Add(o); }
        public List<object> NewHiddenItems { get; }
    }

    // ---- tooltips ----
    public partial class ToolTipControlInfo
    {
        public ToolTipControlInfo() { }
        public ToolTipControlInfo(object obj, string text) { Object = obj; Text = text; }
        public ToolTipControlInfo(object obj, string text, string title) : this(obj, text) { Title = title; }
        public object Object { get; set; }
        public string Text { get; set; }
        public string Title { get; set; }
    }

    public partial class SuperToolTip { }

    public partial class ToolTipControllerGetActiveObjectInfoEventArgs : EventArgs
    {
        public ToolTipControllerGetActiveObjectInfoEventArgs(Control control, object obj, ToolTipControlInfo info, Point controlMousePosition)
        { SelectedControl = control; SelectedObject = obj; Info = info; ControlMousePosition = controlMousePosition; }
        public Control SelectedControl { get; }
        public object SelectedObject { get; set; }
        public ToolTipControlInfo Info { get; set; }
        public Point ControlMousePosition { get; }
    }

    public delegate void ToolTipControllerGetActiveObjectInfoEventHandler(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e);

    /// <summary>Tooltips through a WinForms ToolTip.</summary>
    public partial class ToolTipController : Component
    {
        static ToolTipController defaultController;
        readonly ToolTip tip = new ToolTip();
        public ToolTipController() { }
        public ToolTipController(IContainer container) : this() { container?.Add(this); }
        public static ToolTipController DefaultController => defaultController ?? (defaultController = new ToolTipController());
        /// <summary>
        /// Raised only when a caller invokes ShowHint, whereas DevExpress raises it itself as the
        /// mouse moves over controls that use the controller.
        /// </summary>
        public event ToolTipControllerGetActiveObjectInfoEventHandler GetActiveObjectInfo;
        public void SetToolTip(Control control, string text) => tip.SetToolTip(control, text);
        /// <summary>Asks the GetActiveObjectInfo handlers what to show for a control at a point and shows it (for controls to call on hover).</summary>
        public void ShowHint(Control control, Point controlMousePosition)
        {
            var e = new ToolTipControllerGetActiveObjectInfoEventArgs(control, null, null, controlMousePosition);
            GetActiveObjectInfo?.Invoke(this, e);
            if (e.Info != null && !string.IsNullOrEmpty(e.Info.Text)) tip.Show(e.Info.Text, control, controlMousePosition.X, controlMousePosition.Y + 16, tip.AutoPopDelay);
        }
        protected override void Dispose(bool disposing) { if (disposing) tip.Dispose(); base.Dispose(disposing); }
    }

    public partial class DefaultToolTipController : Component
    {
        public DefaultToolTipController() { }
        public DefaultToolTipController(IContainer container) : this() { container?.Add(this); }
        /// <summary>
        /// Empty: the value is dropped and tooltips stay plain text, whereas DevExpress turns HTML
        /// formatting of the control's tooltips on or off.
        /// </summary>
        public void SetAllowHtmlText(Control control, DefaultBoolean value) { }
    }

    // ---- image collections: placeholders of the collection's size ----
    public partial class ImageCollectionStreamer { }

    public partial class ImageCollectionImages : IEnumerable<Image>
    {
        readonly List<Image> list = new List<Image>();
        readonly List<string> keys = new List<string>();
        public int Count => list.Count;
        public Image this[int index] => index >= 0 && index < list.Count ? list[index] : null;
        public Image this[string key] { get { int i = keys.IndexOf(key); return i < 0 ? null : list[i]; } }
        public int Add(Image image) => Add(image, "");
        public int Add(Image image, string key) { list.Add(image); keys.Add(key ?? ""); return list.Count - 1; }
        public void Insert(int index, Image image, string key) { index = Math.Max(0, Math.Min(index, list.Count)); list.Insert(index, image); keys.Insert(index, key ?? ""); }
        public void SetKeyName(int index, string key) { if (index >= 0 && index < keys.Count) keys[index] = key; }
        public int IndexOfKey(string key) => keys.IndexOf(key);
        public void Clear() { list.Clear(); keys.Clear(); }
        public IEnumerator<Image> GetEnumerator() => list.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    public partial class ImageCollection : Component, ISupportInitialize
    {
        public ImageCollection() { }
        public ImageCollection(IContainer container) : this() { container?.Add(this); }
        public ImageCollectionImages Images { get; } = new ImageCollectionImages();
        public Size ImageSize { get; set; } = new Size(16, 16);
        /// <summary>
        /// Stored but never read, so Images stays as filled by AddImage and InsertGalleryImage,
        /// whereas DevExpress restores the collection's images from this stream.
        /// </summary>
        public ImageCollectionStreamer ImageStream { get; set; }
        public int AddImage(Image image) => Images.Add(image);
        public int AddImage(Image image, string key) => Images.Add(image, key);
        /// <summary>
        /// galleryName is ignored and name serves only as the key, and with no image a blank bitmap
        /// of ImageSize goes in, where DevExpress would load the named picture from its image
        /// gallery.
        /// </summary>
        public void InsertGalleryImage(string name, string galleryName, Image image, int index) => Images.Insert(index, image ?? new Bitmap(ImageSize.Width, ImageSize.Height), name);
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.Utils.Design
{
    public enum ImageSize { Any = 0, Small = 1, Size16x16 = 1, Small16x16 = 1, Large = 2, Size32x32 = 2, Large32x32 = 2 }
    public enum ImageType { Colored = 0, Colored16x16 = 0, GrayScaled = 1, Office2013 = 5 }
}

namespace DevExpress.Utils.Svg
{
    /// <summary>An SVG image (kept as its source text; not drawn).</summary>
    public partial class SvgImage
    {
        public string Source { get; set; }
    }
}

namespace DevExpress.Utils.Drawing
{
    public enum ObjectState { Normal = 0, Hot = 1, Pressed = 2, Disabled = 4, Selected = 8 }

    /// <summary>Drawing cache over a Graphics.</summary>
    public partial class GraphicsCache : IDisposable
    {
        public GraphicsCache(Graphics graphics) { Graphics = graphics; }
        public Graphics Graphics { get; }
        public System.Drawing.Text.TextRenderingHint TextRenderingHint { get => Graphics.TextRenderingHint; set => Graphics.TextRenderingHint = value; }
        public SizeF CalcTextSize(string text, Font font) => Graphics.MeasureString(text ?? "", font);
        public void DrawString(string text, Font font, Brush brush, PointF point) => Graphics.DrawString(text, font, brush, point);
        public void FillRectangle(Brush brush, Rectangle rect) => Graphics.FillRectangle(brush, rect);
        /// <summary>
        /// Empty: nothing is cached here, whereas the DevExpress GraphicsCache releases the pens,
        /// brushes and other drawing objects it holds.
        /// </summary>
        public void Dispose() { }
    }

    public partial class ObjectInfoArgs
    {
        public ObjectState State { get; set; }
    }
}

namespace DevExpress.Utils.Html
{
    public partial class DxHtmlElementMouseEventArgs : EventArgs
    {
        public DxHtmlElementMouseEventArgs(string elementId, MouseButtons button) { this.elementId = elementId; Button = button; }
        readonly string elementId;
        public MouseButtons Button { get; }
        public string ElementId => elementId;
        public bool Handled { get; set; }
    }
}

namespace DevExpress.Utils.Win
{
    public interface IPopupControl
    {
        Control PopupWindow { get; }
    }
}

namespace DevExpress.Utils.Extensions
{
    public static partial class CollectionExtensions
    {
        /// <summary>Runs the action on each item of the sequence.</summary>
        public static void ForEach<T>(this System.Collections.Generic.IEnumerable<T> items, Action<T> action) { foreach (var item in items) action(item); }
    }

    public static partial class RectangleExtensions
    {
        /// <summary>The rectangle shrunk by the padding (left, top, right, bottom).</summary>
        public static Rectangle ApplyPadding(this Rectangle rect, Padding padding)
            => new Rectangle(rect.Left + padding.Left, rect.Top + padding.Top, Math.Max(0, rect.Width - padding.Horizontal), Math.Max(0, rect.Height - padding.Vertical));
    }
}
