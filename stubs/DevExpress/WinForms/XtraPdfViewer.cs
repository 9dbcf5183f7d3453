// Stand-in for DevExpress XtraPdfViewer (WinForms): PdfViewer loads a PDF (file or stream) and shows the text of the current page
// (read with PdfPig) in a read-only text box, with page number and count; a page renderer is not rebuilt. The ribbon/bar items of
// the viewer are plain bar items; zoom is a plain setting.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraBars;
using UglyToad.PdfPig;
using UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor;

namespace DevExpress.XtraPdfViewer
{
    public enum PdfZoomMode { Custom, ActualSize, PageLevel, FitToWidth, FitToVisible }

    public partial class PdfSelectionContent
    {
        internal PdfSelectionContent(string text) { Text = text; }
        public string Text { get; }
    }

    public partial class PdfPopupMenuShowingEventArgs : EventArgs
    {
        public PdfPopupMenuShowingEventArgs(BarItemLinkCollection itemLinks) { ItemLinks = itemLinks; }
        public BarItemLinkCollection ItemLinks { get; }
    }
    public delegate void PdfPopupMenuShowingEventHandler(object sender, PdfPopupMenuShowingEventArgs e);

    public partial class PdfViewer : Control, ISupportInitialize
    {
        private readonly TextBox box = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill };
        private List<string> pages = new List<string>();
        private int current;

        public PdfViewer()
        {
            Controls.Add(box);
            box.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.PageDown || e.KeyCode == Keys.PageUp) { CurrentPageNumber += e.KeyCode == Keys.PageDown ? 1 : -1; e.Handled = true; }
            };
            box.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) PopupMenuShowing?.Invoke(this, new PdfPopupMenuShowingEventArgs(new BarItemLinkCollection())); };
        }

        // Mono leaves a multiline TextBox docked in a plain Control at one line's height: the view is sized here.
        protected override void OnLayout(LayoutEventArgs e) { base.OnLayout(e); box.Bounds = DisplayRectangle; }

        public object MenuManager { get; set; }
        public PdfZoomMode ZoomMode { get; set; } = PdfZoomMode.PageLevel;
        public int PageCount => pages.Count;

        /// <summary>1-based number of the page shown; 0 when no document is open.</summary>
        public int CurrentPageNumber
        {
            get => current;
            set
            {
                current = pages.Count == 0 ? 0 : Math.Max(1, Math.Min(value, pages.Count));
                box.Text = current == 0 ? "" : pages[current - 1];
            }
        }

        public event PdfPopupMenuShowingEventHandler PopupMenuShowing;

        public void LoadDocument(string fileName) => Open(File.ReadAllBytes(fileName));
        public void LoadDocument(Stream stream) => Open(DevExpress.Pdf.PdfDocumentProcessor.ReadAll(stream));

        private byte[] document;
        public void SaveDocument(string fileName) => File.WriteAllBytes(fileName, document ?? throw new InvalidOperationException("No document is open"));

        /// <summary>The Save As command: a save dialog for a .pdf name, then the open document written there.</summary>
        internal void SaveDocumentAs()
        {
            if (document == null) return;
            using (var dialog = new SaveFileDialog { Filter = "PDF Files (*.pdf)|*.pdf", DefaultExt = "pdf" })
                if (dialog.ShowDialog(FindForm()) == DialogResult.OK) SaveDocument(dialog.FileName);
        }

        private void Open(byte[] bytes)
        {
            document = bytes;
            using (var doc = PdfDocument.Open(bytes))
                pages = doc.GetPages().Select(p => ContentOrderTextExtractor.GetText(p).Replace("\n", Environment.NewLine)).ToList();
            CurrentPageNumber = 1;
        }

        /// <summary>The text selected in the page view, or the whole page's text when nothing is selected.</summary>
        public PdfSelectionContent GetSelectionContent() => new PdfSelectionContent(box.SelectionLength > 0 ? box.SelectedText : box.Text);

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraPdfViewer.Bars
{
    /// <summary>Binds the viewer's bar items to a viewer: Save As and the page buttons run on it; the other items carry no command.</summary>
    public partial class PdfBarController : Component, ISupportInitialize
    {
        public PdfBarController() { }
        public PdfBarController(IContainer container) { container?.Add(this); }
        public List<BarItem> BarItems { get; } = new List<BarItem>();
        public PdfViewer Control { get; set; }
        public void BeginInit() { }
        public void EndInit()
        {
            foreach (var item in BarItems)
            {
                if (item is PdfFileSaveAsBarItem) item.ItemClick += (s, e) => Control?.SaveDocumentAs();
                else if (item is PdfPreviousPageBarItem) item.ItemClick += (s, e) => { if (Control != null) Control.CurrentPageNumber--; };
                else if (item is PdfNextPageBarItem) item.ItemClick += (s, e) => { if (Control != null) Control.CurrentPageNumber++; };
            }
        }
    }

    public partial class PdfFileOpenBarItem : BarButtonItem { }
    public partial class PdfFileSaveAsBarItem : BarButtonItem { }
    public partial class PdfFilePrintBarItem : BarButtonItem { }
    public partial class PdfPreviousPageBarItem : BarButtonItem { }
    public partial class PdfNextPageBarItem : BarButtonItem { }
    public partial class PdfFindTextBarItem : BarButtonItem { }
    public partial class PdfZoomOutBarItem : BarButtonItem { }
    public partial class PdfZoomInBarItem : BarButtonItem { }
    public partial class PdfExportFormDataBarItem : BarButtonItem { }
    public partial class PdfImportFormDataBarItem : BarButtonItem { }
    public partial class PdfExactZoomListBarSubItem : BarSubItem { }
    public partial class PdfZoom10CheckItem : BarCheckItem { }
    public partial class PdfZoom25CheckItem : BarCheckItem { }
    public partial class PdfZoom50CheckItem : BarCheckItem { }
    public partial class PdfZoom75CheckItem : BarCheckItem { }
    public partial class PdfZoom100CheckItem : BarCheckItem { }
    public partial class PdfZoom125CheckItem : BarCheckItem { }
    public partial class PdfZoom150CheckItem : BarCheckItem { }
    public partial class PdfZoom200CheckItem : BarCheckItem { }
    public partial class PdfZoom400CheckItem : BarCheckItem { }
    public partial class PdfZoom500CheckItem : BarCheckItem { }
    public partial class PdfSetActualSizeZoomModeCheckItem : BarCheckItem { }
    public partial class PdfSetPageLevelZoomModeCheckItem : BarCheckItem { }
    public partial class PdfSetFitWidthZoomModeCheckItem : BarCheckItem { }
    public partial class PdfSetFitVisibleZoomModeCheckItem : BarCheckItem { }
    public partial class PdfRibbonPage : XtraBars.Ribbon.RibbonPage { }
    public partial class PdfFormDataRibbonPage : XtraBars.Ribbon.RibbonPage { }
    public partial class PdfFileRibbonPageGroup : XtraBars.Ribbon.RibbonPageGroup { }
    public partial class PdfNavigationRibbonPageGroup : XtraBars.Ribbon.RibbonPageGroup { }
    public partial class PdfZoomRibbonPageGroup : XtraBars.Ribbon.RibbonPageGroup { }
    public partial class PdfFormDataBarPageGroup : XtraBars.Ribbon.RibbonPageGroup { }
}
