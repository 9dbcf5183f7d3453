// Stand-in for DevExpress XtraEditors (WinForms): forms, user controls, buttons, labels, panels, list boxes, tiles, the message
// box (XtraMessageBox answers as WinForms' MessageBox does, with auto-close), the mask settings (DevExpress.XtraEditors.Mask) and
// DXErrorProvider, over their WinForms counterparts. Skins, appearances and images are plain properties.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors
{
    /// <summary>
    /// Imitates DevExpress XtraEditors controls on top of WinForms ones, where most classes only
    /// hold their settings as plain properties and a few add behaviour. CheckButton toggles itself
    /// and unchecks same-group siblings, and LabelControl strips tags when it paints and reports a
    /// link on click. CheckedListBoxControl keeps each CheckedListBoxItem's state in step with the
    /// base list and relays ItemCheck. XtraMessageBox builds an XtraMessageBoxForm, raises Showing
    /// and shows the form modally. TileControl rebuilds its buttons when groups are added or
    /// removed, when items of an attached group change, or when EndInit or EndUpdate runs, while
    /// MaskValueManager formats a stored value by mask type and DXErrorProvider forwards to a
    /// WinForms ErrorProvider.
    /// </summary>
    public enum ExpressionEditorMode { Default, Standard, AdvancedAutoComplete, VisualAndText }
    public enum FormBorderEffect { Default, None, Shadow, Glow }
    public enum ImageAlignToText { None, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom, TopLeft, TopCenter, TopRight, BottomLeft, BottomCenter, BottomRight }
    public enum ImageLocation { Default, TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight }
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }
    public enum FindPanelBehavior { Default, Filter, Search }
    public enum TileItemContentAlignment { Default, TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight, Manual }
    public enum TileItemContentAnimationType { Default, Fade, SegmentedFade, ScrollTop, ScrollDown, ScrollLeft, ScrollRight, RandomSegmentedFade }
    public enum TileItemSize { Default, Small, Medium, Wide, Large }
    public enum NavigatorButtonsTextLocation { None, Begin, Center, End }

    public delegate void TileItemClickEventHandler(object sender, TileItemEventArgs e);

    public partial class XtraForm : Form
    {
        public Color ActiveGlowColor { get; set; }
        public Color InactiveGlowColor { get; set; }
        public FormBorderEffect FormBorderEffect { get; set; }
        public FormIconOptions IconOptions { get; } = new FormIconOptions();
    }

    public partial class FormIconOptions
    {
        public bool ShowIcon { get; set; } = true;
        public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; }
    }

    public partial class XtraUserControl : UserControl
    {
    }

    public partial class SimpleButton : Button
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public SimpleButtonImageOptions ImageOptions { get; } = new SimpleButtonImageOptions();
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
        public BorderStyles ButtonStyle { get; set; }
        public bool ShowFocusRectangle { get; set; }
        public object StyleController { get; set; }
    }

    public partial class SimpleButtonImageOptions
    {
        public Image Image { get; set; }
        public int ImageIndex { get; set; } = -1;
        public object ImageList { get; set; }
        public ImageAlignToText ImageToTextAlignment { get; set; }
        public int ImageToTextIndent { get; set; }
        public ImageLocation Location { get; set; }
        public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
    }

    /// <summary>A toggle button: Checked flips on click; buttons sharing a GroupIndex (not -1) act as radio buttons.</summary>
    public partial class CheckButton : SimpleButton
    {
        bool isChecked;
        public event EventHandler CheckedChanged;
        public int GroupIndex { get; set; } = -1;
        public bool Checked
        {
            get => isChecked;
            set
            {
                if (isChecked == value) return;
                isChecked = value;
                if (value && GroupIndex != -1 && Parent != null)
                    foreach (var other in Parent.Controls.OfType<CheckButton>().Where(b => b != this && b.GroupIndex == GroupIndex)) other.Checked = false;
                FlatStyle = value ? FlatStyle.Flat : FlatStyle.Standard;
                CheckedChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        protected override void OnClick(EventArgs e)
        {
            if (GroupIndex == -1 || !Checked) Checked = !Checked;
            base.OnClick(e);
        }
    }

    public partial class LabelControl : Label
    {
        public event EventHandler<HyperlinkClickEventArgs> HyperlinkClick;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHovered { get; } = new AppearanceObject();
        public LabelControlImageOptions ImageOptions { get; } = new LabelControlImageOptions();
        public bool AllowHtmlString { get; set; }
        /// <summary>
        /// Vertical, like None, turns AutoSize off in this stub, so the label neither wraps nor
        /// grows in height; in DevExpress, Vertical keeps the width and grows the height to fit
        /// wrapped text.
        /// </summary>
        public LabelAutoSizeMode AutoSizeMode { get => AutoSize ? LabelAutoSizeMode.Horizontal : LabelAutoSizeMode.None; set => AutoSize = value == LabelAutoSizeMode.Horizontal || value == LabelAutoSizeMode.Default; }
        public ImageAlignToText ImageAlignToText { get; set; }
        public object StyleController { get; set; }
        public new BorderStyles BorderStyle { get; set; }
        /// <summary>With AllowHtmlString the text may hold &lt;href=...&gt; links: a click on the label raises HyperlinkClick with the first link.</summary>
        public override string Text { get => base.Text; set => base.Text = value; }
        protected override void OnPaint(PaintEventArgs e)
        {
            // Tags are only stripped here, so bold, colour and other HTML formatting is never
            // drawn, unlike DevExpress, which renders the markup.
            if (!AllowHtmlString || Text == null || !Text.Contains("<")) { base.OnPaint(e); return; }
            TextRenderer.DrawText(e.Graphics, Regex.Replace(Text, "<[^>]*>", ""), Font, ClientRectangle, ForeColor, TextFormatFlags.WordBreak);
        }
        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            // In this stub any click on the label reports the first link, while DevExpress raises
            // HyperlinkClick only when the click falls on a link.
            if (!AllowHtmlString || HyperlinkClick == null || Text == null) return;
            var m = Regex.Match(Text, "<href\\s*=\\s*\"?([^\">]*)\"?>(.*?)</href>", RegexOptions.IgnoreCase);
            if (m.Success) HyperlinkClick(this, new HyperlinkClickEventArgs { Link = m.Groups[1].Value, Text = m.Groups[2].Value });
        }
    }

    public partial class LabelControlImageOptions
    {
        public Image Image { get; set; }
        public ContentAlignment Alignment { get; set; }
        public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; }
    }

    public partial class PanelControl : Panel, ISupportInitialize
    {
        public new BorderStyles BorderStyle { get => borderStyle; set { borderStyle = value; base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; } }
        BorderStyles borderStyle;
        public PanelControl() { base.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A panel with a caption (Text) drawn above its client area.</summary>
    public partial class GroupControl : PanelControl
    {
        public GroupControl() { Padding = new Padding(2, 20, 2, 2); }
        public override string Text { get => base.Text; set { base.Text = value; Invalidate(); } }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(4, 2, Width - 8, 16), ForeColor, TextFormatFlags.Left);
        }
    }

    /// <summary>A list box; Items may hold plain objects, DataSource binds a list (DisplayMember / ValueMember).</summary>
    public partial class ListBoxControl : ListBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public object StyleController { get; set; }
        public new BorderStyles BorderStyle { get; set; }
        public object GetItemValue(int index) => index < 0 || index >= Items.Count ? null : (Items[index] is ListBoxItem li ? li.Value : FilterItemOnValue(Items[index]));
        object FilterItemOnValue(object item) => string.IsNullOrEmpty(ValueMember) ? item : Repository.ListData.Field(item, ValueMember);
    }

    /// <summary>A list of check boxes. Items are CheckedListBoxItem values; DataSource fills them (ValueMember / DisplayMember).
    /// ItemCheck is raised after an item's state changed, also for changes made in code (SetItemChecked, CheckAll, UnCheckAll).</summary>
    public partial class CheckedListBoxControl : CheckedListBox, ISupportInitialize
    {
        object dataSource; string valueMember = "", displayMember = "";
        bool settingState;
        public CheckedListBoxControl() { base.ItemCheck += (s, e) => OnBaseItemCheck(e); }
        public void BeginInit() { }
        public void EndInit() { }
        public new event DevExpress.XtraEditors.Controls.ItemCheckEventHandler ItemCheck;

        void OnBaseItemCheck(System.Windows.Forms.ItemCheckEventArgs e)
        {
            if (settingState) return;
            if (base.Items[e.Index] is CheckedListBoxItem it)
            {
                if (!it.Enabled) { e.NewValue = e.CurrentValue; return; }
                it.CheckState = e.NewValue;
            }
            var args = new DevExpress.XtraEditors.Controls.ItemCheckEventArgs(e.Index, e.NewValue);
            if (IsHandleCreated) BeginInvoke((Action)(() => ItemCheck?.Invoke(this, args))); else ItemCheck?.Invoke(this, args);
        }

        public new object DataSource { get => dataSource; set { dataSource = value; Fill(); } }
        public new string ValueMember { get => valueMember; set { valueMember = value ?? ""; Fill(); } }
        public new string DisplayMember { get => displayMember; set { displayMember = value ?? ""; Fill(); } }
        public object StyleController { get; set; }

        void Fill()
        {
            if (dataSource == null) return;
            base.Items.Clear();
            foreach (var row in Repository.ListData.GetRows(dataSource))
            {
                var v = Repository.ListData.Field(row, valueMember);
                base.Items.Add(new CheckedListBoxItem(v, Convert.ToString(string.IsNullOrEmpty(displayMember) ? v : Repository.ListData.Field(row, displayMember), CultureInfo.CurrentCulture)) { Owner = this });
            }
        }

        /// <summary>The values of the checked items (ListBoxItem.Value; in bound mode the ValueMember field).</summary>
        public new List<object> CheckedItems => CheckedIndices.Cast<int>().Select(GetItemValue).ToList();
        public object GetItemValue(int index) => index < 0 || index >= base.Items.Count ? null : base.Items[index] is ListBoxItem li ? li.Value : base.Items[index];
        public new void SetItemChecked(int index, bool value) => SetItemCheckState(index, value ? CheckState.Checked : CheckState.Unchecked);
        public new void SetItemCheckState(int index, CheckState state)
        {
            if (GetItemCheckState(index) == state && (!(base.Items[index] is CheckedListBoxItem ci) || ci.CheckState == state)) return;
            settingState = true;
            try { base.SetItemCheckState(index, state); } finally { settingState = false; }
            if (base.Items[index] is CheckedListBoxItem it) it.CheckState = state;
            ItemCheck?.Invoke(this, new DevExpress.XtraEditors.Controls.ItemCheckEventArgs(index, state));
        }
        internal void ShowItemState(CheckedListBoxItem item)
        {
            int i = base.Items.IndexOf(item);
            if (i < 0 || GetItemCheckState(i) == item.CheckState) return;
            settingState = true;
            try { base.SetItemCheckState(i, item.CheckState); } finally { settingState = false; }
        }
        public void CheckAll() { for (int i = 0; i < base.Items.Count; i++) SetItemChecked(i, true); }
        public void UnCheckAll() { for (int i = 0; i < base.Items.Count; i++) SetItemChecked(i, false); }
    }

    // ----- message box -----

    /// <summary>Shows a message and returns the button chosen, as System.Windows.Forms.MessageBox does.</summary>
    public static partial class XtraMessageBox
    {
        public static bool AllowHtmlText { get; set; }
        public static DialogResult Show(string text) => Show(new XtraMessageBoxArgs { Text = text, Buttons = new[] { DialogResult.OK } });
        public static DialogResult Show(string text, string caption) => Show(new XtraMessageBoxArgs { Text = text, Caption = caption, Buttons = new[] { DialogResult.OK } });
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) => Show(text, caption, buttons, MessageBoxIcon.None);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => Show(null, text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) => Show(null, text, caption, buttons, icon, defaultButton);
        public static DialogResult Show(IWin32Window owner, string text) => Show(owner, text, "", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => Show(owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
            => Show(new XtraMessageBoxArgs { Owner = owner, Text = text, Caption = caption, Buttons = ButtonsOf(buttons), Icon = IconOf(icon), DefaultButtonIndex = (int)defaultButton >> 8 });

        static DialogResult[] ButtonsOf(MessageBoxButtons b)
        {
            switch (b)
            {
                case MessageBoxButtons.OKCancel: return new[] { DialogResult.OK, DialogResult.Cancel };
                case MessageBoxButtons.AbortRetryIgnore: return new[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore };
                case MessageBoxButtons.YesNoCancel: return new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel };
                case MessageBoxButtons.YesNo: return new[] { DialogResult.Yes, DialogResult.No };
                case MessageBoxButtons.RetryCancel: return new[] { DialogResult.Retry, DialogResult.Cancel };
                default: return new[] { DialogResult.OK };
            }
        }

        static Icon IconOf(MessageBoxIcon icon)
        {
            switch (icon)
            {
                case MessageBoxIcon.Error: return SystemIcons.Error;
                case MessageBoxIcon.Warning: return SystemIcons.Warning;
                case MessageBoxIcon.Information: return SystemIcons.Information;
                case MessageBoxIcon.Question: return SystemIcons.Question;
                default: return null;
            }
        }

        /// <summary>Builds the message form, raises Showing (handlers may add controls and change buttons), shows it modally and returns the answer.
        /// With AutoCloseOptions.Delay the default button's answer is returned once the delay has passed.</summary>
        public static DialogResult Show(XtraMessageBoxArgs args)
        {
            using (var form = new XtraMessageBoxForm(args))
            {
                args.RaiseShowing(new XtraMessageShowingArgs(form, form.ButtonMap));
                Timer timer = null;
                // Only Delay is honoured, and ShowTimerOnDefaultButton is ignored, so no countdown
                // appears on the default button as it does in DevExpress.
                if (args.AutoCloseOptions != null && args.AutoCloseOptions.Delay > 0)
                {
                    timer = new Timer { Interval = args.AutoCloseOptions.Delay };
                    timer.Tick += (s, e) => { timer.Stop(); form.DialogResult = form.DefaultResult; form.Close(); };
                    form.Shown += (s, e) => timer.Start();
                }
                try
                {
                    var result = args.Owner != null ? form.ShowDialog(args.Owner) : form.ShowDialog();
                    return result;
                }
                finally { timer?.Dispose(); }
            }
        }
    }

    /// <summary>The settings of one message box.</summary>
    public partial class XtraMessageBoxArgs
    {
        public XtraMessageBoxArgs() { }
        public XtraMessageBoxArgs(IWin32Window owner, string text, string caption, DialogResult[] buttons, Icon icon, int defaultButtonIndex)
        { Owner = owner; Text = text; Caption = caption; Buttons = buttons; Icon = icon; DefaultButtonIndex = defaultButtonIndex; }
        public IWin32Window Owner { get; set; }
        public string Text { get; set; } = "";
        public string Caption { get; set; } = "";
        public DialogResult[] Buttons { get; set; } = { DialogResult.OK };
        public Icon Icon { get; set; }
        public int DefaultButtonIndex { get; set; }
        public DefaultBoolean AllowHtmlText { get; set; }
        public AutoCloseOptions AutoCloseOptions { get; set; } = new AutoCloseOptions();
        public HtmlTemplate HtmlTemplate { get; } = new HtmlTemplate();
        public XtraMessageBoxArgsImageOptions ImageOptions { get; } = new XtraMessageBoxArgsImageOptions();
        public event EventHandler<XtraMessageShowingArgs> Showing;
        public event EventHandler<DevExpress.Utils.Html.DxHtmlElementMouseEventArgs> HtmlElementMouseClick;
        internal void RaiseShowing(XtraMessageShowingArgs e) => Showing?.Invoke(this, e);
    }

    /// <summary>An HTML template for the message; the stand-in shows its text content.</summary>
    public partial class HtmlTemplate
    {
        public string Template { get; set; } = "";
        public string Styles { get; set; } = "";
    }

    public partial class XtraMessageBoxArgsImageOptions
    {
        public Image Image { get; set; }
        public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; }
    }

    public partial class AutoCloseOptions
    {
        public int Delay { get; set; }
        public bool ShowTimerOnDefaultButton { get; set; }
    }

    public partial class XtraMessageShowingArgs : EventArgs
    {
        readonly Dictionary<DialogResult, SimpleButton> buttons;
        public XtraMessageShowingArgs(XtraMessageBoxForm form, Dictionary<DialogResult, SimpleButton> buttons) { Form = form; this.buttons = buttons; }
        public XtraMessageBoxForm Form { get; }
        /// <summary>The button that answers with the given result (looked up by its current DialogResult), or null.</summary>
        public ButtonIndexer Buttons => new ButtonIndexer(buttons);
    }

    public partial class ButtonIndexer
    {
        readonly Dictionary<DialogResult, SimpleButton> map;
        public ButtonIndexer(Dictionary<DialogResult, SimpleButton> map) { this.map = map; }
        public SimpleButton this[DialogResult result] => map.Values.FirstOrDefault(b => b.DialogResult == result);
    }

    /// <summary>The form XtraMessageBox shows: icon, text and one button per answer.</summary>
    public partial class XtraMessageBoxForm : XtraForm
    {
        internal readonly Dictionary<DialogResult, SimpleButton> ButtonMap = new Dictionary<DialogResult, SimpleButton>();
        internal DialogResult DefaultResult = DialogResult.Cancel;

        public XtraMessageBoxForm(XtraMessageBoxArgs args)
        {
            Text = args.Caption ?? "";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ShowInTaskbar = false;
            // Neither AllowHtmlText setting nor ImageOptions is read in this stub, so the text is
            // shown plain and only Icon is drawn, unlike DevExpress, which renders HTML tags and
            // custom images.
            string body = args.Text ?? "";
            if (string.IsNullOrEmpty(body) && !string.IsNullOrEmpty(args.HtmlTemplate.Template))
                body = System.Net.WebUtility.HtmlDecode(Regex.Replace(args.HtmlTemplate.Template, "<[^>]*>", " ")).Trim();
            var label = new Label { Text = body, AutoSize = false, Dock = DockStyle.Fill, Padding = new Padding(args.Icon != null ? 48 : 12, 12, 12, 12) };
            if (args.Icon != null) label.Paint += (s, e) => e.Graphics.DrawIcon(args.Icon, 8, 12);
            var bar = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 40, Padding = new Padding(6) };
            var results = args.Buttons ?? new[] { DialogResult.OK };
            for (int i = results.Length - 1; i >= 0; i--)
            {
                var r = results[i];
                // Button captions are the DialogResult names, not the localized button texts that
                // DevExpress shows.
                var b = new SimpleButton { Text = r.ToString(), DialogResult = r, Width = 80 };
                bar.Controls.Add(b);
                ButtonMap[r] = b;
                if (i == Math.Max(0, Math.Min(args.DefaultButtonIndex, results.Length - 1))) { AcceptButton = b; DefaultResult = r; }
                if (r == DialogResult.Cancel) CancelButton = b;
            }
            Controls.Add(label);
            Controls.Add(bar);
            var size = TextRenderer.MeasureText(body, Font, new Size(420, 0), TextFormatFlags.WordBreak);
            ClientSize = new Size(Math.Max(300, size.Width + 80), Math.Max(80, size.Height + 30) + bar.Height);
        }
    }

    // ----- tiles -----

    /// <summary>Tiles in groups; each tile is shown as a button, a click raises ItemClick with the tile.</summary>
    public partial class TileControl : Control, ISupportInitialize
    {
        readonly FlowLayoutPanel panel = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true };
        public TileControl() { Groups = new TileGroupCollection(this); Controls.Add(panel); }
        public TileGroupCollection Groups { get; }
        public event TileItemClickEventHandler ItemClick;
        public event TileItemClickEventHandler RightItemClick;
        public HorzAlignment HorizontalContentAlignment { get; set; }
        public bool ShowGroupText { get; set; }
        public TileItem SelectedItem { get; set; }
        /// <summary>
        /// These animation calls do nothing in this stub, while in DevExpress they pause and resume
        /// tile animations.
        /// </summary>
        public void SuspendAnimation() { }
        public void ResumeAnimation() { }
        public void SuspendAnimationCore() { }
        public void ResumeAnimationCore() { }
        public void StartItemContentAnimation() { }
        public void BeginInit() { }
        public void EndInit() { Rebuild(); }
        public void BeginUpdate() { }
        public void EndUpdate() { Rebuild(); }

        internal void Rebuild()
        {
            panel.Controls.Clear();
            foreach (var g in Groups)
            {
                if (ShowGroupText && !string.IsNullOrEmpty(g.Text)) { var l = new Label { Text = g.Text, AutoSize = true }; panel.Controls.Add(l); panel.SetFlowBreak(l, true); }
                foreach (var item in g.Items)
                {
                    var it = item;
                    // Only Text, Image and ItemSize are shown, and Elements, Frames and
                    // AppearanceItem are ignored. A later change to a tile's properties appears
                    // only after a rebuild, whereas DevExpress updates the tile itself.
                    var b = new Button { Text = Regex.Replace(it.Text ?? "", "<[^>]*>", ""), Image = it.Image, Width = it.ItemSize == TileItemSize.Wide || it.ItemSize == TileItemSize.Large ? 240 : 120, Height = 80, Tag = it };
                    b.MouseUp += (s, e) =>
                    {
                        SelectedItem = it;
                        var args = new TileItemEventArgs(it);
                        if (e.Button == MouseButtons.Right) RightItemClick?.Invoke(this, args);
                        else ItemClick?.Invoke(this, args);
                    };
                    panel.Controls.Add(b);
                }
            }
        }
    }

    public partial class TileGroupCollection : Collection<TileGroup>
    {
        readonly TileControl owner;
        public TileGroupCollection(TileControl owner) { this.owner = owner; }
        protected override void InsertItem(int index, TileGroup item) { item.Control = owner; base.InsertItem(index, item); owner.Rebuild(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); owner.Rebuild(); }
        protected override void ClearItems() { base.ClearItems(); owner.Rebuild(); }
    }

    public partial class TileGroup : Component
    {
        public TileGroup() { Items = new TileItemCollection(this); }
        internal TileControl Control;
        public TileItemCollection Items { get; }
        public string Name { get; set; }
        public string Text { get; set; }
        public object Tag { get; set; }
    }

    public partial class TileItemCollection : Collection<TileItem>
    {
        readonly TileGroup group;
        public TileItemCollection(TileGroup group) { this.group = group; }
        protected override void InsertItem(int index, TileItem item) { base.InsertItem(index, item); group.Control?.Rebuild(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); group.Control?.Rebuild(); }
        protected override void ClearItems() { base.ClearItems(); group.Control?.Rebuild(); }
        public void AddRange(TileItem[] items) { foreach (var i in items) Add(i); }
    }

    public partial class TileItem : Component
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public int Id { get; set; }
        public object Tag { get; set; }
        public Image Image { get; set; }
        public DefaultBoolean AllowHtmlText { get; set; }
        public TileItemSize ItemSize { get; set; }
        public Collection<TileItemElement> Elements { get; } = new Collection<TileItemElement>();
        public Collection<TileItemFrame> Frames { get; } = new Collection<TileItemFrame>();
        public TileItemAppearances AppearanceItem { get; } = new TileItemAppearances();
    }

    public partial class TileItemAppearances
    {
        public AppearanceObject Normal { get; } = new AppearanceObject();
    }

    public partial class TileItemElement
    {
        public string Text { get; set; }
        public TileItemContentAlignment TextAlignment { get; set; }
    }

    public partial class TileItemFrame
    {
        public bool AnimateBackgroundImage { get; set; }
        public bool AnimateImage { get; set; }
        public bool AnimateText { get; set; }
        public TileItemContentAnimationType Animation { get; set; }
        public Image Image { get; set; }
        public string Text { get; set; }
        public bool UseText { get; set; }
    }

    public partial class TileItemEventArgs : EventArgs
    {
        public TileItemEventArgs(TileItem item) { Item = item; }
        public TileItem Item { get; }
    }
}

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, DateTime, DateTimeAdvancingCaret, Numeric, RegEx, Regular, Simple, TimeSpan, TimeSpanAdvancingCaret, DateOnly, TimeOnly, Custom }

    /// <summary>The mask of a text editor: MaskType and EditMask; with UseMaskAsDisplayFormat the mask also formats the shown value.</summary>
    public partial class MaskProperties
    {
        MaskType maskType; string editMask = ""; bool useAsDisplay;
        public event EventHandler Changed;
        void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);
        public MaskType MaskType { get => maskType; set { maskType = value; OnChanged(); } }
        public string EditMask { get => editMask; set { editMask = value ?? ""; OnChanged(); } }
        public bool UseMaskAsDisplayFormat { get => useAsDisplay; set { useAsDisplay = value; OnChanged(); } }
        public void Assign(MaskProperties source)
        {
            if (source == null) return;
            maskType = source.maskType; editMask = source.editMask; useAsDisplay = source.useAsDisplay;
            OnChanged();
        }
        /// <summary>A manager that formats and parses values by this mask; throws ArgumentException when the mask cannot be used with its type.</summary>
        public DevExpress.Data.Mask.MaskManager CreateDefaultMaskManager() => new MaskValueManager(this);
    }

    /// <summary>Formats a value the way the mask shows it and reads it back (numbers, dates, time spans, regular expressions).</summary>
    public partial class MaskValueManager : DevExpress.Data.Mask.MaskManager
    {
        readonly MaskType type; readonly string mask; readonly CultureInfo culture;
        object value;
        public MaskValueManager(MaskProperties p)
        {
            type = p.MaskType; mask = p.EditMask ?? ""; culture = CultureInfo.CurrentCulture;
            switch (type)
            {
                case MaskType.Numeric: 1.5m.ToString(mask, culture); break;
                case MaskType.DateTime: case MaskType.DateTimeAdvancingCaret: DateTime.Now.ToString(mask, culture); break;
                case MaskType.TimeSpan: case MaskType.TimeSpanAdvancingCaret: if (mask.Length > 0) TimeSpan.Zero.ToString(mask, culture); break;
                case MaskType.RegEx: new Regex(mask); break;
            }
        }
        public override void SetInitialEditValue(object initialEditValue) => value = initialEditValue;
        /// <summary>
        /// This stub returns formatted text rather than the typed value (decimal, DateTime,
        /// TimeSpan) that DevExpress mask managers return, and it does not apply Regular, Simple or
        /// Custom masks at all.
        /// </summary>
        public override object GetCurrentEditValue()
        {
            if (value == null || value is DBNull) return value;
            switch (type)
            {
                case MaskType.Numeric: return Convert.ToDecimal(value, culture).ToString(mask, culture);
                case MaskType.DateTime: case MaskType.DateTimeAdvancingCaret: return Convert.ToDateTime(value, culture).ToString(mask, culture);
                case MaskType.TimeSpan: case MaskType.TimeSpanAdvancingCaret: return value is TimeSpan t && mask.Length > 0 ? t.ToString(mask, culture) : Convert.ToString(value, culture);
                default: return Convert.ToString(value, culture);
            }
        }
    }
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    public enum ErrorType { Default, None, Information, Warning, Critical, User1, User2, User3, User4, User5, User6, User7, User8, User9 }

    /// <summary>Error icons beside controls, over WinForms' ErrorProvider; GetError reads back what SetError set.</summary>
    public partial class DXErrorProvider : Component
    {
        readonly ErrorProvider provider = new ErrorProvider();
        public DXErrorProvider() { }
        public DXErrorProvider(IContainer container) { container?.Add(this); }
        public ContainerControl ContainerControl { get => provider.ContainerControl; set => provider.ContainerControl = value; }
        public void SetError(Control control, string errorText) => SetError(control, errorText, ErrorType.Default);
        /// <summary>
        /// Only ErrorType.None is acted on, and it clears the error. Every other type shows the
        /// same WinForms icon, unlike DevExpress, which shows a different icon for each type.
        /// </summary>
        public void SetError(Control control, string errorText, ErrorType errorType)
        {
            provider.SetError(control, errorType == ErrorType.None ? "" : errorText ?? "");
                    }
        public string GetError(Control control) => provider.GetError(control);
        protected override void Dispose(bool disposing) { if (disposing) provider.Dispose(); base.Dispose(disposing); }
    }
}
