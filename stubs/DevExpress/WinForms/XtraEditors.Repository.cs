// Stand-in for DevExpress XtraEditors (WinForms), namespace DevExpress.XtraEditors.Repository: the repository items that hold
// each editor's settings (an editor's Properties) and serve as grid cell editors. Display text and text parsing (masks,
// CustomDisplayText, ParseEditValue) and the lookup value <-> display mapping over a data source are done here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>Settings of an editor; shared by the editor that owns it and by grid columns that use it as cell editor.</summary>
    public partial class RepositoryItem : Component, ISupportInitialize
    {
        public RepositoryItem() { }
        /// <summary>Designer code starts here and then lists every button itself, so the default button is dropped.</summary>
        public void BeginInit() { BeginUpdate(); (this as RepositoryItemButtonEdit)?.DropDefaultButton(); }
        public void EndInit() => EndUpdate();
        public BaseEdit OwnerEdit { get; private set; }
        internal void SetOwner(BaseEdit owner) => OwnerEdit = owner;

        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public event CustomDisplayTextEventHandler CustomDisplayText;
        public event ConvertEditValueEventHandler ParseEditValue;
        public event EventHandler PropertiesChanged;
        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event KeyEventHandler KeyDown;
        internal void RaiseEditValueChanged(object sender) => EditValueChanged?.Invoke(sender, EventArgs.Empty);
        internal void RaiseEditValueChanging(object sender, ChangingEventArgs e) => EditValueChanging?.Invoke(sender, e);
        internal void RaiseClick(object sender, EventArgs e) { Click?.Invoke(sender, e); }
        internal void RaiseDoubleClick(object sender, EventArgs e) { DoubleClick?.Invoke(sender, e); }
        internal void RaiseKeyDown(object sender, KeyEventArgs e) { KeyDown?.Invoke(sender, e); }

        int updateCount;
        public void BeginUpdate() => updateCount++;
        public void EndUpdate() { if (--updateCount <= 0) { updateCount = 0; OnPropertiesChanged(); } }
        /// <summary>Tells the owner editor that a setting changed, so it re-applies settings and display text.</summary>
        protected internal void OnPropertiesChanged()
        {
            if (updateCount > 0) return;
            OwnerEdit?.ApplyProperties();
            PropertiesChanged?.Invoke(this, EventArgs.Empty);
        }

        bool readOnly;
        public bool ReadOnly { get => readOnly; set { readOnly = value; OnPropertiesChanged(); } }
        public string Name { get; set; }
        public object Tag { get; set; }
        public bool AutoHeight { get; set; } = true;
        public bool AllowFocused { get; set; } = true;
        public BorderStyles BorderStyle { get; set; }
        public ContextMenuStrip ContextMenuStrip { get; set; }
        public bool UseReadOnlyAppearance { get; set; } = true;
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceFocused { get; } = new AppearanceObject();
        public AppearanceObject AppearanceReadOnly { get; } = new AppearanceObject();
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public string EditorTypeName => GetType().Name.Replace("RepositoryItem", "");

        /// <summary>Copies the settings of another item: its public settable properties, the contents of its collections
        /// (buttons, items, columns), the mask, and its event handlers (so an editor made from a grid column's item raises the item's events).</summary>
        public virtual void Assign(RepositoryItem item)
        {
            if (item == null || item == this) return;
            BeginUpdate();
            try
            {
                foreach (var p in GetType().GetProperties())
                {
                    if (p.GetIndexParameters().Length > 0 || p.DeclaringType == typeof(Component) || p.Name == "Site") continue;
                    var src = item.GetType().GetProperty(p.Name);
                    if (src == null || !src.CanRead) continue;
                    if (p.GetSetMethod() != null && p.PropertyType.IsAssignableFrom(src.PropertyType)) { try { p.SetValue(this, src.GetValue(item)); } catch (Exception) { } }
                    else if (p.GetSetMethod() == null && typeof(IList).IsAssignableFrom(p.PropertyType) && p.PropertyType == src.PropertyType
                             && p.GetValue(this) is IList to && src.GetValue(item) is IList from && !to.IsReadOnly && !to.IsFixedSize)
                    { to.Clear(); foreach (var x in from) to.Add(x); }
                }
                if (this is RepositoryItemTextEdit t && item is RepositoryItemTextEdit s) t.Mask.Assign(s.Mask);
                for (var type = item.GetType(); type != typeof(Component); type = type.BaseType)
                {
                    if (!type.IsInstanceOfType(this)) continue;
                    foreach (var f in type.GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.DeclaredOnly))
                        if (typeof(Delegate).IsAssignableFrom(f.FieldType) && f.GetValue(item) is Delegate d)
                            f.SetValue(this, Delegate.Combine(f.GetValue(this) as Delegate, d));
                }
            }
            finally { EndUpdate(); }
        }

        /// <summary>Creates the editor this item configures (TextEdit for RepositoryItemTextEdit, ...), with a copy of these settings.</summary>
        public virtual BaseEdit CreateEditor()
        {
            var type = typeof(BaseEdit).Assembly.GetType("DevExpress.XtraEditors." + EditorTypeName) ?? typeof(TextEdit);
            var editor = (BaseEdit)Activator.CreateInstance(type);
            editor.Properties.Assign(this);
            return editor;
        }

        /// <summary>The text shown for a value: formatting (mask used as display format, DisplayFormat), then CustomDisplayText.</summary>
        public virtual string GetDisplayText(object editValue)
        {
            string text = FormatValue(editValue);
            if (CustomDisplayText != null)
            {
                var e = new CustomDisplayTextEventArgs(editValue, text);
                CustomDisplayText(this, e);
                text = e.DisplayText;
            }
            return text ?? "";
        }

        protected virtual string FormatValue(object value)
        {
            if (value == null || value is DBNull) return "";
            if (!string.IsNullOrEmpty(DisplayFormat.FormatString) && value is IFormattable f1)
                try { return FormatString(f1, DisplayFormat.FormatString); } catch (FormatException) { }
            return Convert.ToString(value, CultureInfo.CurrentCulture);
        }

        internal static string FormatString(IFormattable value, string format)
            => format.Contains("{0") ? string.Format(CultureInfo.CurrentCulture, format, value) : value.ToString(format, CultureInfo.CurrentCulture);

        /// <summary>Turns typed text into an edit value: ParseEditValue handlers first, then the editor's own conversion.</summary>
        internal object ParseText(string text)
        {
            if (ParseEditValue != null)
            {
                var e = new ConvertEditValueEventArgs(text);
                ParseEditValue(this, e);
                if (e.Handled || !ReferenceEquals(e.Value, text)) return e.Value;
            }
            return ConvertText(text);
        }

        protected virtual object ConvertText(string text) => text;

    }

    /// <summary>Format settings (DisplayFormat / EditFormat).</summary>
    public partial class FormatInfo
    {
        public string FormatString { get; set; } = "";
    }

    public partial class RepositoryItemTextEdit : RepositoryItem
    {
        public RepositoryItemTextEdit() { Mask.Changed += (s, e) => OnPropertiesChanged(); }
        int maxLength; char passwordChar; bool useSystemPasswordChar; CharacterCasing casing; string nullText = "", nullValuePrompt = "";
        public int MaxLength { get => maxLength; set { maxLength = value; OnPropertiesChanged(); } }
        public char PasswordChar { get => passwordChar; set { passwordChar = value; OnPropertiesChanged(); } }
        public bool UseSystemPasswordChar { get => useSystemPasswordChar; set { useSystemPasswordChar = value; OnPropertiesChanged(); } }
        public CharacterCasing CharacterCasing { get => casing; set { casing = value; OnPropertiesChanged(); } }
        public string NullText { get => nullText; set { nullText = value ?? ""; OnPropertiesChanged(); } }
        public string NullValuePrompt { get => nullValuePrompt; set { nullValuePrompt = value ?? ""; OnPropertiesChanged(); } }
        public bool NullValuePromptShowForEmptyValue { get; set; }
        public bool ShowNullValuePrompt { get; set; }
        public bool ShowNullValuePromptWhenFocused { get; set; }
        public bool UseAdvancedMode { get; set; }
        public AdvancedModeOptions AdvancedModeOptions { get; } = new AdvancedModeOptions();
        public MaskProperties Mask { get; } = new MaskProperties();
        public MaskSettings MaskSettings { get; } = new MaskSettings();
        /// <summary>Lets the user type text that the mask does not describe.</summary>
        public void EnableNonMaskedInput() => Mask.MaskType = MaskType.None;
        public EditValueChangedFiringMode EditValueChangedFiringMode { get; set; }

        protected override string FormatValue(object value)
        {
            if (value == null || value is DBNull) return NullText;
            if (Mask.UseMaskAsDisplayFormat && !string.IsNullOrEmpty(Mask.EditMask) && value is IFormattable f && Mask.MaskType != MaskType.RegEx && Mask.MaskType != MaskType.Regular && Mask.MaskType != MaskType.Simple)
                try { return FormatString(f, Mask.EditMask); } catch (FormatException) { }
            return base.FormatValue(value);
        }

        /// <summary>Text to value by the mask type: numbers become Decimal, dates DateTime, time spans TimeSpan; other text stays a string.</summary>
        protected override object ConvertText(string text)
        {
            switch (Mask.MaskType)
            {
                case MaskType.Numeric:
                    if (string.IsNullOrWhiteSpace(text)) return null;
                    return decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, out var d) ? (object)d : text;
                case MaskType.DateTime:
                case MaskType.DateTimeAdvancingCaret:
                    if (string.IsNullOrWhiteSpace(text)) return null;
                    if (!string.IsNullOrEmpty(Mask.EditMask) && Mask.EditMask.Length > 1 &&
                        DateTime.TryParseExact(text, Mask.EditMask, CultureInfo.CurrentCulture, DateTimeStyles.None, out var dx)) return dx;
                    return DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, out var dt) ? (object)dt : text;
                case MaskType.TimeSpan:
                case MaskType.TimeSpanAdvancingCaret:
                    if (string.IsNullOrWhiteSpace(text)) return null;
                    return TimeSpan.TryParse(text, CultureInfo.CurrentCulture, out var ts) ? (object)ts : text;
                default:
                    return text;
            }
        }
    }

    public partial class AdvancedModeOptions { public string Label { get; set; } }

    /// <summary>Mask settings in the newer MaskSettings form; Set(name, value) keeps the pairs.</summary>
    public partial class MaskSettings
    {
        readonly Dictionary<string, object> values = new Dictionary<string, object>();
        public void Set(string name, object value) => values[name] = value;
    }

    public partial class RepositoryItemMemoEdit : RepositoryItemTextEdit
    {
        ScrollBars scrollBars = ScrollBars.Vertical;
        public ScrollBars ScrollBars { get => scrollBars; set { scrollBars = value; OnPropertiesChanged(); } }
        public bool WordWrap { get; set; } = true;
    }

    public partial class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        readonly EditorButton defaultButton;
        public RepositoryItemButtonEdit() { Buttons.CollectionChanged += (s, e) => OnPropertiesChanged(); Buttons.Add(defaultButton = new EditorButton()); }
        internal void DropDefaultButton() { if (Buttons.Count == 1 && Buttons[0] == defaultButton) Buttons.Clear(); }
        public event ButtonPressedEventHandler ButtonClick;
        internal void RaiseButtonClick(object sender, ButtonPressedEventArgs e) { ButtonClick?.Invoke(sender, e); }
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        TextEditStyles textEditStyle;
        public TextEditStyles TextEditStyle { get => textEditStyle; set { textEditStyle = value; OnPropertiesChanged(); } }
        public int ActionButtonIndex { get; set; }
    }

    public partial class RepositoryItemHypertextLabel : RepositoryItemButtonEdit { }

    public partial class RepositoryItemPopupBase : RepositoryItemButtonEdit
    {
        public RepositoryItemPopupBase() { if (Buttons.Count > 0) Buttons[0].Kind = ButtonPredefines.Combo; }
        public event CancelEventHandler BeforePopup;
        public event EventHandler Popup;
        public event CloseUpEventHandler CloseUp;
        public event ClosedEventHandler Closed;
        internal void RaiseBeforePopup(object sender, CancelEventArgs e) { BeforePopup?.Invoke(sender, e); }
        internal void RaisePopup(object sender) => Popup?.Invoke(sender, EventArgs.Empty);
        internal void RaiseCloseUp(object sender, CloseUpEventArgs e) => CloseUp?.Invoke(sender, e);
        internal void RaiseClosed(object sender, ClosedEventArgs e) => Closed?.Invoke(sender, e);
        public Size PopupFormSize { get; set; }
        public Size PopupFormMinSize { get; set; }
        public bool PopupSizeable { get; set; } = true;
        public bool ShowPopupShadow { get; set; } = true;
        public DefaultBoolean AllowNullInput { get; set; }
        public Keys CloseUpKey { get; set; }
        public AppearanceObject AppearanceDropDown { get; } = new AppearanceObject();
    }

    public partial class RepositoryItemComboBox : RepositoryItemPopupBase
    {
        public ComboBoxItemCollection Items { get; } = new ComboBoxItemCollection();
        public int DropDownRows { get; set; } = 7;
        public int DropDownItemHeight { get; set; }
        public bool CaseSensitiveSearch { get; set; }
        public HighlightStyle HighlightedItemStyle { get; set; }
    }

    public partial class RepositoryItemImageComboBox : RepositoryItemPopupBase
    {
        public ImageComboBoxItemCollection Items { get; } = new ImageComboBoxItemCollection();
        public object SmallImages { get; set; }
        public object LargeImages { get; set; }
        public HorzAlignment GlyphAlignment { get; set; }
        public int DropDownRows { get; set; } = 7;
        protected override string FormatValue(object value)
        {
            var item = Items.GetItem(value);
            return item != null ? item.Description ?? "" : base.FormatValue(value);
        }
        protected override object ConvertText(string text)
        {
            foreach (var i in Items) if (string.Equals(i.Description, text, StringComparison.CurrentCultureIgnoreCase)) return i.Value;
            return text;
        }
    }

    /// <summary>Common base of lookups bound to a data source: maps values (ValueMember) to display text (DisplayMember).</summary>
    public partial class RepositoryItemLookUpEditBase : RepositoryItemPopupBase
    {
        object dataSource; string valueMember = "", displayMember = "";
        public object DataSource { get => dataSource; set { dataSource = value; OnDataSourceChanged(); } }
        public string ValueMember { get => valueMember; set { valueMember = value ?? ""; OnPropertiesChanged(); } }
        public string DisplayMember { get => displayMember; set { displayMember = value ?? ""; OnPropertiesChanged(); } }
        public BestFitMode BestFitMode { get; set; }
        public event ProcessNewValueEventHandler ProcessNewValue;
        public bool CaseSensitiveSearch { get; set; }
        public int DropDownRows { get; set; } = 7;
        protected virtual void OnDataSourceChanged() => OnPropertiesChanged();

        /// <summary>The rows of the data source (DataTable/DataView rows as DataRowView, list items as they are).</summary>
        internal IList GetRows() => ListData.GetRows(DataSource);
        public object GetDataSourceValue(string fieldName, int rowIndex)
        {
            var rows = GetRows();
            return rowIndex >= 0 && rowIndex < rows.Count ? ListData.Field(rows[rowIndex], fieldName) : null;
        }
        public object GetDataSourceValue(LookUpColumnInfo column, int rowIndex) => GetDataSourceValue(column?.FieldName, rowIndex);
        public int GetIndexByKeyValue(object keyValue)
        {
            var rows = GetRows();
            for (int i = 0; i < rows.Count; i++) if (ListData.ValueEquals(ListData.Field(rows[i], ValueMember), keyValue)) return i;
            return -1;
        }
        internal object GetKeyValue(int rowIndex) => GetDataSourceValue(ValueMember, rowIndex);
        internal object GetKeyValueByDisplayText(string displayText)
        {
            var rows = GetRows();
            foreach (var r in rows)
                if (string.Equals(Convert.ToString(ListData.Field(r, DisplayMember)), displayText, CaseSensitiveSearch ? StringComparison.CurrentCulture : StringComparison.CurrentCultureIgnoreCase))
                    return ListData.Field(r, ValueMember);
            return null;
        }

        protected override string FormatValue(object value)
        {
            if (value == null || value is DBNull) return NullText;
            int i = GetIndexByKeyValue(value);
            if (i < 0) return DataSource == null ? base.FormatValue(value) : NullText;
            return Convert.ToString(GetDataSourceValue(DisplayMember, i), CultureInfo.CurrentCulture);
        }

        protected override object ConvertText(string text)
        {
            if (string.IsNullOrEmpty(text)) return null;
            var key = GetKeyValueByDisplayText(text);
            if (key != null) return key;
            if (ProcessNewValue != null)
            {
                var e = new ProcessNewValueEventArgs(text);
                ProcessNewValue(this, e);
                if (e.Handled) return GetKeyValueByDisplayText(Convert.ToString(e.DisplayValue)) ?? e.DisplayValue;
            }
            return OwnerEdit?.EditValue;
        }
    }

    public partial class RepositoryItemLookUpEdit : RepositoryItemLookUpEditBase
    {
        public LookUpColumnInfoCollection Columns { get; } = new LookUpColumnInfoCollection();
        public bool ShowFooter { get; set; } = true;
        public bool ShowHeader { get; set; } = true;
        public bool ShowLines { get; set; } = true;
        public int DropDownItemHeight { get; set; }
        public HighlightStyle HighlightedItemStyle { get; set; }
        public ContextImageOptions ContextImageOptions { get; } = new ContextImageOptions();
        /// <summary>Adds a column for every field of the data source.</summary>
        public void PopulateColumns()
        {
            Columns.Clear();
            foreach (var name in ListData.FieldNames(DataSource)) Columns.Add(new LookUpColumnInfo(name, name));
        }
    }

    public partial class ContextImageOptions { public Image Image { get; set; } public DevExpress.Utils.Svg.SvgImage SvgImage { get; set; } }

    public partial class RepositoryItemGridLookUpEditBase : RepositoryItemLookUpEditBase
    {
        DevExpress.XtraGrid.Views.Grid.GridView view;
        public RepositoryItemGridLookUpEditBase() { view = new DevExpress.XtraGrid.Views.Grid.GridView(); }
        /// <summary>The grid view shown in the popup (a DevExpress.XtraGrid GridView), inside the popup's own grid control.</summary>
        public DevExpress.XtraGrid.Views.Grid.GridView View
        {
            get { if (view.GridControl == null) view.GridControl = new DevExpress.XtraGrid.GridControl(); return view; }
            set => view = value;
        }
        public DevExpress.XtraGrid.Views.Base.ColumnView PopupView { get => view; set => view = value as DevExpress.XtraGrid.Views.Grid.GridView ?? view; }
        public PopupFilterMode PopupFilterMode { get; set; }
        public bool ShowFooter { get; set; }
    }

    public partial class RepositoryItemSearchLookUpEdit : RepositoryItemGridLookUpEditBase
    {
        public bool ShowClearButton { get; set; } = true;
    }

    public partial class RepositoryItemCheckedComboBoxEdit : RepositoryItemPopupBase
    {
        object dataSource; string valueMember = "", displayMember = "";
        public RepositoryItemCheckedComboBoxEdit() { SeparatorChar = ','; }
        public CheckedListBoxItemCollection Items { get; } = new CheckedListBoxItemCollection();
        /// <summary>Setting the data source fills Items with one unchecked item per row (ValueMember / DisplayMember).</summary>
        public object DataSource { get => dataSource; set { dataSource = value; FillItems(); } }
        public string ValueMember { get => valueMember; set { valueMember = value ?? ""; FillItems(); } }
        public string DisplayMember { get => displayMember; set { displayMember = value ?? ""; FillItems(); } }
        public char SeparatorChar { get; set; }
        public bool IncrementalSearch { get; set; }
        public int DropDownRows { get; set; } = 7;

        void FillItems()
        {
            if (dataSource == null) return;
            Items.Clear();
            foreach (var row in ListData.GetRows(dataSource))
            {
                var v = ListData.Field(row, ValueMember);
                Items.Add(new CheckedListBoxItem(v, Convert.ToString(string.IsNullOrEmpty(DisplayMember) ? v : ListData.Field(row, DisplayMember))));
            }
            OnPropertiesChanged();
        }

        /// <summary>The checked values joined by the separator (as the editor's EditValue holds them).</summary>
        public object GetCheckedItems()
            => string.Join(SeparatorChar + " ", Items.Where(i => i.CheckState == CheckState.Checked).Select(i => Convert.ToString(i.Value, CultureInfo.CurrentCulture)));

        /// <summary>Checks the items whose values are listed in the text (separated by SeparatorChar), unchecks the others.</summary>
        internal void CheckFromValue(object editValue)
        {
            var parts = editValue == null || editValue is DBNull ? new HashSet<string>()
                : new HashSet<string>(Convert.ToString(editValue, CultureInfo.CurrentCulture).Split(SeparatorChar).Select(s => s.Trim()).Where(s => s.Length > 0));
            foreach (var i in Items) i.CheckState = parts.Contains(Convert.ToString(i.Value, CultureInfo.CurrentCulture)) ? CheckState.Checked : CheckState.Unchecked;
        }

        protected override string FormatValue(object value)
        {
            if (value == null || value is DBNull || Convert.ToString(value) == "") return NullText;
            var parts = Convert.ToString(value, CultureInfo.CurrentCulture).Split(SeparatorChar).Select(s => s.Trim()).Where(s => s.Length > 0);
            return string.Join(SeparatorChar + " ", parts.Select(p => Items.FirstOrDefault(i => Convert.ToString(i.Value, CultureInfo.CurrentCulture) == p)?.ToString() ?? p));
        }
        protected override object ConvertText(string text) => OwnerEdit?.EditValue;
    }

    public partial class RepositoryItemDateEdit : RepositoryItemPopupBase
    {
        public RepositoryItemDateEdit() { Mask.MaskType = MaskType.DateTime; Mask.EditMask = "d"; Mask.UseMaskAsDisplayFormat = true; }
        public DateTime MinValue { get; set; } = DateTime.MinValue;
        public DateTime MaxValue { get; set; } = DateTime.MinValue;
        public RepositoryItemTimeEdit CalendarTimeProperties { get; } = new RepositoryItemTimeEdit();
    }

    public partial class RepositoryItemTimeEdit : RepositoryItemButtonEdit
    {
        public RepositoryItemTimeEdit() { Mask.MaskType = MaskType.DateTime; Mask.EditMask = "T"; Mask.UseMaskAsDisplayFormat = true; Buttons.Clear(); }
    }

    public partial class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        public RepositoryItemSpinEdit() { Buttons.Clear(); Mask.MaskType = MaskType.Numeric; Mask.EditMask = "N00"; }
        decimal minValue, maxValue;
        public decimal MinValue { get => minValue; set { minValue = value; OnPropertiesChanged(); } }
        public decimal MaxValue { get => maxValue; set { maxValue = value; OnPropertiesChanged(); } }
        public decimal Increment { get; set; } = 1m;
        public bool IsFloatValue { get; set; } = true;
        public DefaultBoolean AllowNullInput { get; set; }
        /// <summary>Keeps a value between MinValue and MaxValue when both are set (MaxValue greater than MinValue).</summary>
        internal decimal Clamp(decimal v) => MaxValue > MinValue ? Math.Min(MaxValue, Math.Max(MinValue, v)) : v;
        protected override string FormatValue(object value)
        {
            if (value == null || value is DBNull) return NullText;
            if (!Mask.UseMaskAsDisplayFormat && IsFloatValue && value is decimal d) return d.ToString(CultureInfo.CurrentCulture);
            return base.FormatValue(value);
        }
        protected override object ConvertText(string text)
        {
            if (string.IsNullOrWhiteSpace(text)) return AllowNullInput == DefaultBoolean.True ? null : (object)0m;
            return decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, out var d) ? Clamp(IsFloatValue ? d : Math.Round(d)) : OwnerEdit?.EditValue;
        }
    }

    public partial class RepositoryItemCheckEdit : RepositoryItem
    {
        public string Caption { get; set; } = "";
        public object ValueChecked { get; set; } = true;
        public object ValueUnchecked { get; set; } = false;
        public object ValueGrayed { get; set; }
        public bool AllowGrayed { get; set; }
        public StyleIndeterminate NullStyle { get; set; }
        /// <summary>The check state a value stands for: ValueChecked / ValueUnchecked / ValueGrayed, else a Boolean reading of the value.</summary>
        internal CheckState StateOf(object value)
        {
            if (ListData.ValueEquals(value, ValueChecked)) return CheckState.Checked;
            if (ListData.ValueEquals(value, ValueUnchecked)) return CheckState.Unchecked;
            if (AllowGrayed && ListData.ValueEquals(value, ValueGrayed)) return CheckState.Indeterminate;
            if (value == null || value is DBNull) return NullStyle == StyleIndeterminate.Checked ? CheckState.Checked : CheckState.Unchecked;
            try { return Convert.ToBoolean(value, CultureInfo.InvariantCulture) ? CheckState.Checked : CheckState.Unchecked; } catch { return CheckState.Unchecked; }
        }
        internal object ValueOf(CheckState state) => state == CheckState.Checked ? ValueChecked : state == CheckState.Indeterminate ? ValueGrayed : ValueUnchecked;
        protected override string FormatValue(object value) => StateOf(value) == CheckState.Checked ? "Checked" : "Unchecked";
    }

    public partial class RepositoryItemToggleSwitch : RepositoryItemCheckEdit
    {
        public string OnText { get; set; } = "On";
        public string OffText { get; set; } = "Off";
        public bool ShowText { get; set; } = true;
        public object ValueOn { get => ValueChecked; set => ValueChecked = value; }
        public object ValueOff { get => ValueUnchecked; set => ValueUnchecked = value; }
    }

    public partial class RepositoryItemPictureEdit : RepositoryItem
    {
        public bool ShowMenu { get; set; } = true;
        public CameraMenuItemVisibility ShowCameraMenuItem { get; set; }
        public string NullText { get; set; } = "";
    }

    public partial class RepositoryItemProgressBar : RepositoryItem
    {
        public int Maximum { get; set; } = 100;
        public bool ShowTitle { get; set; }
    }

    public partial class RepositoryItemRichTextEdit : RepositoryItem
    {
        public DevExpress.XtraRichEdit.DocumentFormat DocumentFormat { get; set; }
        public bool ShowCaretInReadOnly { get; set; } = true;
    }


    public partial class RepositoryItemCollection : System.Collections.ObjectModel.Collection<RepositoryItem>
    {
        public void AddRange(RepositoryItem[] items) { foreach (var i in items) Add(i); }

        /// <summary>Creates, adds and returns the repository item of an editor named as the editors are ("ImageComboBoxEdit", "TextEdit", ...).</summary>
        public RepositoryItem Add(string editorName)
        {
            var ns = typeof(RepositoryItem).Namespace + ".RepositoryItem";
            var asm = typeof(RepositoryItem).Assembly;
            var type = asm.GetType(ns + editorName) ?? (editorName.EndsWith("Edit") ? asm.GetType(ns + editorName.Substring(0, editorName.Length - 4)) : null)
                ?? throw new ArgumentException("Unknown editor " + editorName, nameof(editorName));
            var item = (RepositoryItem)Activator.CreateInstance(type);
            Add(item);
            return item;
        }
    }

    /// <summary>Reads rows and fields of any data source the code binds (DataTable, DataView, DataSet, IList, BindingSource, IEnumerable).</summary>
    internal static class ListData
    {
        public static IList GetRows(object source)
        {
            if (source == null) return new object[0];
            object list;
            try { list = ListBindingHelper.GetList(source); } catch { list = source; }
            if (list is IList l) return l;
            if (list is IEnumerable e) return e.Cast<object>().ToList();
            return new object[0];
        }

        public static object Field(object row, string member)
        {
            if (row == null || string.IsNullOrEmpty(member)) return row;
            if (row is DataRowView drv) return drv.Row.Table.Columns.Contains(member) ? drv.Row[member] : null;
            if (row is DataRow dr) return dr.Table.Columns.Contains(member) ? dr[member] : null;
            var pd = TypeDescriptor.GetProperties(row).Find(member, true);
            return pd?.GetValue(row);
        }

        public static IEnumerable<string> FieldNames(object source)
        {
            try { return ListBindingHelper.GetListItemProperties(source).Cast<PropertyDescriptor>().Select(p => p.Name).ToList(); }
            catch { return new string[0]; }
        }

        /// <summary>Equality of two values as a lookup compares keys: nulls and DBNull alike, numbers by value, else Equals.</summary>
        public static bool ValueEquals(object a, object b)
        {
            bool an = a == null || a is DBNull, bn = b == null || b is DBNull;
            if (an || bn) return an && bn;
            if (a.Equals(b)) return true;
            if (IsNumber(a) && IsNumber(b)) return Convert.ToDecimal(a) == Convert.ToDecimal(b);
            if (a is string || b is string) return string.Equals(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture));
            return false;
        }

        static bool IsNumber(object o) => o is byte || o is sbyte || o is short || o is ushort || o is int || o is uint || o is long || o is ulong || o is decimal || o is double || o is float;
    }
}
