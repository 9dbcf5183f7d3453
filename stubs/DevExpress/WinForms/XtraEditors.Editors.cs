// Stand-in for DevExpress XtraEditors (WinForms): the data editors (BaseEdit and TextEdit, MemoEdit, ButtonEdit, SpinEdit, DateEdit,
// ComboBoxEdit, ImageComboBoxEdit, LookUpEdit, SearchLookUpEdit, CheckedComboBoxEdit, CheckEdit, ToggleSwitch, PictureEdit,
// ProgressBarControl) over plain WinForms controls. EditValue is the value; the inner control shows its display text; typing parses
// the text back into EditValue; EditValueChanging (cancelable) and EditValueChanged are raised on the editor and its Properties.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public enum PopupCloseMode { Normal, Cancel, Immediate, CloseUpKey, ButtonClick }
    public enum PopupFilterMode { Default, StartsWith, Contains }
    public enum HighlightStyle { Default, Standard, Skinned }
    public enum ShowNullValuePromptOptions { Default = 0, EmptyValue = 1, EditorFocused = 2, EditorReadOnly = 4 }

    /// <summary>Base of all editors: holds Properties (a repository item) and EditValue.</summary>
    public partial class BaseEdit : Control, ISupportInitialize
    {
        readonly RepositoryItem properties;
        object editValue;
        bool initializing;
        protected bool updatingDisplay;

        public BaseEdit()
        {
            properties = CreateRepositoryItem();
            properties.SetOwner(this);
            Size = new Size(100, 20);
        }

        protected virtual RepositoryItem CreateRepositoryItem() => new RepositoryItem();
        public RepositoryItem Properties => properties;

        public event ChangingEventHandler EditValueChanging;
        public event EventHandler EditValueChanged;
        public event CustomDisplayTextEventHandler CustomDisplayText;
        public event InvalidValueExceptionEventHandler InvalidValue;
        public event EventHandler PropertiesChanged;

        [Bindable(true)]
        public virtual object EditValue { get => editValue; set => SetEditValueCore(value); }

        /// <summary>Sets the value: EditValueChanging may cancel or replace it; the display is refreshed; EditValueChanged follows.</summary>
        protected void SetEditValueCore(object value)
        {
            if (Equals(value, editValue)) { UpdateDisplay(); return; }
            var e = new ChangingEventArgs(editValue, value);
            Properties.RaiseEditValueChanging(this, e);
            EditValueChanging?.Invoke(this, e);
            if (e.Cancel) { UpdateDisplay(); return; }
            editValue = e.NewValue;
            OnEditValueSet();
            UpdateDisplay();
            OnEditValueChanged();
        }

        protected virtual void OnEditValueSet() { }

        protected virtual void OnEditValueChanged()
        {
            if (initializing) return;
            EditValueChanged?.Invoke(this, EventArgs.Empty);
            Properties.RaiseEditValueChanged(this);
        }

        public bool ReadOnly { get => Properties.ReadOnly; set => Properties.ReadOnly = value; }
        public string ErrorText { get; set; } = "";
        public object StyleController { get; set; }
        public object MenuManager { get; set; }
        public ToolTipController ToolTipController { get; set; }
        public string ToolTip { get; set; } = "";
        public BorderStyles BorderStyle { get; set; }
        public bool IsDesignMode => DesignMode;

        /// <summary>The text the editor shows for its current value.</summary>
        public virtual string GetDisplayText() => DisplayTextOf(EditValue);
        protected string DisplayTextOf(object value)
        {
            string text = Properties.GetDisplayText(value);
            if (CustomDisplayText != null)
            {
                var e = new CustomDisplayTextEventArgs(value, text);
                CustomDisplayText(this, e);
                text = e.DisplayText;
            }
            return text ?? "";
        }

        public override string Text { get => GetDisplayText(); set => EditValue = Properties.ParseText(value); }

        /// <summary>Called by Properties when a setting changed: re-applies settings to the inner control and refreshes the text.</summary>
        protected internal virtual void ApplyProperties() { UpdateDisplay(); PropertiesChanged?.Invoke(this, EventArgs.Empty); }
        protected virtual void UpdateDisplay() { Invalidate(); }

        /// <summary>Raises InvalidValue for text that could not become a value.</summary>
        protected void RaiseInvalidValue(string errorText, object value)
        {
            var e = new InvalidValueExceptionEventArgs(errorText, value);
            InvalidValue?.Invoke(this, e);
            ErrorText = e.ExceptionMode == ExceptionMode.NoAction || e.ExceptionMode == ExceptionMode.Ignore ? ErrorText : e.ErrorText;
        }

        protected override void OnEnabledChanged(EventArgs e) { base.OnEnabledChanged(e); PropertiesChanged?.Invoke(this, EventArgs.Empty); }
        public void BeginInit() { initializing = true; }
        public void EndInit() { initializing = false; ApplyProperties(); }
        public virtual void SelectAll() { }
    }

    /// <summary>Text editor over a TextBox (the MaskBox): MaxLength, PasswordChar, CharacterCasing, ReadOnly and the mask apply to it.</summary>
    public partial class TextEdit : BaseEdit
    {
        readonly TextBoxMaskBox box;
        readonly Label prompt = new Label { Dock = DockStyle.Fill, ForeColor = SystemColors.GrayText, BackColor = SystemColors.Window, Visible = false, AutoSize = false };

        public TextEdit()
        {
            box = CreateMaskBox();
            box.Dock = DockStyle.Fill;
            box.TextChanged += (s, e) => OnMaskBoxTextChanged();
            box.LostFocus += (s, e) => UpdateDisplay();
            prompt.Click += (s, e) => box.Focus();
            Controls.Add(prompt);
            box.KeyDown += (s, e) => { OnKeyDown(e); Properties.RaiseKeyDown(this, e); };
            box.KeyUp += (s, e) => OnKeyUp(e);
            box.KeyPress += (s, e) => OnKeyPress(e);
            box.Click += (s, e) => { OnClick(e); Properties.RaiseClick(this, e); };
            box.DoubleClick += (s, e) => { OnDoubleClick(e); Properties.RaiseDoubleClick(this, e); };
            box.MouseUp += (s, e) => OnMouseUp(e);
            box.GotFocus += (s, e) => { UpdateDisplay(); OnGotFocus(e); };
            Controls.Add(box);
            ApplyProperties();
        }

        protected virtual TextBoxMaskBox CreateMaskBox() => new TextBoxMaskBox();
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemTextEdit();
        public new RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)base.Properties;
        public TextBoxMaskBox MaskBox => box;

        void OnMaskBoxTextChanged()
        {
            if (updatingDisplay) return;
            object v = Properties.ParseText(box.Text);
            var mt = Properties.Mask.MaskType;
            // Typing is not limited by the mask in this stub; any text is accepted, and a mask
            // type other than the listed ones only raises InvalidValue when the text stays a
            // string. DevExpress instead blocks characters that the mask rejects.
            if (v is string t && t.Length > 0 && mt != Mask.MaskType.None && mt != Mask.MaskType.RegEx && mt != Mask.MaskType.Regular && mt != Mask.MaskType.Simple && mt != Mask.MaskType.Custom)
                RaiseInvalidValue("Invalid value", t);
            updatingDisplay = true;
            try { SetEditValueCore(v); } finally { updatingDisplay = false; }
            OnTextChanged(EventArgs.Empty);
        }

        /// <summary>Shows the display text (the edit text while focused); an empty editor shows NullValuePrompt (else the advanced mode's label) over the box.</summary>
        protected override void UpdateDisplay()
        {
            if (updatingDisplay || box == null) return;
            bool empty = EditValue == null || EditValue is DBNull || EditValue as string == "";
            prompt.Text = Properties.NullValuePrompt.Length > 0 ? Properties.NullValuePrompt : Properties.AdvancedModeOptions.Label ?? "";
            prompt.Visible = empty && prompt.Text.Length > 0 && box.Visible && (!box.Focused || Properties.ShowNullValuePromptWhenFocused);
            if (prompt.Visible) prompt.BringToFront();
            string text = box.Focused ? EditTextOf(EditValue) : GetDisplayText();
            if (box.Text == text) return;
            updatingDisplay = true;
            try { box.Text = text; } finally { updatingDisplay = false; }
            OnTextChanged(EventArgs.Empty);
        }

        /// <summary>The text while editing: the plain value (no null text).</summary>
        protected virtual string EditTextOf(object value) => value == null || value is DBNull ? "" : DisplayTextOf(value);

        protected internal override void ApplyProperties()
        {
            var p = Properties;
            if (box == null) return;
            box.MaxLength = p.MaxLength > 0 ? p.MaxLength : 32767;
            box.ReadOnly = p.ReadOnly || (p is RepositoryItemButtonEdit be && be.TextEditStyle != TextEditStyles.Standard);
            box.Visible = !(p is RepositoryItemButtonEdit b2 && b2.TextEditStyle == TextEditStyles.HideTextEditor);
            box.UseSystemPasswordChar = p.UseSystemPasswordChar;
            box.PasswordChar = p.PasswordChar;
            box.CharacterCasing = p.CharacterCasing;
            base.ApplyProperties();
        }

        public int SelectionStart { get => box.SelectionStart; set => box.SelectionStart = value; }
        public int SelectionLength { get => box.SelectionLength; set => box.SelectionLength = value; }
        public string SelectedText { get => box.SelectedText; set => box.SelectedText = value; }
        public override void SelectAll() => box.SelectAll();
        public void Select(int start, int length) => box.Select(start, length);
        public new bool Focus() => box.Focus();
        public override bool Focused => box.Focused;
    }

    /// <summary>The TextBox inside a TextEdit.</summary>
    public partial class TextBoxMaskBox : TextBox
    {
        public string EditText => Text;
        public int MaskBoxSelectionStart { get => SelectionStart; set => SelectionStart = value; }
    }

    public partial class MemoEdit : TextEdit
    {
        public MemoEdit() { MaskBox.Multiline = true; MaskBox.AcceptsReturn = true; Size = new Size(100, 96); ApplyProperties(); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemMemoEdit();
        public new RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)base.Properties;
        public bool UseOptimizedRendering { get; set; }
        // Mono leaves a multiline TextBox docked in a plain Control at one line's height: the view is sized here.
        protected override void OnLayout(LayoutEventArgs e) { base.OnLayout(e); if (MaskBox != null) MaskBox.Bounds = DisplayRectangle; }
        protected internal override void ApplyProperties()
        {
            if (MaskBox != null && Properties is RepositoryItemMemoEdit m) { MaskBox.ScrollBars = m.ScrollBars; MaskBox.WordWrap = m.WordWrap; }
            base.ApplyProperties();
        }
    }

    /// <summary>Text editor with buttons (Properties.Buttons) at its right edge; a click raises ButtonClick.</summary>
    public partial class ButtonEdit : TextEdit
    {
        readonly FlowLayoutPanel buttonPanel = new FlowLayoutPanel { Dock = DockStyle.Right, AutoSize = true, WrapContents = false, Margin = Padding.Empty, Padding = Padding.Empty };
        public ButtonEdit() { Controls.Add(buttonPanel); buttonPanel.BringToFront(); MaskBox.BringToFront(); ApplyProperties(); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemButtonEdit();
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;
        public event ButtonPressedEventHandler ButtonClick;

        /// <summary>Acts as a click on the given button: the button's Click, then the editor's and Properties' ButtonClick.</summary>
        public void PerformClick(EditorButton button)
        {
            if (button == null) return;
            button.PerformClick();
            var e = new ButtonPressedEventArgs(button);
            OnClickButton(e);
        }

        protected virtual void OnClickButton(ButtonPressedEventArgs e)
        {
            ButtonClick?.Invoke(this, e);
            Properties.RaiseButtonClick(this, e);
        }

        protected internal override void ApplyProperties()
        {
            if (buttonPanel != null && Properties is RepositoryItemButtonEdit p)
            {
                foreach (var old in buttonPanel.Controls.Cast<Control>().ToList()) old.Dispose();
                foreach (var b in p.Buttons.Where(x => x.Visible))
                {
                    var eb = b;
                    // A predefined button shows a text character from ButtonText, not the skinned
                    // glyph DevExpress draws for its kind.
                    var btn = new Button { Text = ButtonText(b), Width = b.Width > 0 ? b.Width : 22, Height = 20, Margin = Padding.Empty, Enabled = b.Enabled, TabStop = false, Image = b.Image };
                    btn.Click += (s, e) => PerformClick(eb);
                    buttonPanel.Controls.Add(btn);
                }
            }
            base.ApplyProperties();
        }

        static string ButtonText(EditorButton b)
        {
            if (!string.IsNullOrEmpty(b.Caption)) return b.Caption;
            switch (b.Kind)
            {
                case ButtonPredefines.Combo: case ButtonPredefines.DropDown: case ButtonPredefines.Down: return "▾";
                case ButtonPredefines.Delete: case ButtonPredefines.Close: case ButtonPredefines.Clear: return "×";
                case ButtonPredefines.Plus: return "+";
                case ButtonPredefines.Minus: return "-";
                case ButtonPredefines.Search: return "?";
                case ButtonPredefines.Glyph: return "";
                default: return "…";
            }
        }
    }

    /// <summary>Editor with a drop-down window: ShowPopup opens it (BeforePopup may cancel), ClosePopup closes it (CloseUp, Closed).</summary>
    public partial class PopupBaseEdit : ButtonEdit, DevExpress.Utils.Win.IPopupControl
    {
        Form popup, kept;
        public PopupBaseEdit() { }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemPopupBase();
        public new RepositoryItemPopupBase Properties => (RepositoryItemPopupBase)base.Properties;
        public event EventHandler Popup;
        public event CancelEventHandler BeforePopup;
        public event CloseUpEventHandler CloseUp;
        public event ClosedEventHandler Closed;
        public bool IsPopupOpen => popup != null && popup.Visible;
        public Form PopupWindow => popup;
        Control DevExpress.Utils.Win.IPopupControl.PopupWindow => popup;

        protected override void OnClickButton(ButtonPressedEventArgs e)
        {
            base.OnClickButton(e);
            // Only a click on a Combo or DropDown button opens the popup in this stub; DevExpress
            // also opens it from the keyboard with F4 or Alt+Down.
            if (e.Button.Kind == ButtonPredefines.Combo || e.Button.Kind == ButtonPredefines.DropDown) { if (IsPopupOpen) ClosePopup(); else ShowPopup(); }
        }

        /// <summary>Opens the drop-down under the editor.</summary>
        public virtual void ShowPopup()
        {
            if (IsPopupOpen || Properties.ReadOnly) return;
            var ce = new CancelEventArgs();
            Properties.RaiseBeforePopup(this, ce);
            BeforePopup?.Invoke(this, ce);
            if (ce.Cancel) return;
            if (kept != null && !kept.IsDisposed) { popup = kept; PreparePopupForm(popup); }
            else
            {
                popup = CreatePopupForm();
                if (KeepPopupForm) kept = popup;
                popup.FormBorderStyle = FormBorderStyle.SizableToolWindow;
                popup.ControlBox = false;
                popup.ShowInTaskbar = false;
                popup.StartPosition = FormStartPosition.Manual;
                popup.Deactivate += (s, e) => { if (IsPopupOpen) ClosePopup(PopupCloseMode.Normal); };
                popup.KeyPreview = true;
                popup.KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) ClosePopup(PopupCloseMode.Cancel); };
            }
            var size = Properties.PopupFormSize;
            popup.Size = new Size(size.Width > 0 ? size.Width : Math.Max(Width, 200), size.Height > 0 ? size.Height : 220);
            if (IsHandleCreated) popup.Location = PointToScreen(new Point(0, Height));
            var owner = FindForm();
            if (owner != null && owner.Visible) popup.Show(owner); else popup.Show();
            Popup?.Invoke(this, EventArgs.Empty);
            Properties.RaisePopup(this);
        }

        /// <summary>Closes the drop-down accepting its value.</summary>
        public void ClosePopup() => ClosePopup(PopupCloseMode.Normal);

        protected internal virtual void ClosePopup(PopupCloseMode closeMode)
        {
            var form = popup;
            if (form == null) return;
            popup = null;
            bool accept = closeMode != PopupCloseMode.Cancel;
            var e = new CloseUpEventArgs(accept ? GetPopupValue() : EditValue, accept, closeMode);
            CloseUp?.Invoke(this, e);
            Properties.RaiseCloseUp(this, e);
            if (e.AcceptValue) EditValue = e.Value;
            form.Hide();
            if (form != kept) form.Dispose();
            var ce = new ClosedEventArgs(closeMode);
            Closed?.Invoke(this, ce);
            Properties.RaiseClosed(this, ce);
        }

        protected virtual Form CreatePopupForm() => new Form();
        /// <summary>True for editors whose popup form is made once and shown again each time.</summary>
        protected virtual bool KeepPopupForm => false;
        protected virtual void PreparePopupForm(Form form) { }
        protected override void Dispose(bool disposing) { if (disposing) kept?.Dispose(); base.Dispose(disposing); }
        protected virtual object GetPopupValue() => EditValue;

        /// <summary>A popup form listing the given texts; choosing one closes the popup.</summary>
        protected Form CreateListPopup(IList<string> texts, int selected, out ListBox list)
        {
            var form = new Form();
            var lb = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };
            lb.Items.AddRange(texts.Cast<object>().ToArray());
            if (selected >= 0 && selected < texts.Count) lb.SelectedIndex = selected;
            lb.Click += (s, e) => { if (lb.SelectedIndex >= 0) ClosePopup(PopupCloseMode.Normal); };
            lb.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) ClosePopup(PopupCloseMode.Normal); };
            form.Controls.Add(lb);
            list = lb;
            return form;
        }
    }

    public partial class ComboBoxEdit : PopupBaseEdit
    {
        ListBox list;
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemComboBox();
        public new RepositoryItemComboBox Properties => (RepositoryItemComboBox)base.Properties;
        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;

        public int SelectedIndex
        {
            get { var items = Properties.Items; for (int i = 0; i < items.Count; i++) if (ListData.ValueEquals(ItemValue(items[i]), EditValue)) return i; return -1; }
            set => EditValue = value >= 0 && value < Properties.Items.Count ? ItemValue(Properties.Items[value]) : null;
        }
        public object SelectedItem
        {
            get { int i = SelectedIndex; return i < 0 ? null : Properties.Items[i]; }
            set => EditValue = ItemValue(value);
        }
        protected virtual object ItemValue(object item) => item;
        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            // Both events fire on every EditValue change, even when the index stays the same,
            // unlike DevExpress, which raises SelectedIndexChanged only when the index changes.
            SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
            SelectedValueChanged?.Invoke(this, EventArgs.Empty);
        }
        protected override Form CreatePopupForm()
            => CreateListPopup(Properties.Items.Cast<object>().Select(i => Convert.ToString(i, CultureInfo.CurrentCulture)).ToList(), SelectedIndex, out list);
        protected override object GetPopupValue() => list != null && list.SelectedIndex >= 0 ? ItemValue(Properties.Items[list.SelectedIndex]) : EditValue;
    }

    public partial class ImageComboBoxEdit : PopupBaseEdit
    {
        ListBox list;
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemImageComboBox();
        public new RepositoryItemImageComboBox Properties => (RepositoryItemImageComboBox)base.Properties;
        public int SelectedIndex
        {
            get { var it = Properties.Items.GetItem(EditValue); return it == null ? -1 : Properties.Items.IndexOf(it); }
            set => EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value].Value : null;
        }
        public object SelectedItem { get { int i = SelectedIndex; return i < 0 ? null : Properties.Items[i]; } set => EditValue = (value as ImageComboBoxItem)?.Value; }
        /// <summary>
        /// The list shows each item's ToString text without its image, unlike DevExpress, which
        /// draws the ImageIndex image beside the description.
        /// </summary>
        protected override Form CreatePopupForm() => CreateListPopup(Properties.Items.Select(i => i.ToString()).ToList(), SelectedIndex, out list);
        protected override object GetPopupValue() => list != null && list.SelectedIndex >= 0 ? Properties.Items[list.SelectedIndex].Value : EditValue;
    }

    /// <summary>Lookup over Properties.DataSource: EditValue is the ValueMember field, the text the DisplayMember field of the same row.</summary>
    public partial class LookUpEditBase : PopupBaseEdit
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemLookUpEditBase();
        public new RepositoryItemLookUpEditBase Properties => (RepositoryItemLookUpEditBase)base.Properties;
        protected int ItemIndex => Properties.GetIndexByKeyValue(EditValue);
    }

    public partial class LookUpEdit : LookUpEditBase
    {
        ListBox list;
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemLookUpEdit();
        public new RepositoryItemLookUpEdit Properties => (RepositoryItemLookUpEdit)base.Properties;
        protected override Form CreatePopupForm()
        {
            var rows = Properties.GetRows();
            // The popup lists only the DisplayMember field of each row, unlike DevExpress, which
            // shows a grid of the columns in Properties.Columns.
            var texts = Enumerable.Range(0, rows.Count).Select(i => Convert.ToString(Properties.GetDataSourceValue(Properties.DisplayMember, i), CultureInfo.CurrentCulture)).ToList();
            return CreateListPopup(texts, ItemIndex, out list);
        }
        protected override object GetPopupValue() => list != null && list.SelectedIndex >= 0 ? Properties.GetKeyValue(list.SelectedIndex) : EditValue;
    }

    /// <summary>Lookup whose drop-down is a grid (Properties.View, a GridView) over the data source.</summary>
    public partial class GridLookUpEditBase : LookUpEditBase
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemGridLookUpEditBase();
        public new RepositoryItemGridLookUpEditBase Properties => (RepositoryItemGridLookUpEditBase)base.Properties;
    }

    /// <summary>Lookup with a search box above its grid popup (Popup.PopupSearchLookUpEditForm, whose find box is named "teFind").</summary>
    public partial class SearchLookUpEdit : GridLookUpEditBase
    {
        public SearchLookUpEdit() { }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemSearchLookUpEdit();
        public new RepositoryItemSearchLookUpEdit Properties => (RepositoryItemSearchLookUpEdit)base.Properties;
        bool loaded;
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); if (!loaded) { loaded = true; OnLoaded(); } }
        /// <summary>Called once when the editor is first shown.</summary>
        protected virtual void OnLoaded() { }
        protected override Form CreatePopupForm() => new Popup.PopupSearchLookUpEditForm(this);
        protected override bool KeepPopupForm => true;
        protected override void PreparePopupForm(Form form) => ((Popup.PopupSearchLookUpEditForm)form).Bind();
        protected override object GetPopupValue()
        {
            var row = Properties.View.GetFocusedRow();
            return row == null ? EditValue : Repository.ListData.Field(row, Properties.ValueMember);
        }
    }

    /// <summary>Drop-down of check boxes over Properties.Items; EditValue holds the checked values joined by SeparatorChar.</summary>
    public partial class CheckedComboBoxEdit : PopupBaseEdit
    {
        CheckedListBox list;
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemCheckedComboBoxEdit();
        public new RepositoryItemCheckedComboBoxEdit Properties => (RepositoryItemCheckedComboBoxEdit)base.Properties;
        /// <summary>Checks the items listed in the value and makes it the EditValue.</summary>
        public void SetEditValue(object value) => EditValue = value;
        protected override void OnEditValueSet() => Properties.CheckFromValue(EditValue);

        public override void ShowPopup() => base.ShowPopup();

        protected override Form CreatePopupForm()
        {
            var form = new Form();
            list = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true, IntegralHeight = false };
            foreach (var i in Properties.Items) list.Items.Add(i, i.CheckState == CheckState.Checked);
            list.ItemCheck += (s, e) => { if (!((CheckedListBoxItem)list.Items[e.Index]).Enabled) e.NewValue = e.CurrentValue; };
            form.Controls.Add(list);
            return form;
        }

        protected override object GetPopupValue()
        {
            if (list == null) return EditValue;
            for (int i = 0; i < list.Items.Count; i++) ((CheckedListBoxItem)list.Items[i]).CheckState = list.GetItemCheckState(i);
            return Properties.GetCheckedItems();
        }
    }

    public partial class DateEdit : PopupBaseEdit
    {
        MonthCalendar calendar;
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemDateEdit();
        public new RepositoryItemDateEdit Properties => (RepositoryItemDateEdit)base.Properties;
        /// <summary>The value as a date (DateTime.MinValue when empty).</summary>
        public DateTime DateTime { get => EditValue is DateTime d ? d : DateTime.MinValue; set => EditValue = value; }
        protected override Form CreatePopupForm()
        {
            var form = new Form();
            calendar = new MonthCalendar { MaxSelectionCount = 1, Dock = DockStyle.Fill };
            if (EditValue is DateTime d && d > calendar.MinDate && d < calendar.MaxDate) calendar.SetDate(d);
            calendar.DateSelected += (s, e) => ClosePopup(PopupCloseMode.Normal);
            form.Controls.Add(calendar);
            return form;
        }
        protected override object GetPopupValue()
        {
            if (calendar == null) return EditValue;
            var t = EditValue is DateTime d ? d.TimeOfDay : TimeSpan.Zero;
            return calendar.SelectionStart.Date + t;
        }
    }

    /// <summary>Numeric editor: EditValue is a Decimal kept within MinValue/MaxValue; the up/down keys step by Increment.</summary>
    public partial class SpinEdit : ButtonEdit
    {
        public SpinEdit() { base.EditValue = 0m; UpdateDisplay(); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemSpinEdit();
        public new RepositoryItemSpinEdit Properties => (RepositoryItemSpinEdit)base.Properties;
        public decimal Value { get => EditValue == null || EditValue is DBNull ? 0m : Convert.ToDecimal(EditValue, CultureInfo.CurrentCulture); set => EditValue = value; }
        public override object EditValue
        {
            get => base.EditValue;
            set
            {
                if (value == null || value is DBNull || value is string s && s.Length == 0) { base.EditValue = Properties.AllowNullInput == DefaultBoolean.True ? null : (object)0m; return; }
                try { base.EditValue = Properties.Clamp(Convert.ToDecimal(value, CultureInfo.CurrentCulture)); } catch (FormatException) { RaiseInvalidValue("Invalid value", value); }
            }
        }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (Properties.ReadOnly) return;
            if (e.KeyCode == Keys.Up) { Value += Properties.Increment; e.Handled = true; }
            else if (e.KeyCode == Keys.Down) { Value -= Properties.Increment; e.Handled = true; }
        }
    }

    /// <summary>Check box editor: Checked mirrors EditValue through Properties.ValueChecked / ValueUnchecked.</summary>
    public partial class CheckEdit : BaseEdit
    {
        readonly CheckBox box = new CheckBox { Dock = DockStyle.Fill, AutoCheck = true };
        public CheckEdit()
        {
            base.EditValue = false;
            box.CheckStateChanged += (s, e) => { if (!updatingDisplay) EditValue = Properties.ValueOf(box.CheckState); };
            box.Click += (s, e) => OnClick(e);
            box.MouseUp += (s, e) => OnMouseUp(e);
            box.KeyDown += (s, e) => OnKeyDown(e);
            Controls.Add(box);
            UpdateDisplay();
        }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemCheckEdit();
        public new RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)base.Properties;
        public event EventHandler CheckedChanged;
        public bool Checked { get => CheckState == CheckState.Checked; set => EditValue = Properties.ValueOf(value ? CheckState.Checked : CheckState.Unchecked); }
        public CheckState CheckState { get => Properties.StateOf(EditValue); set => EditValue = Properties.ValueOf(value); }
        public override string Text { get => Properties.Caption ?? ""; set => Properties.Caption = value; }
        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            CheckedChanged?.Invoke(this, EventArgs.Empty);
        }
        protected override void UpdateDisplay()
        {
            if (box == null) return;
            updatingDisplay = true;
            try
            {
                box.ThreeState = Properties.AllowGrayed;
                box.CheckState = Properties.StateOf(EditValue);
                box.Text = CaptionText();
                box.AutoCheck = !Properties.ReadOnly;
            }
            finally { updatingDisplay = false; }
        }
        protected virtual string CaptionText() => Properties.Caption;
    }

    public partial class ToggleSwitch : CheckEdit
    {
        public ToggleSwitch() { UpdateDisplay(); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemToggleSwitch();
        public new RepositoryItemToggleSwitch Properties => (RepositoryItemToggleSwitch)base.Properties;
        protected override string CaptionText()
            => Properties is RepositoryItemToggleSwitch p && p.ShowText ? (Checked ? p.OnText : p.OffText) : "";
    }

    public partial class PictureEdit : BaseEdit
    {
        readonly PictureBox picture = new PictureBox { Dock = DockStyle.Fill, SizeMode = PictureBoxSizeMode.Zoom };
        public PictureEdit() { Controls.Add(picture); picture.Click += (s, e) => OnClick(e); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemPictureEdit();
        public new RepositoryItemPictureEdit Properties => (RepositoryItemPictureEdit)base.Properties;
        /// <summary>The picture; EditValue holds it (an Image, or the bytes of one).</summary>
        public Image Image { get => picture.Image; set => EditValue = value; }
        protected override void UpdateDisplay()
        {
            if (picture == null) return;
            picture.Image = EditValue as Image ?? (EditValue is byte[] b && b.Length > 0 ? ImageFromBytes(b) : null);
        }
        static Image ImageFromBytes(byte[] b) { try { return Image.FromStream(new System.IO.MemoryStream(b)); } catch (ArgumentException) { return null; } }
    }

    public partial class ProgressBarControl : BaseEdit
    {
        readonly ProgressBar bar = new ProgressBar { Dock = DockStyle.Fill };
        public ProgressBarControl() { Controls.Add(bar); base.EditValue = 0; }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemProgressBar();
        public new RepositoryItemProgressBar Properties => (RepositoryItemProgressBar)base.Properties;
        public int Position { get => EditValue == null ? 0 : Convert.ToInt32(EditValue, CultureInfo.InvariantCulture); set => EditValue = value; }
        protected override void UpdateDisplay()
        {
            if (bar == null) return;
            // Only Properties.Maximum reaches the bar here; its Minimum stays at the ProgressBar
            // default of 0 and Position is clamped to that range, unlike DevExpress, which also
            // honors Properties.Minimum.
            bar.Maximum = Math.Max(0, Properties.Maximum);
            bar.Value = Math.Min(bar.Maximum, Math.Max(bar.Minimum, Position));
        }
    }
}

namespace DevExpress.XtraEditors.Popup
{
    /// <summary>The popup of a SearchLookUpEdit: a find box ("teFind") over a GridControl that shows Properties.View over Properties.DataSource.</summary>
    public partial class PopupSearchLookUpEditForm : Form
    {
        public PopupSearchLookUpEditForm(SearchLookUpEdit ownerEdit)
        {
            OwnerEdit = ownerEdit;
            find.EditValueChanged += (s, e) => OwnerEdit.Properties.View.ApplyFindFilter(Convert.ToString(find.EditValue));
            Controls.Add(grid);
            Controls.Add(find);
            Bind();
        }

        readonly TextEdit find = new TextEdit { Name = "teFind", Dock = DockStyle.Top };
        readonly DevExpress.XtraGrid.GridControl grid = new DevExpress.XtraGrid.GridControl { Dock = DockStyle.Fill };
        DevExpress.XtraGrid.Views.Grid.GridView boundView;

        /// <summary>Shows the owner's current view and data source; a double click on a row picks it.</summary>
        internal void Bind()
        {
            var view = OwnerEdit.Properties.View;
            if (view != boundView)
            {
                if (boundView != null) boundView.DoubleClick -= ViewDoubleClick;
                view.DoubleClick += ViewDoubleClick;
                grid.MainView = boundView = view;
            }
            grid.DataSource = OwnerEdit.Properties.DataSource;
        }

        void ViewDoubleClick(object sender, EventArgs e) => OwnerEdit.ClosePopup();
        public SearchLookUpEdit OwnerEdit { get; }
    }
}
