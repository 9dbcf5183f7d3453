// Stand-in for DevExpress XtraPrinting (WinForms side): export options, the printing system and links with their page settings,
// header/footer and watermark, a print preview through WinForms' PrintPreviewControl, the QR bar code generator settings, and the
// table writer behind the grid/tree exports (NPOI for xls/xlsx, PDFsharp for pdf, OpenXml for docx, text for csv/html/mht/rtf/txt).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Forms;
using DevExpress.Drawing;
using DevExpress.XtraPrinting.Drawing;

namespace DevExpress.XtraPrinting
{
    /// <summary>
    /// Imitates the DevExpress printing and export types. The option, settings and watermark
    /// classes only hold values. A Link turns the rows returned by Table into a page painter stored
    /// on its printing system. RenderPages calls that painter page by page into 100-dpi bitmaps,
    /// which the preview form shows and prints. TableExport writes the same header and row texts to
    /// spreadsheet, text, markup, PDF and Word streams. CreateDocument must run before RenderPages,
    /// because with no painter no pages come out; the preview form runs the first link's
    /// CreateDocument itself when no painter is set.
    /// </summary>
    public enum TextExportMode { Value, Text }
    public enum BrickAlignment { None, Near, Center, Far }
    public enum BrickModifier { None, Detail, DetailHeader, DetailFooter, InnerPageHeader, InnerPageFooter, MarginalHeader, MarginalFooter, ReportHeader, ReportFooter }

    public partial class CsvExportOptions
    {
        public CsvExportOptions() { }
        public CsvExportOptions(string separator, Encoding encoding) { Separator = separator; Encoding = encoding; }
        public string Separator { get; set; } = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator;
        public Encoding Encoding { get; set; } = Encoding.UTF8;
        public TextExportMode TextExportMode { get; set; }
    }
    public partial class XlsExportOptions
    {
        public TextExportMode TextExportMode { get; set; }
        public string SheetName { get; set; } = "";
        public bool ShowGridLines { get; set; }
    }
    public partial class XlsxExportOptions
    {
        public TextExportMode TextExportMode { get; set; }
        public string SheetName { get; set; } = "";
        public bool ShowGridLines { get; set; }
    }

    /// <summary>Stand-in: drawing defaults of a printing system (kept and read back; not used to draw).</summary>
    public partial class BrickGraphics
    {
        public Color BackColor { get; set; } = Color.Transparent;
        public Color BorderColor { get; set; } = Color.Black;
        public Color ForeColor { get; set; } = Color.Black;
        public Color PageBackColor { get; set; } = Color.White;
        public DXFont Font { get; set; }
        public DXFont DefaultFont { get; set; }
        public BrickModifier Modifier { get; set; }
        public DXGraphicsUnit PageUnit { get; set; } = DXGraphicsUnit.Document;
        public bool DeviceIndependentPixel { get; set; }
    }

    public partial class PrintingDocument
    {
        public int AutoFitToPagesWidth { get; set; }
        public float ScaleFactor { get; set; } = 1f;
    }

    /// <summary>Stand-in: page settings; paper, orientation and margins (hundredths of an inch) are used by the preview.</summary>
    public partial class XtraPageSettings
    {
        public bool Landscape { get; set; }
        public PaperKind PaperKind { get; set; } = PaperKind.A4;
        public string PaperName { get; set; } = "";
        public bool RollPaper { get; set; }
        public int LeftMargin { get; set; } = 100;
        public int RightMargin { get; set; } = 100;
        public int TopMargin { get; set; } = 100;
        public int BottomMargin { get; set; } = 100;
        public float LeftMarginF { get => LeftMargin; set => LeftMargin = (int)value; }
        public float RightMarginF { get => RightMargin; set => RightMargin = (int)value; }
        public float TopMarginF { get => TopMargin; set => TopMargin = (int)value; }
        public float BottomMarginF { get => BottomMargin; set => BottomMargin = (int)value; }
    }

    /// <summary>Stand-in: base of printing systems; holds the document a link created.</summary>
    public partial class PrintingSystemBase : Component
    {
        public BrickGraphics Graph { get; } = new BrickGraphics();
        public XtraPageSettings PageSettings { get; } = new XtraPageSettings();
        public PrintingDocument PrintingDocument { get; } = new PrintingDocument();
        public Watermark Watermark { get; } = new Watermark();
        public LinkCollection Links { get; } = new LinkCollection();
        public Margins PageMargins { get; } = new Margins(100, 100, 100, 100);
        public Rectangle PageBounds { get; set; } = new Rectangle(0, 0, 827, 1169);
        public bool Landscape { get => PageSettings.Landscape; set => PageSettings.Landscape = value; }
        /// <summary>Draws one page into the margin bounds; returns whether more pages follow.</summary>
        internal Func<Graphics, Rectangle, int, bool> Painter { get; set; }

        /// <summary>The pages as images (100 dpi, the paper size and margins of PageSettings).</summary>
        internal List<Image> RenderPages()
        {
            var pages = new List<Image>();
            if (Painter == null) return pages;
            // Pages are always A4 at 100 dpi, 827 by 1169 pixels, swapped when landscape.
            // PaperKind and PaperName are not read here, unlike DevExpress, which lays the pages
            // out on the chosen paper. Rendering also stops after 500 pages even if the painter
            // reports more.
            var size = PageSettings.Landscape ? new Size(1169, 827) : new Size(827, 1169);
            var bounds = Rectangle.FromLTRB(PageSettings.LeftMargin, PageSettings.TopMargin, size.Width - PageSettings.RightMargin, size.Height - PageSettings.BottomMargin);
            bool more = true;
            for (int i = 0; more && i < 500; i++)
            {
                var bmp = new Bitmap(size.Width, size.Height);
                using (var g = Graphics.FromImage(bmp)) { g.Clear(Color.White); more = Painter(g, bounds, i); }
                pages.Add(bmp);
            }
            return pages;
        }
        /// <summary>
        /// Exports only the first Link's header and row texts as a plain table through
        /// TableExport.Pdf, with no page header, footer or watermark, and with cells cut short to
        /// fit their column. DevExpress instead exports the document the printing system holds.
        /// With no Link in Links, the tuple is empty and the file gets an empty table.
        /// </summary>
        public void ExportToPdf(string filePath) { var t = Links.OfType<Link>().Select(l => l.Table()).FirstOrDefault(); using (var f = File.Create(filePath)) TableExport.Pdf(f, t.head ?? new string[0], t.rows ?? new List<string[]>(), Landscape); }
    }

    public partial class PrintingSystem : PrintingSystemBase
    {
        public PrintingSystem() { }
        public PrintingSystem(IContainer container) { container?.Add(this); }
    }

    public partial class LinkCollection : Collection<LinkBase>
    {
        public new int Add(LinkBase link) { base.Add(link); return Count - 1; }
    }

    /// <summary>Stand-in: a page header or footer area: three texts (left, centre, right).</summary>
    public partial class PageHeaderArea
    {
        public StringCollection Content { get; } = new StringCollection();
        public DXFont Font { get; set; }
        public BrickAlignment LineAlignment { get; set; }
    }

    public partial class PageHeaderFooter
    {
        public PageHeaderFooter() { }
        public PageHeaderFooter(PageHeaderArea header, PageHeaderArea footer) { Header = header ?? new PageHeaderArea(); Footer = footer ?? new PageHeaderArea(); }
        public PageHeaderArea Header { get; } = new PageHeaderArea();
        public PageHeaderArea Footer { get; } = new PageHeaderArea();
        public bool IncreaseMarginsByContent { get; set; }
    }

    /// <summary>Stand-in: base of the printing links.</summary>
    public partial class LinkBase : Component
    {
        private PrintingSystemBase ps;
        public LinkBase() { }
        public LinkBase(PrintingSystemBase ps) { this.ps = ps; }
        public PrintingSystemBase PrintingSystem { get => ps ?? (ps = new PrintingSystem()); set => ps = value; }
        public object PageHeaderFooter { get; set; } = new PageHeaderFooter();
        public bool Landscape { get => PrintingSystem.PageSettings.Landscape; set => PrintingSystem.PageSettings.Landscape = value; }
        public PaperKind PaperKind { get => PrintingSystem.PageSettings.PaperKind; set => PrintingSystem.PageSettings.PaperKind = value; }
        public Margins Margins { get; set; } = new Margins(100, 100, 100, 100);
        /// <summary>
        /// The base link draws nothing in this stub, since only Link and its subclasses set a page
        /// painter; a DevExpress link builds its document in the printing system.
        /// </summary>
        public virtual void CreateDocument() { }
        public void CreateDocument(PrintingSystemBase ps) { PrintingSystem = ps; CreateDocument(); }
        public void ShowPreviewDialog()
        {
            CreateDocument();
            using (var f = new Preview.PrintPreviewFormEx { PrintingSystem = PrintingSystem }) f.ShowDialog();
        }
    }

    public partial class Link : LinkBase
    {
        public Link() { }
        public Link(PrintingSystemBase ps) : base(ps) { }
        internal virtual (string[] head, List<string[]> rows) Table() => (new string[0], new List<string[]>());

        /// <summary>Builds the printable document: header, the rows as a table, footer and watermark, page by page (drawn when shown or printed).</summary>
        public override void CreateDocument()
        {
            var (head, rows) = Table();
            var ps = PrintingSystem;
            var hf = PageHeaderFooter as PageHeaderFooter ?? new PageHeaderFooter();
            ps.Painter = (g, b, page) =>
            {
                using (var font = new Font(FontFamily.GenericSansSerif, 8f))
                using (var bold = new Font(font, FontStyle.Bold))
                {
                    float line = font.GetHeight(g) + 2, y = b.Top;
                    int perPage = Math.Max(1, (int)((b.Height - line) / line));
                    void Area(PageHeaderArea a, float at)
                    {
                        // Only the first three strings of an area are drawn, as left, centre and
                        // right text in this stub's fixed 8-point font, and the area's Font and
                        // LineAlignment are ignored. Of the page-info placeholders, only [Page #]
                        // and [Date Printed] are replaced, whereas DevExpress also fills others
                        // such as [Pages #].
                        for (int i = 0; i < a.Content.Count && i < 3; i++)
                        {
                            string text = (a.Content[i] ?? "").Replace("[Page #]", (page + 1).ToString()).Replace("[Date Printed]", DateTime.Today.ToShortDateString());
                            var fmt = new StringFormat { Alignment = i == 0 ? StringAlignment.Near : i == 1 ? StringAlignment.Center : StringAlignment.Far };
                            g.DrawString(text, font, Brushes.Black, new RectangleF(b.Left, at, b.Width, line), fmt);
                        }
                    }
                    Area(hf.Header, y - line - 4);
                    float colW = head.Length == 0 ? b.Width : (float)b.Width / head.Length;
                    for (int c = 0; c < head.Length; c++) g.DrawString(head[c], bold, Brushes.Black, new RectangleF(b.Left + c * colW, y, colW, line));
                    y += line;
                    g.DrawLine(Pens.Gray, b.Left, y, b.Right, y);
                    for (int r = page * perPage; r < rows.Count && r < (page + 1) * perPage; r++, y += line)
                        for (int c = 0; c < head.Length && c < rows[r].Length; c++) g.DrawString(rows[r][c], font, Brushes.Black, new RectangleF(b.Left + c * colW, y, colW, line));
                    Area(hf.Footer, b.Bottom + 4);
                    // Only the watermark text is drawn here, horizontally and centred in a
                    // 48-point sans-serif font, and it is drawn after the table, so it lies on top
                    // of it. TextDirection, Font, ShowBehind, Image and PageRange are not read,
                    // whereas DevExpress honours them.
                    var wm = ps.Watermark;
                    if (!string.IsNullOrEmpty(wm.Text))
                        using (var wf = new Font(FontFamily.GenericSansSerif, 48f))
                        using (var wb = new SolidBrush(Color.FromArgb(Math.Max(0, Math.Min(255, 255 - wm.TextTransparency)), wm.ForeColor)))
                            g.DrawString(wm.Text, wf, wb, new RectangleF(b.Left, b.Top, b.Width, b.Height), new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center });
                    return (page + 1) * perPage < rows.Count;
                }
            };
        }
    }

    /// <summary>Stand-in: prints a component that the stand-ins can read as a table (GridControl, TreeList).</summary>
    public partial class PrintableComponentLink : Link
    {
        public PrintableComponentLink() { }
        public PrintableComponentLink(PrintingSystemBase ps) : base(ps) { }
        public PrintableComponentLink(IContainer container) { container?.Add(this); }
        public IComponent Component { get; set; }
        internal override (string[] head, List<string[]> rows) Table()
        {
            switch (Component)
            {
                case DevExpress.XtraGrid.GridControl g when g.MainView is DevExpress.XtraGrid.Views.Base.ColumnView v: var s = v.Snapshot(); return (s.head, s.texts);
                case DevExpress.XtraTreeList.TreeList t: var ts = t.Snapshot(); return (ts.head, ts.texts);
            }
            return base.Table();
        }
    }

    /// <summary>Writes a table of texts (and values, for spreadsheets) in the export formats.</summary>
    internal static partial class TableExport
    {
        internal static void Excel(Stream stream, bool xlsx, string[] head, List<object[]> values, List<string[]> texts, bool textMode, string sheetName)
        {
            NPOI.SS.UserModel.IWorkbook wb = xlsx ? (NPOI.SS.UserModel.IWorkbook)new NPOI.XSSF.UserModel.XSSFWorkbook() : new NPOI.HSSF.UserModel.HSSFWorkbook();
            var sheet = wb.CreateSheet(string.IsNullOrWhiteSpace(sheetName) ? "Sheet" : sheetName);
            var bold = wb.CreateCellStyle(); var bf = wb.CreateFont(); bf.IsBold = true; bold.SetFont(bf);
            var date = wb.CreateCellStyle(); date.DataFormat = wb.CreateDataFormat().GetFormat("dd/mm/yyyy hh:mm");
            var hr = sheet.CreateRow(0);
            for (int c = 0; c < head.Length; c++) { var cell = hr.CreateCell(c); cell.SetCellValue(head[c]); cell.CellStyle = bold; }
            for (int r = 0; r < texts.Count; r++)
            {
                var row = sheet.CreateRow(r + 1);
                for (int c = 0; c < head.Length; c++)
                {
                    var cell = row.CreateCell(c);
                    object v = values[r][c];
                    if (!textMode && (v is int || v is long || v is short || v is byte || v is decimal || v is double || v is float)) cell.SetCellValue(Convert.ToDouble(v));
                    else if (!textMode && v is DateTime d) { cell.SetCellValue(d); cell.CellStyle = date; }
                    else if (!textMode && v is bool bv) cell.SetCellValue(bv);
                    else cell.SetCellValue(texts[r][c] ?? "");
                }
            }
            for (int c = 0; c < head.Length; c++) sheet.SetColumnWidth(c, 256 * Math.Min(60, Math.Max(8, Math.Max(head[c].Length, texts.Select(t => (t[c] ?? "").Length).DefaultIfEmpty(0).Max()) + 2)));
            wb.Write(stream, true);
        }

        internal static void Csv(Stream stream, string[] head, List<string[]> texts, CsvExportOptions o)
        {
            o = o ?? new CsvExportOptions();
            string sep = string.IsNullOrEmpty(o.Separator) ? "," : o.Separator;
            string Q(string s) { s = s ?? ""; return s.Contains(sep) || s.Contains("\"") || s.Contains("\n") || s.Contains("\r") ? "\"" + s.Replace("\"", "\"\"") + "\"" : s; }
            using (var w = new StreamWriter(stream, o.Encoding ?? Encoding.UTF8, 4096, true))
            {
                w.Write(string.Join(sep, head.Select(Q)) + "\r\n");
                foreach (var r in texts) w.Write(string.Join(sep, r.Select(Q)) + "\r\n");
            }
        }

        internal static void Text(Stream stream, string[] head, List<string[]> texts)
        {
            using (var w = new StreamWriter(stream, Encoding.UTF8, 4096, true))
            {
                w.WriteLine(string.Join("\t", head));
                foreach (var r in texts) w.WriteLine(string.Join("\t", r));
            }
        }

        private static string HtmlText(string[] head, List<string[]> texts, string title)
        {
            var sb = new StringBuilder("<!DOCTYPE html>\r\n<html><head><meta charset=\"utf-8\"><title>" + WebUtility.HtmlEncode(title ?? "") + "</title></head><body>\r\n<table border=\"1\" cellspacing=\"0\" cellpadding=\"3\">\r\n<tr>");
            foreach (var h in head) sb.Append("<th>").Append(WebUtility.HtmlEncode(h)).Append("</th>");
            sb.Append("</tr>\r\n");
            foreach (var r in texts) { sb.Append("<tr>"); foreach (var c in r) sb.Append("<td>").Append(WebUtility.HtmlEncode(c ?? "")).Append("</td>"); sb.Append("</tr>\r\n"); }
            return sb.Append("</table>\r\n</body></html>\r\n").ToString();
        }

        internal static void Html(Stream stream, string[] head, List<string[]> texts, string title)
        {
            var bytes = Encoding.UTF8.GetBytes(HtmlText(head, texts, title));
            stream.Write(bytes, 0, bytes.Length);
        }

        internal static void Mht(Stream stream, string[] head, List<string[]> texts, string title)
        {
            string body = Convert.ToBase64String(Encoding.UTF8.GetBytes(HtmlText(head, texts, title)), Base64FormattingOptions.InsertLineBreaks);
            string mime = "MIME-Version: 1.0\r\nContent-Type: multipart/related; boundary=\"----=_NextPart_000\"; type=\"text/html\"\r\n\r\n" +
                          "------=_NextPart_000\r\nContent-Type: text/html; charset=\"utf-8\"\r\nContent-Transfer-Encoding: base64\r\nContent-Location: file:///table.html\r\n\r\n" +
                          body + "\r\n\r\n------=_NextPart_000--\r\n";
            var bytes = Encoding.ASCII.GetBytes(mime);
            stream.Write(bytes, 0, bytes.Length);
        }

        private static string RtfEscape(string s)
        {
            var sb = new StringBuilder();
            foreach (char ch in s ?? "")
            {
                if (ch == '\\' || ch == '{' || ch == '}') sb.Append('\\').Append(ch);
                else if (ch == '\n') sb.Append("\\line ");
                else if (ch == '\r') continue;
                else if (ch > 127) sb.Append("\\u").Append((int)(short)ch).Append('?');
                else sb.Append(ch);
            }
            return sb.ToString();
        }

        internal static void Rtf(Stream stream, string[] head, List<string[]> texts)
        {
            var sb = new StringBuilder(@"{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\fs18" + "\r\n");
            int w = head.Length == 0 ? 9000 : 9000 / head.Length;
            void Row(string[] cells, bool bold)
            {
                sb.Append(@"\trowd\trgaph60");
                for (int c = 0; c < head.Length; c++) sb.Append(@"\clbrdrt\brdrs\clbrdrl\brdrs\clbrdrb\brdrs\clbrdrr\brdrs\cellx").Append(w * (c + 1));
                sb.Append("\r\n");
                for (int c = 0; c < head.Length; c++) sb.Append(@"\pard\intbl ").Append(bold ? @"\b " : "").Append(RtfEscape(c < cells.Length ? cells[c] : "")).Append(bold ? @"\b0" : "").Append(@"\cell ");
                sb.Append("\\row\r\n");
            }
            Row(head, true);
            foreach (var r in texts) Row(r, false);
            sb.Append(@"\pard}");
            var bytes = Encoding.ASCII.GetBytes(sb.ToString());
            stream.Write(bytes, 0, bytes.Length);
        }

        internal static void Pdf(Stream stream, string[] head, List<string[]> texts, bool landscape)
        {
            double width = landscape ? 842 : 595, height = landscape ? 595 : 842, margin = 36;
            var writer = new DevExpress.Docs.Stub.TextPdfWriter(width, height, margin);
            var font = new PdfSharp.Drawing.XFont("Arial", 8);
            var bold = new PdfSharp.Drawing.XFont("Arial", 8, PdfSharp.Drawing.XFontStyleEx.Bold);
            double colW = head.Length == 0 ? 0 : (width - 2 * margin) / head.Length;
            int maxChars = Math.Max(3, (int)(colW / 4.2));
            string Fit(string s) { s = (s ?? "").Replace("\r", " ").Replace("\n", " "); return s.Length > maxChars ? s.Substring(0, maxChars - 1) + "…" : s; }
            writer.WriteRow(head.Select((h, i) => (i * colW, Fit(h))).ToList(), bold);
            foreach (var r in texts) writer.WriteRow(r.Select((t, i) => (i * colW, Fit(t))).ToList(), font);
            writer.Save(stream);
        }

        internal static void Docx(Stream stream, string[] head, List<string[]> texts)
        {
            using (var doc = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Create(stream, DocumentFormat.OpenXml.WordprocessingDocumentType.Document))
            {
                var main = doc.AddMainDocumentPart();
                var table = new DocumentFormat.OpenXml.Wordprocessing.Table(new DocumentFormat.OpenXml.Wordprocessing.TableProperties(
                    new DocumentFormat.OpenXml.Wordprocessing.TableBorders(
                        new DocumentFormat.OpenXml.Wordprocessing.TopBorder { Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single, Size = 4 },
                        new DocumentFormat.OpenXml.Wordprocessing.BottomBorder { Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single, Size = 4 },
                        new DocumentFormat.OpenXml.Wordprocessing.LeftBorder { Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single, Size = 4 },
                        new DocumentFormat.OpenXml.Wordprocessing.RightBorder { Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single, Size = 4 },
                        new DocumentFormat.OpenXml.Wordprocessing.InsideHorizontalBorder { Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single, Size = 4 },
                        new DocumentFormat.OpenXml.Wordprocessing.InsideVerticalBorder { Val = DocumentFormat.OpenXml.Wordprocessing.BorderValues.Single, Size = 4 })));
                DocumentFormat.OpenXml.Wordprocessing.TableRow Row(IEnumerable<string> cells, bool bold) =>
                    new DocumentFormat.OpenXml.Wordprocessing.TableRow(cells.Select(c => new DocumentFormat.OpenXml.Wordprocessing.TableCell(
                        new DocumentFormat.OpenXml.Wordprocessing.Paragraph(new DocumentFormat.OpenXml.Wordprocessing.Run(
                            bold ? new DocumentFormat.OpenXml.Wordprocessing.RunProperties(new DocumentFormat.OpenXml.Wordprocessing.Bold()) : null,
                            new DocumentFormat.OpenXml.Wordprocessing.Text(c ?? "") { Space = DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve })))));
                table.Append(Row(head, true));
                foreach (var r in texts) table.Append(Row(r, false));
                main.Document = new DocumentFormat.OpenXml.Wordprocessing.Document(new DocumentFormat.OpenXml.Wordprocessing.Body(table));
                main.Document.Save();
            }
        }

        /// <summary>Shows rows in a print preview window.</summary>
        internal static void Preview(string[] head, List<string[]> texts, PrintingSystemBase ps)
        {
            var link = new TableLink(head, texts, ps ?? new PrintingSystem());
            link.ShowPreviewDialog();
        }

        private sealed class TableLink : Link
        {
            private readonly string[] head; private readonly List<string[]> rows;
            public TableLink(string[] head, List<string[]> rows, PrintingSystemBase ps) : base(ps) { this.head = head; this.rows = rows; }
            internal override (string[] head, List<string[]> rows) Table() => (head, rows);
        }
    }
}

namespace DevExpress.XtraPrinting.Drawing
{
    public enum DirectionMode { Horizontal, ForwardDiagonal, BackwardDiagonal, Vertical }
    public enum ImageViewMode { Clip, Stretch, Zoom }

    /// <summary>Stand-in: a page watermark (its text is drawn by the stand-in's preview).</summary>
    public partial class PageWatermark
    {
        public string Text { get; set; } = "";
        public DXFont Font { get; set; }
        public Color ForeColor { get; set; } = Color.Red;
        public bool ImageTiling { get; set; }
        public int ImageTransparency { get; set; }
        public int TextTransparency { get; set; } = 50;
        public ImageViewMode ImageViewMode { get; set; }
        public bool ShowBehind { get; set; } = true;
        public DirectionMode TextDirection { get; set; } = DirectionMode.ForwardDiagonal;
        public Image Image { get; set; }
    }

    public partial class Watermark : PageWatermark
    {
        public string PageRange { get; set; } = "";
    }
}

namespace DevExpress.XtraPrinting.Preview
{
    /// <summary>Stand-in: the preview area of a print preview form (the pages as images, scaled by Zoom).</summary>
    public partial class PrintControl : Panel
    {
        private float zoom = 1f;
        private List<Image> pages = new List<Image>();
        public PrintControl() { AutoScroll = true; BackColor = SystemColors.AppWorkspace; }
        public float Zoom { get => zoom; set { zoom = value <= 0 ? 1f : value; Layout(); } }
        internal void SetPages(List<Image> images) { pages = images ?? new List<Image>(); Layout(); }
        private new void Layout()
        {
            Controls.Clear();
            int y = 10;
            foreach (var p in pages)
            {
                var box = new PictureBox { Image = p, SizeMode = PictureBoxSizeMode.Zoom, Size = new Size((int)(p.Width * zoom), (int)(p.Height * zoom)), Location = new Point(10, y), BorderStyle = BorderStyle.FixedSingle };
                Controls.Add(box);
                y += box.Height + 10;
            }
        }
    }

    /// <summary>Stand-in: the print preview window (a form showing the printing system's pages, with a Print button).</summary>
    public partial class PrintPreviewFormEx : Form
    {
        private List<Image> pages = new List<Image>();
        public PrintPreviewFormEx()
        {
            Text = "Print Preview";
            Size = new Size(900, 700);
            StartPosition = FormStartPosition.CenterParent;
            PrintControl = new PrintControl { Dock = DockStyle.Fill };
            var bar = new ToolStrip();
            bar.Items.Add("Print", null, (s, e) => PrintPages());
            Controls.Add(PrintControl);
            Controls.Add(bar);
        }
        public PrintControl PrintControl { get; }
        public PrintingSystemBase PrintingSystem { get; set; }
        protected override void OnShown(EventArgs e)
        {
            if (PrintingSystem != null && PrintingSystem.Painter == null) PrintingSystem.Links.OfType<LinkBase>().FirstOrDefault()?.CreateDocument();
            pages = PrintingSystem?.RenderPages() ?? new List<Image>();
            PrintControl.SetPages(pages);
            base.OnShown(e);
        }

        private void PrintPages()
        {
            int i = 0;
            var doc = new PrintDocument();
            doc.DefaultPageSettings.Landscape = PrintingSystem?.PageSettings.Landscape ?? false;
            doc.PrintPage += (s, e) => { if (i < pages.Count) e.Graphics.DrawImage(pages[i], e.PageBounds); i++; e.HasMorePages = i < pages.Count; };
            try { using (var pd = new PrintDialog { Document = doc }) if (pd.ShowDialog(this) == DialogResult.OK) doc.Print(); }
            catch (InvalidPrinterException ex) { MessageBox.Show(this, ex.Message, Text); }
        }
    }
}

namespace DevExpress.XtraPrinting.BarCode
{
    public enum QRCodeCompactionMode { AlphaNumeric, Byte, Numeric, Kanji }
    public enum QRCodeErrorCorrectionLevel { L, M, Q, H }
    public enum QRCodeVersion { AutoVersion, Version1, Version2, Version3, Version4, Version5, Version6, Version7, Version8, Version9, Version10 }

    public partial class BarCodeGeneratorBase { }

    /// <summary>Stand-in: QR code settings; XRBarCode draws the code with QRCoder.</summary>
    public partial class QRCodeGenerator : BarCodeGeneratorBase
    {
        public QRCodeCompactionMode CompactionMode { get; set; } = QRCodeCompactionMode.AlphaNumeric;
        public QRCodeErrorCorrectionLevel ErrorCorrectionLevel { get; set; } = QRCodeErrorCorrectionLevel.M;
        public QRCodeVersion Version { get; set; }
    }
}

namespace DevExpress.XtraReports.UI
{
    /// <summary>Stand-in: a report control (size and colours).</summary>
    public partial class XRControl : Component
    {
        public string Text { get; set; } = "";
        public int Width { get; set; } = 100;
        public int Height { get; set; } = 25;
        public Color BackColor { get; set; } = Color.Transparent;
        public Color ForeColor { get; set; } = Color.Black;
        public string Name { get; set; } = "";
    }

    public partial class XRControlCollection : Collection<XRControl>
    {
        public void AddRange(XRControl[] controls) { foreach (var c in controls) Add(c); }
    }

    public partial class Band : XRControl
    {
        public XRControlCollection Controls { get; } = new XRControlCollection();
    }
    public partial class DetailBand : Band { }

    public partial class BandCollection : Collection<Band>
    {
        public void AddRange(Band[] bands) { foreach (var b in bands) Add(b); }
    }

    /// <summary>Stand-in: a report (a holder of bands; the stand-in renders only bar codes).</summary>
    public partial class XtraReport : Component
    {
        public BandCollection Bands { get; } = new BandCollection();
    }

    /// <summary>Stand-in: a bar code; with a QRCodeGenerator symbology it draws a real QR code (QRCoder) of the size asked.</summary>
    public partial class XRBarCode : XRControl
    {
        public DevExpress.XtraPrinting.BarCode.BarCodeGeneratorBase Symbology { get; set; } = new DevExpress.XtraPrinting.BarCode.QRCodeGenerator();
        public bool AutoModule { get; set; }
        public bool ShowText { get; set; } = true;
        public float Module { get; set; } = 2f;

        public Image ToImage()
        {
            // This stub ignores AutoModule and Module and fits the code into Width by Height,
            // whereas DevExpress sizes the modules by Module when AutoModule is off. Of the
            // compaction modes, only Byte changes the call, by forcing UTF-8 in QRCoder; the
            // others leave QRCoder to pick the encoding.
            var q = Symbology as DevExpress.XtraPrinting.BarCode.QRCodeGenerator ?? new DevExpress.XtraPrinting.BarCode.QRCodeGenerator();
            var ecc = (QRCoder.QRCodeGenerator.ECCLevel)(int)q.ErrorCorrectionLevel;
            int version = q.Version == DevExpress.XtraPrinting.BarCode.QRCodeVersion.AutoVersion ? -1 : (int)q.Version;
            using (var gen = new QRCoder.QRCodeGenerator())
            using (var data = gen.CreateQrCode(Text ?? "", ecc, q.CompactionMode == DevExpress.XtraPrinting.BarCode.QRCodeCompactionMode.Byte, false, QRCoder.QRCodeGenerator.EciMode.Default, version))
            {
                var m = data.ModuleMatrix;
                int n = m.Count, w = Math.Max(Width, 1), h = Math.Max(Height, 1);
                var bmp = new Bitmap(w, h);
                using (var g = Graphics.FromImage(bmp))
                using (var fore = new SolidBrush(ForeColor.A == 0 ? Color.Black : ForeColor))
                {
                    g.Clear(BackColor.A == 0 ? Color.White : BackColor);
                    float cell = Math.Min(w, h) / (float)n, ox = (w - cell * n) / 2f, oy = (h - cell * n) / 2f;
                    for (int y = 0; y < n; y++)
                        for (int x = 0; x < n; x++)
                            if (m[y][x]) g.FillRectangle(fore, ox + x * cell, oy + y * cell, cell + 0.5f, cell + 0.5f);
                    if (ShowText) g.DrawString(Text ?? "", SystemFonts.DefaultFont, fore, new RectangleF(0, h - 14, w, 14), new StringFormat { Alignment = StringAlignment.Center });
                }
                return bmp;
            }
        }
    }
}
