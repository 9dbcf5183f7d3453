// Stand-in for DevExpress XtraRichEdit (WinForms): RichEditControl edits the RichEdit document stand-in (RichEdit.cs) through a
// multiline TextBox (plain text in view, the document keeps Text/RtfText/HtmlText), with its options, views, context menu and
// the ribbon groups the designers place. Rulers, zoom and layout views are plain settings.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Docs.Stub;
using DevExpress.Office;
using DevExpress.Office.Services;
using DevExpress.Utils.Menu;
using DevExpress.XtraRichEdit.API.Native;
using TextBox = System.Windows.Forms.TextBox;
using NativeDocument = DevExpress.XtraRichEdit.API.Native.Document;

namespace DevExpress.XtraRichEdit
{
    public enum RichEditViewType { Simple, Draft, PrintLayout }
    public enum RichEditRulerVisibility { Auto, Visible, Hidden }

    public partial class AutoCorrectOptions { public bool UseSpellCheckerSuggestions { get; set; } }
    public partial class HtmlDocumentExporterOptions { public string TabMarker { get; set; } = "\t"; }
    public partial class RichEditDocumentExportOptions { public HtmlDocumentExporterOptions Html { get; } = new HtmlDocumentExporterOptions(); }
    public partial class FieldOptions { public bool UseCurrentCultureDateTimeFormat { get; set; } }
    public partial class RichEditMailMergeOptions { public bool KeepLastParagraph { get; set; } }
    public partial class HorizontalRulerOptions
    {
        public RichEditRulerVisibility Visibility { get; set; }
        public bool ShowLeftIndent { get; set; } = true;
        public bool ShowRightIndent { get; set; } = true;
        public bool ShowTabs { get; set; } = true;
    }
    public partial class VerticalRulerOptions { public RichEditRulerVisibility Visibility { get; set; } }

    public partial class RichEditControlOptions
    {
        public AutoCorrectOptions AutoCorrect { get; } = new AutoCorrectOptions();
        public RichEditDocumentExportOptions Export { get; } = new RichEditDocumentExportOptions();
        public FieldOptions Fields { get; } = new FieldOptions();
        public RichEditMailMergeOptions MailMerge { get; } = new RichEditMailMergeOptions();
        public HorizontalRulerOptions HorizontalRuler { get; } = new HorizontalRulerOptions();
        public VerticalRulerOptions VerticalRuler { get; } = new VerticalRulerOptions();
    }

    public partial class DraftView { public DevExpress.Portable.PortablePadding Padding { get; set; } }
    public partial class PrintLayoutView { public float ZoomFactor { get; set; } = 1f; }
    public partial class RichEditViewRepository
    {
        public DraftView DraftView { get; } = new DraftView();
        public PrintLayoutView PrintLayoutView { get; } = new PrintLayoutView();
    }

    public partial class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(DXPopupMenu menu) { Menu = menu; }
        public DXPopupMenu Menu { get; set; }
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    /// <summary>Rich text editor: the document is the RichEdit stand-in's Document; the view is a multiline text box showing its text.</summary>
    public partial class RichEditControl : Control, ISupportInitialize
    {
        private readonly RichEditDocumentServer server = new RichEditDocumentServer();
        private readonly TextBox box = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, AcceptsTab = true, AcceptsReturn = true, WordWrap = true };
        private readonly UriProviderService uriService = new UriProviderService();
        private bool syncing;
        private string shown = "";

        public RichEditControl()
        {
            server.Document.Changed = RefreshView;
            server.Document.Caret = () => box.SelectionStart;
            server.Document.MoveCaret = p => box.SelectionStart = Math.Min(p, box.TextLength);
            box.TextChanged += (s, e) => { if (!syncing) { shown = box.Text; server.Text = box.Text; } };
            box.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) ShowMenu(e.Location); };
            Controls.Add(box);
            RefreshView();
        }

        // Mono leaves a multiline TextBox docked in a plain Control at one line's height: the view is sized here.
        protected override void OnLayout(LayoutEventArgs e) { base.OnLayout(e); box.Bounds = DisplayRectangle; }

        public NativeDocument Document => server.Document;
        public RichEditControlOptions Options { get; } = new RichEditControlOptions();
        public RichEditViewRepository Views { get; } = new RichEditViewRepository();
        public RichEditViewType ActiveViewType { get; set; } = RichEditViewType.PrintLayout;
        public DocumentUnit Unit { get => Document.Unit; set => Document.Unit = value; }
        /// <summary>
        /// Fixed at 96 in this stub, unlike DevExpress, whose control reports the horizontal
        /// resolution of the screen it is shown on.
        /// </summary>
        public float DpiX => 96f;
        public object MenuManager { get; set; }
        public XtraSpellChecker.SpellChecker SpellChecker { get; set; }
        public bool ReadOnly { get => box.ReadOnly; set => box.ReadOnly = value; }

        /// <summary>Setting an empty text starts a new empty document (EmptyDocumentCreated).</summary>
        public override string Text
        {
            get => Document.Text;
            set { server.Text = value ?? ""; RefreshView(); if (string.IsNullOrEmpty(value)) EmptyDocumentCreated?.Invoke(this, EventArgs.Empty); }
        }
        public string RtfText { get => server.RtfText; set { server.RtfText = value; RefreshView(); } }
        public string HtmlText { get => server.HtmlText; set { server.HtmlText = value; RefreshView(); } }

        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event EventHandler DocumentLoaded;
        public event EventHandler EmptyDocumentCreated;

        public void LoadDocument(string fileName) { server.LoadDocument(fileName); Loaded(); }
        public void LoadDocument(string fileName, DocumentFormat format) { server.LoadDocument(fileName, format); Loaded(); }
        public void LoadDocument(Stream stream, DocumentFormat format) { server.LoadDocument(stream, format); Loaded(); }
        public void SaveDocument(string fileName, DocumentFormat format) => server.SaveDocument(fileName, format);
        public void SaveDocument(Stream stream, DocumentFormat format) => server.SaveDocument(stream, format);
        private void Loaded() { RefreshView(); DocumentLoaded?.Invoke(this, EventArgs.Empty); }

        /// <summary>Services the editor offers (the URI provider service used by HTML export).</summary>
        public T GetService<T>() where T : class => uriService as T;
        /// <summary>
        /// In this stub both lookups know only the URI provider service: GetService&lt;T&gt; gives
        /// null for any other type and this override falls back to Control. The DevExpress control
        /// offers many services of its own.
        /// </summary>
        protected override object GetService(Type service) => service.IsInstanceOfType(uriService) ? uriService : base.GetService(service);

        /// <summary>Plain: paragraphs and line breaks are both new lines in the text view, which Enter and Shift+Enter already insert.</summary>
        public void AssignShortcutKeyToCommand(Keys key, Keys modifier, Commands.RichEditCommandId command) { }

        private void ShowMenu(Point location)
        {
            // The menu starts empty here, so it shows only the items a PopupMenuShowing handler
            // adds. The DevExpress control hands the handler its built-in context menu, with cut,
            // copy, paste and similar commands, already filled.
            var args = new PopupMenuShowingEventArgs(new DXPopupMenu());
            PopupMenuShowing?.Invoke(this, args);
            if (args.Menu != null && args.Menu.Items.Count > 0) args.Menu.ShowPopup(box, location);
        }

        private void RefreshView()
        {
            var text = Document.Text;
            if (text == shown && box.Text == text) return;
            syncing = true;
            try { box.Text = shown = text; }
            finally { syncing = false; }
        }

        public void BeginInit() { }
        public void EndInit() { }

        protected override void Dispose(bool disposing) { if (disposing) server.Dispose(); base.Dispose(disposing); }

        private sealed class UriProviderService : IUriProviderService
        {
            internal readonly List<IUriProvider> Providers = new List<IUriProvider>();
            public void RegisterProvider(IUriProvider provider) => Providers.Insert(0, provider);
            public void UnregisterProvider(IUriProvider provider) => Providers.Remove(provider);
        }
    }
}

namespace DevExpress.XtraRichEdit.Commands
{
    public enum RichEditCommandId { None, InsertParagraph, InsertLineBreak }
}

namespace DevExpress.XtraRichEdit.Menu
{
    public partial class RichEditMenuItem : DXMenuItem
    {
        public RichEditMenuItem() { }
        public RichEditMenuItem(string caption, EventHandler click) : base(caption, click) { }
        public RichEditMenuItem(string caption, EventHandler click, Image image) : base(caption, click, image) { }
    }
}

namespace DevExpress.XtraRichEdit.UI
{
    public partial class IllustrationsRibbonPageGroup : XtraBars.Ribbon.RibbonPageGroup { }
    public partial class StylesRibbonPageGroup : XtraBars.Ribbon.RibbonPageGroup { }
}

namespace DevExpress.XtraRichEdit.API.Native
{
    public partial class DocumentPosition
    {
        internal SubDocument Owner;
        public SubDocument BeginUpdateDocument() => Owner;
        /// <summary>
        /// Empty in this stub, and BeginUpdateDocument only returns the document without starting a
        /// batch. In DevExpress the pair brackets an update of the document and must be matched.
        /// </summary>
        public void EndUpdateDocument(SubDocument document) { }
        public override string ToString() => Position.ToString();
    }

    public partial class SubDocument
    {
        /// <summary>Inserts plain text at a position (a character offset into the text).</summary>
        public DocumentRange InsertText(DocumentPosition pos, string value)
        {
            value = value ?? "";
            if (this is Document doc) return doc.InsertPlain(pos, value);
            int at = Math.Max(0, Math.Min(pos?.Position ?? text.Length, text.Length));
            text.Insert(at, value);
            return new DocumentRange(at, value.Length);
        }
    }

    public partial class SectionMargins
    {
        public float Left { get; set; }
        public float Top { get; set; }
        public float Right { get; set; }
        public float Bottom { get; set; }
    }

    public partial class SectionPage
    {
        public Drawing.Printing.DXPaperKind PaperKind { get; set; }
        public bool Landscape { get; set; }
    }

    public partial class Section
    {
        public SectionMargins Margins { get; } = new SectionMargins();
    }

    public partial class Document
    {
        internal Action Changed;
        internal Func<int> Caret;
        internal Action<int> MoveCaret;

        public DocumentUnit Unit { get; set; } = DocumentUnit.Document;
        public CharacterProperties DefaultCharacterProperties { get; } = new CharacterProperties { FontName = "Calibri", FontSize = 11 };
        public DocumentPosition CaretPosition => new DocumentPosition(Math.Min(Caret?.Invoke() ?? Text.Length, Text.Length)) { Owner = this };

        public string HtmlText { get => TextFormats.ToHtml(Paragraphs(false)); set { SetParagraphs(TextFormats.FromHtml(value ?? "")); Changed?.Invoke(); } }
        public string RtfText { get => TextFormats.ToRtf(Paragraphs(false), HeaderTexts()); set { SetParagraphs(TextFormats.FromRtf(value ?? "")); Changed?.Invoke(); } }

        /// <summary>HTML of a range of the document; the URI provider is asked for nothing, as the stand-in's documents hold no images.</summary>
        public string GetHtmlText(DocumentRange range, IUriProvider provider)
        {
            var text = Text;
            int start = Math.Min(range?.Start.Position ?? 0, text.Length), end = Math.Min(range?.End.Position ?? text.Length, text.Length);
            return TextFormats.ToHtml(TextFormats.FromPlainText(text.Substring(start, Math.Max(0, end - start))));
        }

        /// <summary>
        /// Both HTML insert methods flatten the markup to plain paragraphs joined by new lines, so
        /// formatting, tables and images are dropped. DevExpress inserts the formatted content.
        /// </summary>
        public DocumentRange AppendHtmlText(string html) => InsertPlain(null, string.Join(Environment.NewLine, TextFormats.FromHtml(html ?? "")));
        public DocumentRange InsertHtmlText(DocumentPosition pos, string html) => InsertPlain(pos, string.Join(Environment.NewLine, TextFormats.FromHtml(html ?? "")));

        internal DocumentRange InsertPlain(DocumentPosition pos, string value)
        {
            var text = Text;
            int at = Math.Max(0, Math.Min(pos?.Position ?? text.Length, text.Length));
            SetParagraphs(TextFormats.FromPlainText(text.Insert(at, value)));
            Changed?.Invoke();
            MoveCaret?.Invoke(at + value.Length);
            return new DocumentRange(at, value.Length);
        }
    }
}
