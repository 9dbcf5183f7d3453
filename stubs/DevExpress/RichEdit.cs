// Stand-in for DevExpress.XtraRichEdit (RichEditDocumentServer) and DevExpress.XtraRichEdit.API.Native (Document, sections,
// header text boxes, paragraph-style tabs, custom properties). Every document is held as a .docx package (DocumentFormat.OpenXml);
// other formats are read into paragraphs and written from them; PDF export lays the text out on pages with PDFsharp.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using DevExpress.Docs.Stub;
using DevExpress.XtraRichEdit.API.Native;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using PdfSharp.Drawing;
using W = DocumentFormat.OpenXml.Wordprocessing;
using Color = System.Drawing.Color;
using NativeDocument = DevExpress.XtraRichEdit.API.Native.Document;

namespace DevExpress.XtraRichEdit
{
    public enum DocumentFormat { Undefined, PlainText, Rtf, Html, OpenXml, Doc, Docm, Dot, Dotm, Dotx }
    public enum DisplayForReviewMode { AllMarkup, SimpleMarkup, NoMarkup, Original }

    public class TrackChangesOptions { public DisplayForReviewMode DisplayForReviewMode { get; set; } = DisplayForReviewMode.SimpleMarkup; }
    public class AnnotationOptions { public TrackChangesOptions TrackChanges { get; } = new TrackChangesOptions(); }
    public class RichEditDocumentServerOptions { public AnnotationOptions Annotations { get; } = new AnnotationOptions(); }

    /// <summary>A document held without a user interface: load, edit, save and export.</summary>
    public class RichEditDocumentServer : IDisposable
    {
        public RichEditDocumentServer() { Document = new NativeDocument(this); }

        public NativeDocument Document { get; }
        public RichEditDocumentServerOptions Options { get; } = new RichEditDocumentServerOptions();
        public float DpiX => 96f;
        public float DpiY => 96f;

        public string Text { get => Document.Text; set => Document.SetParagraphs(TextFormats.FromPlainText(value)); }
        /// <summary>
        /// RTF is written here from the plain paragraph text and header text only, so fonts and
        /// other character formatting and images are not carried over in this stub, unlike
        /// DevExpress, which writes the document's formatting.
        /// </summary>
        public string RtfText { get => TextFormats.ToRtf(Document.Paragraphs(false), Document.HeaderTexts()); set => Document.SetRtf(value ?? ""); }
        public string HtmlText { get => TextFormats.ToHtml(Document.Paragraphs(false)); set => Document.SetParagraphs(TextFormats.FromHtml(value)); }

        public void LoadDocument(Stream stream, DocumentFormat format) => Document.Load(PdfReadAll(stream), format);
        public void LoadDocument(byte[] buffer, DocumentFormat format) => Document.Load(buffer, format);
        public void LoadDocument(string fileName) => Document.Load(File.ReadAllBytes(fileName), FormatOf(fileName));
        public void LoadDocument(string fileName, DocumentFormat format) => Document.Load(File.ReadAllBytes(fileName), format);

        public void SaveDocument(Stream stream, DocumentFormat format) => Document.SaveDocument(stream, format);
        public byte[] SaveDocument(DocumentFormat format) { var ms = new MemoryStream(); Document.SaveDocument(ms, format); return ms.ToArray(); }
        public void SaveDocument(string fileName, DocumentFormat format) { using (var fs = File.Create(fileName)) Document.SaveDocument(fs, format); }

        public void ExportToPdf(Stream stream) => ExportToPdf(stream, new XtraPrinting.PdfExportOptions());
        /// <summary>
        /// The export options are ignored in this stub, so NeverEmbeddedFonts and
        /// ExportEditingFieldsToAcroForms have no effect, while DevExpress applies them to the PDF
        /// it writes.
        /// </summary>
        public void ExportToPdf(Stream stream, XtraPrinting.PdfExportOptions options) => Document.ExportToPdf(stream, Options.Annotations.TrackChanges.DisplayForReviewMode == DisplayForReviewMode.AllMarkup);
        public void ExportToPdf(string fileName) { using (var fs = File.Create(fileName)) ExportToPdf(fs); }

        internal static DocumentFormat FormatOf(string fileName)
        {
            switch (Path.GetExtension(fileName ?? "").ToLowerInvariant())
            {
                case ".docx": return DocumentFormat.OpenXml;
                case ".docm": return DocumentFormat.Docm;
                case ".dotx": return DocumentFormat.Dotx;
                case ".dotm": return DocumentFormat.Dotm;
                case ".doc": return DocumentFormat.Doc;
                case ".dot": return DocumentFormat.Dot;
                case ".rtf": return DocumentFormat.Rtf;
                case ".htm": case ".html": return DocumentFormat.Html;
                case ".txt": return DocumentFormat.PlainText;
                default: return DocumentFormat.Undefined;
            }
        }

        internal static byte[] PdfReadAll(Stream s) => DevExpress.Pdf.PdfDocumentProcessor.ReadAll(s);

        public void Dispose() { }
    }
}

namespace DevExpress.XtraRichEdit.API.Native
{
    public enum HeaderFooterType { First, Odd, Even, Primary = Odd }
    public enum TextBoxSizeRule { Auto, Exact, AtLeast }

    public partial class DocumentPosition
    {
        internal DocumentPosition(int pos) { Position = pos; }
        internal int Position { get; }
    }

    public class DocumentRange
    {
        internal DocumentRange(int start, int length) { Start = new DocumentPosition(start); End = new DocumentPosition(start + length); Length = length; }
        public DocumentPosition Start { get; }
        public DocumentPosition End { get; }
        public int Length { get; }
    }

    public class CharacterProperties
    {
        public string FontName { get; set; }
        public float? FontSize { get; set; }
        public Color? ForeColor { get; set; }
        public bool? Bold { get; set; }
        public bool? Italic { get; set; }
    }

    /// <summary>Part of a document that holds text and text boxes (a header, or a text box's content).</summary>
    public partial class SubDocument
    {
        internal readonly StringBuilder text = new StringBuilder();
        internal CharacterProperties format = new CharacterProperties { FontName = "Calibri", FontSize = 11, ForeColor = Color.Black, Bold = false, Italic = false };

        internal SubDocument() { Shapes = new ShapeCollection(); }

        public virtual DocumentRange Range => new DocumentRange(0, text.Length);
        public ShapeCollection Shapes { get; }

        public DocumentRange AppendText(string value) { int start = text.Length; text.Append(value); return new DocumentRange(start, (value ?? "").Length); }

        /// <summary>Formatting is kept for the whole sub-document (the stand-in formats text boxes as one run).</summary>
        public CharacterProperties BeginUpdateCharacters(DocumentRange range) => new CharacterProperties
            { FontName = format.FontName, FontSize = format.FontSize, ForeColor = format.ForeColor, Bold = format.Bold, Italic = format.Italic };
        public void EndUpdateCharacters(CharacterProperties properties) => format = properties;
    }

    public class ShapeCollection : IEnumerable<Shape>
    {
        private readonly List<Shape> shapes = new List<Shape>();
        public Shape InsertTextBox(DocumentPosition pos) { var s = new Shape(); shapes.Add(s); return s; }
        public int Count => shapes.Count;
        public IEnumerator<Shape> GetEnumerator() => shapes.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class TextBox
    {
        public SubDocument Document { get; } = new SubDocument();
        public TextBoxSizeRule HeightRule { get; set; }
    }

    public class ShapeFormat { public TextBox TextBox { get; } = new TextBox(); }

    /// <summary>A floating text box; sizes and offsets in document units (1/300 inch) from the page's top-left corner.</summary>
    public class Shape
    {
        public ShapeFormat ShapeFormat { get; } = new ShapeFormat();
        public float RotationAngle { get; set; }
        public SizeF Size { get; set; } = new SizeF(600, 150);
        public PointF Offset { get; set; }
    }

    public partial class SectionPage
    {
        public float Width { get; set; }
        public float Height { get; set; }
    }

    public partial class Section
    {
        private readonly Document owner;
        internal readonly SectionProperties Properties;
        internal Section(Document owner, SectionProperties props) { this.owner = owner; Properties = props; }

        public bool DifferentFirstPage => Properties.GetFirstChild<TitlePage>() is TitlePage tp && (tp.Val == null || tp.Val.Value);

        public SectionPage Page
        {
            get
            {
                var size = Properties.GetFirstChild<PageSize>();
                // Width and Height are worked out from the section on each read, and setting them
                // on the returned object changes nothing in this stub, unlike DevExpress, where
                // setting the section's page size resizes its pages.
                return new SectionPage { Width = (size?.Width?.Value ?? 11906) / 4.8f, Height = (size?.Height?.Value ?? 16838) / 4.8f };
            }
        }

        /// <summary>
        /// The header returned here starts empty in this stub, even when the section already has
        /// one, and EndUpdateHeader appends its text and text boxes after the existing header
        /// content; DevExpress instead returns the existing header with its content, creating it
        /// when missing.
        /// </summary>
        public SubDocument BeginUpdateHeader(HeaderFooterType type) => new HeaderDocument(type);
        public void EndUpdateHeader(SubDocument header) => owner.WriteHeader(this, (HeaderDocument)header);
    }

    internal class HeaderDocument : SubDocument
    {
        internal HeaderDocument(HeaderFooterType type) { Type = type; }
        internal HeaderFooterType Type { get; }
    }

    public class TabInfo
    {
        /// <summary>Tab stop position in document units (1/300 inch).</summary>
        public float Position { get; set; }
    }

    public class TabInfoCollection : List<TabInfo> { }

    public class ParagraphStyle
    {
        private readonly Style style;
        internal ParagraphStyle(Style style) { this.style = style; }
        public string Name { get => style.StyleName?.Val?.Value ?? style.StyleId?.Value ?? ""; set => style.StyleName = new StyleName { Val = value }; }

        public TabInfoCollection BeginUpdateTabs(bool onlyOwnTabs)
        {
            // onlyOwnTabs is ignored, so this stub lists only the tab stops written in the style
            // itself, whereas DevExpress, when onlyOwnTabs is false, also lists the tabs the style
            // inherits.
            var tabs = new TabInfoCollection();
            foreach (var t in style.StyleParagraphProperties?.Tabs?.Elements<TabStop>() ?? Enumerable.Empty<TabStop>())
                tabs.Add(new TabInfo { Position = (t.Position?.Value ?? 0) / 4.8f });
            return tabs;
        }

        public void EndUpdateTabs(TabInfoCollection tabs)
        {
            var existing = style.StyleParagraphProperties?.Tabs?.Elements<TabStop>().ToList() ?? new List<TabStop>();
            // Only the positions of tab stops already in the style are changed, so entries added
            // to or removed from the collection are dropped in this stub, while DevExpress applies
            // the collection as given.
            for (int i = 0; i < existing.Count && i < tabs.Count; i++) existing[i].Position = (int)Math.Round(tabs[i].Position * 4.8);
        }
    }

    public class Revision
    {
        internal Revision(string author) { Author = author; }
        public string Author { get; }
    }

    public class DocumentCustomProperties
    {
        private readonly Document owner;
        internal DocumentCustomProperties(Document owner) { this.owner = owner; }
        private CustomFilePropertiesPart Part(bool create)
        {
            var pkg = owner.Package;
            var part = pkg.CustomFilePropertiesPart;
            if (part == null && create)
            {
                part = pkg.AddCustomFilePropertiesPart();
                part.Properties = new global::DocumentFormat.OpenXml.CustomProperties.Properties();
            }
            return part;
        }
        private IEnumerable<global::DocumentFormat.OpenXml.CustomProperties.CustomDocumentProperty> Items
            => Part(false)?.Properties?.Elements<global::DocumentFormat.OpenXml.CustomProperties.CustomDocumentProperty>() ?? Enumerable.Empty<global::DocumentFormat.OpenXml.CustomProperties.CustomDocumentProperty>();

        public IList<string> Names => Items.Select(p => p.Name?.Value).ToList();
        public int Count => Items.Count();
        /// <summary>
        /// The value comes back as the property's text in this stub, so a bool, number or date
        /// stored through Add is read as a string, unlike DevExpress, which returns the typed
        /// value.
        /// </summary>
        public object this[string name] => Items.FirstOrDefault(p => p.Name == name)?.InnerText;

        public void Remove(string name) { foreach (var p in Items.Where(p => p.Name == name).ToList()) p.Remove(); }

        public void Add(string name, object value)
        {
            var props = Part(true).Properties;
            Remove(name);
            int pid = props.Elements<global::DocumentFormat.OpenXml.CustomProperties.CustomDocumentProperty>().Select(p => p.PropertyId?.Value ?? 1).DefaultIfEmpty(1).Max() + 1;
            var prop = new global::DocumentFormat.OpenXml.CustomProperties.CustomDocumentProperty
                { FormatId = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}", PropertyId = pid, Name = name };
            switch (value)
            {
                case bool b: prop.VTBool = new global::DocumentFormat.OpenXml.VariantTypes.VTBool(b ? "true" : "false"); break;
                case int i: prop.VTInt32 = new global::DocumentFormat.OpenXml.VariantTypes.VTInt32(i.ToString(CultureInfo.InvariantCulture)); break;
                case double d: prop.VTDouble = new global::DocumentFormat.OpenXml.VariantTypes.VTDouble(d.ToString(CultureInfo.InvariantCulture)); break;
                case DateTime dt: prop.VTFileTime = new global::DocumentFormat.OpenXml.VariantTypes.VTFileTime(dt.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ")); break;
                default: prop.VTLPWSTR = new global::DocumentFormat.OpenXml.VariantTypes.VTLPWSTR(Convert.ToString(value, CultureInfo.InvariantCulture) ?? ""); break;
            }
            props.AppendChild(prop);
        }
    }

    /// <summary>The document of a RichEditDocumentServer, kept as an open in-memory .docx package.</summary>
    public partial class Document : SubDocument
    {
        private MemoryStream stream;
        private WordprocessingDocument package;
        private int shapeId;

        internal Document(RichEditDocumentServer server) { SetParagraphs(new List<string> { "" }); }

        internal WordprocessingDocument Package => package;
        private Body Body => package.MainDocumentPart.Document.Body;

        // ---- loading / saving -------------------------------------------------------------------------------------
        internal void Load(byte[] bytes, XtraRichEdit.DocumentFormat format)
        {
            string kind = TextFormats.Sniff(bytes);
            if (kind == "zip") { OpenPackage(bytes); return; }
            // The format argument only decides between HTML and plain text here, and otherwise the
            // content itself picks the reader, so in this stub a file loaded under a wrong format
            // still opens, unlike DevExpress, which reads with the importer of the format given.
            switch (kind == "text" && format == XtraRichEdit.DocumentFormat.Html ? "html" : kind)
            {
                case "ole": SetParagraphs(TextFormats.FromWordBinary(bytes)); break;
                case "rtf": SetRtf(Encoding.GetEncoding(1252).GetString(bytes)); break;
                case "html": SetParagraphs(TextFormats.FromHtml(Encoding.UTF8.GetString(bytes))); break;
                default: SetParagraphs(TextFormats.FromPlainText(Encoding.UTF8.GetString(bytes).TrimStart('\uFEFF'))); break;
            }
        }

        private void OpenPackage(byte[] bytes)
        {
            package?.Dispose();
            stream = new MemoryStream();
            stream.Write(bytes, 0, bytes.Length);
            package = WordprocessingDocument.Open(stream, true);
        }

        /// <summary>Replaces the whole document by the RTF's paragraphs, and its header text in a primary header.</summary>
        internal void SetRtf(string rtf)
        {
            var header = new List<string>();
            SetParagraphs(TextFormats.FromRtf(rtf, header));
            var text = string.Join(" ", header.Where(l => l.Length > 0));
            if (text.Length > 0) { var h = new HeaderDocument(HeaderFooterType.Primary); h.AppendText(text); WriteHeader(Sections[0], h); }
        }

        /// <summary>Replaces the whole document by plain paragraphs on an A4 page.</summary>
        internal void SetParagraphs(IEnumerable<string> paragraphs)
        {
            var ms = new MemoryStream();
            using (var doc = WordprocessingDocument.Create(ms, WordprocessingDocumentType.Document))
            {
                var main = doc.AddMainDocumentPart();
                var body = new Body(paragraphs.Select(MakeParagraph));
                body.AppendChild(new SectionProperties(new PageSize { Width = 11906, Height = 16838 },
                    new PageMargin { Top = 1417, Bottom = 1417, Left = 1701, Right = 1701, Header = 708, Footer = 708, Gutter = 0 }));
                main.Document = new W.Document(body);
            }
            OpenPackage(ms.ToArray());
        }

        private static W.Paragraph MakeParagraph(string text)
        {
            var run = new Run();
            var parts = (text ?? "").Split('\t');
            for (int i = 0; i < parts.Length; i++)
            {
                if (i > 0) run.AppendChild(new TabChar());
                if (parts[i].Length > 0) run.AppendChild(new Text(parts[i]) { Space = SpaceProcessingModeValues.Preserve });
            }
            return new W.Paragraph(run);
        }

        public void SaveDocument(Stream target, XtraRichEdit.DocumentFormat format)
        {
            byte[] bytes;
            switch (format)
            {
                case XtraRichEdit.DocumentFormat.PlainText: bytes = Encoding.UTF8.GetBytes(Text); break;
                case XtraRichEdit.DocumentFormat.Html: bytes = Encoding.UTF8.GetBytes(TextFormats.ToHtml(Paragraphs(false))); break;
                case XtraRichEdit.DocumentFormat.Rtf:
                case XtraRichEdit.DocumentFormat.Doc:   // no served package writes Word 97 binaries; Word opens RTF saved as .doc/.dot
                case XtraRichEdit.DocumentFormat.Dot: bytes = Encoding.GetEncoding(1252).GetBytes(TextFormats.ToRtf(Paragraphs(false), HeaderTexts())); break;
                default: bytes = PackageBytes(format); break;
            }
            target.Write(bytes, 0, bytes.Length);
            target.Flush();
        }

        private byte[] PackageBytes(XtraRichEdit.DocumentFormat format)
        {
            package.Save();
            var copy = new MemoryStream();
            stream.Position = 0;
            stream.CopyTo(copy);
            var type = format == XtraRichEdit.DocumentFormat.Docm ? WordprocessingDocumentType.MacroEnabledDocument
                     : format == XtraRichEdit.DocumentFormat.Dotx ? WordprocessingDocumentType.Template
                     : format == XtraRichEdit.DocumentFormat.Dotm ? WordprocessingDocumentType.MacroEnabledTemplate
                     : WordprocessingDocumentType.Document;
            using (var doc = WordprocessingDocument.Open(copy, true))
                if (doc.DocumentType != type) doc.ChangeDocumentType(type);
            return copy.ToArray();
        }

        // ---- text -------------------------------------------------------------------------------------------------
        internal IEnumerable<string> Paragraphs(bool withDeleted) => Body.Descendants<W.Paragraph>()
            .Where(p => !p.Ancestors<TextBoxContent>().Any())
            .Select(p => ParagraphText(p, withDeleted));

        private static string ParagraphText(OpenXmlElement p, bool withDeleted)
        {
            var sb = new StringBuilder();
            foreach (var e in p.Descendants())
            {
                if (e is Text t) sb.Append(t.Text);
                else if (e is DeletedText dt && withDeleted) sb.Append(dt.Text);
                else if (e is TabChar) sb.Append('\t');
                else if (e is Break) sb.Append(Environment.NewLine);
            }
            return sb.ToString();
        }

        public string Text => string.Join(Environment.NewLine, Paragraphs(false));
        public override DocumentRange Range => new DocumentRange(0, Text.Length);

        internal IEnumerable<string> HeaderTexts() => package.MainDocumentPart.HeaderParts.Select(h => string.Join(" ", h.Header.Descendants<W.Paragraph>()
            .Where(p => !p.Descendants<W.Paragraph>().Any()).Select(p => ParagraphText(p, false)).Where(s => s.Length > 0)))
            .Concat(package.MainDocumentPart.HeaderParts.SelectMany(h => h.Header.Descendants().Where(e => e.LocalName == "textpath").Select(e => e.GetAttributes().FirstOrDefault(a => a.LocalName == "string").Value ?? "")));

        // ---- structure ----------------------------------------------------------------------------------------------
        public IList<Section> Sections
        {
            get
            {
                // A body without sectPr is one section with the default page, as Word reads it.
                if (!Body.Descendants<SectionProperties>().Any()) Body.AppendChild(new SectionProperties());
                return Body.Descendants<SectionProperties>().Select(s => new Section(this, s)).ToList();
            }
        }

        public IList<Revision> Revisions => Body.Descendants().Where(e => e is InsertedRun || e is DeletedRun || e is Inserted || e is Deleted || e is MoveFromRun || e is MoveToRun)
            .Select(e => new Revision(e.GetAttributes().FirstOrDefault(a => a.LocalName == "author").Value)).ToList();

        public IList<ParagraphStyle> ParagraphStyles
        {
            get
            {
                var styles = package.MainDocumentPart.StyleDefinitionsPart?.Styles;
                return styles == null ? new List<ParagraphStyle>() : styles.Elements<Style>().Where(s => s.Type == null || s.Type.Value == StyleValues.Paragraph).Select(s => new ParagraphStyle(s)).ToList();
            }
        }

        public DocumentCustomProperties CustomProperties => new DocumentCustomProperties(this);

        public void BeginUpdate() { }
        public void EndUpdate() { }

        /// <summary>Refreshes the results of DOCPROPERTY fields from the custom properties (simple and complex fields, body, headers, footers).</summary>
        public void UpdateAllFields()
        {
            // Only DOCPROPERTY fields are refreshed in this stub, and fields such as PAGE or DATE
            // keep their stored results, whereas DevExpress updates the other field types as well.
            var props = CustomProperties;
            var names = props.Names;
            string Value(string instr)
            {
                var words = instr.Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (words.Length < 2 || !words[0].Equals("DOCPROPERTY", StringComparison.OrdinalIgnoreCase)) return null;
                string name = words[1].Trim('"');
                return names.Contains(name) ? Convert.ToString(props[name]) : null;
            }
            var main = package.MainDocumentPart;
            var roots = new List<OpenXmlElement> { main.Document };
            roots.AddRange(main.HeaderParts.Select(h => (OpenXmlElement)h.Header));
            roots.AddRange(main.FooterParts.Select(f => (OpenXmlElement)f.Footer));
            foreach (var root in roots)
            {
                foreach (var field in root.Descendants<SimpleField>().ToList())
                {
                    var v = Value(field.Instruction?.Value ?? "");
                    if (v != null) SetResult(field.Descendants<Run>().ToList(), v, field);
                }
                string instr = null;
                List<Run> result = null;
                foreach (var run in root.Descendants<Run>().ToList())
                {
                    var fc = run.GetFirstChild<FieldChar>();
                    if (fc?.FieldCharType?.Value == FieldCharValues.Begin) { instr = ""; result = null; }
                    else if (fc?.FieldCharType?.Value == FieldCharValues.Separate) result = new List<Run>();
                    else if (fc?.FieldCharType?.Value == FieldCharValues.End)
                    {
                        var v = instr == null ? null : Value(instr);
                        if (v != null && result != null) SetResult(result, v, null);
                        instr = null; result = null;
                    }
                    else if (result != null) result.Add(run);
                    else if (instr != null) instr += string.Concat(run.Elements<FieldCode>().Select(c => c.Text));
                }
            }
        }

        private static void SetResult(List<Run> runs, string value, OpenXmlElement parent)
        {
            if (runs.Count == 0)
            {
                if (parent == null) return;
                var r = new Run();
                parent.AppendChild(r);
                runs.Add(r);
            }
            foreach (var t in runs.SelectMany(r => r.Elements<Text>()).ToList()) t.Remove();
            runs[0].AppendChild(new Text(value) { Space = SpaceProcessingModeValues.Preserve });
        }

        // ---- headers with text boxes ----------------------------------------------------------------------------------
        internal void WriteHeader(Section section, HeaderDocument header)
        {
            var main = package.MainDocumentPart;
            var type = header.Type == HeaderFooterType.First ? HeaderFooterValues.First : header.Type == HeaderFooterType.Even ? HeaderFooterValues.Even : HeaderFooterValues.Default;
            var reference = section.Properties.Elements<HeaderReference>().FirstOrDefault(r => (r.Type?.Value ?? HeaderFooterValues.Default) == type);
            HeaderPart part;
            if (reference == null)
            {
                part = main.AddNewPart<HeaderPart>();
                part.Header = new Header(new W.Paragraph());
                section.Properties.InsertAt(new HeaderReference { Type = type, Id = main.GetIdOfPart(part) }, 0);
            }
            else part = (HeaderPart)main.GetPartById(reference.Id);
            if (header.text.Length > 0) part.Header.AppendChild(MakeParagraph(header.text.ToString()));
            foreach (var shape in header.Shapes) part.Header.AppendChild(TextBoxParagraph(shape));
            part.Header.Save();
        }

        private W.Paragraph TextBoxParagraph(Shape shape)
        {
            string Pt(float documentUnits) => (documentUnits * 72f / 300f).ToString("0.##", CultureInfo.InvariantCulture);
            var box = shape.ShapeFormat.TextBox.Document;
            var f = box.format;
            var color = f.ForeColor ?? Color.Black;
            string rPr = $"<w:rPr><w:rFonts w:ascii=\"{Esc(f.FontName)}\" w:hAnsi=\"{Esc(f.FontName)}\"/>{(f.Bold == true ? "<w:b/>" : "")}{(f.Italic == true ? "<w:i/>" : "")}" +
                         $"<w:color w:val=\"{color.R:X2}{color.G:X2}{color.B:X2}\"/><w:sz w:val=\"{(int)Math.Round((f.FontSize ?? 11) * 2)}\"/></w:rPr>";
            int rotation = (((int)Math.Round(shape.RotationAngle)) % 360 + 360) % 360;
            string xml = "<w:p xmlns:w=\"http://schemas.openxmlformats.org/wordprocessingml/2006/main\" xmlns:v=\"urn:schemas-microsoft-com:vml\" xmlns:o=\"urn:schemas-microsoft-com:office:office\">" +
                $"<w:r><w:pict><v:shape id=\"StubTextBox{++shapeId}\" o:spid=\"_x0000_s{2049 + shapeId}\" type=\"#_x0000_t202\" filled=\"f\" stroked=\"f\" " +
                $"style=\"position:absolute;margin-left:{Pt(shape.Offset.X)}pt;margin-top:{Pt(shape.Offset.Y)}pt;width:{Pt(shape.Size.Width)}pt;height:{Pt(shape.Size.Height)}pt;rotation:{rotation};z-index:-251657216;mso-position-horizontal-relative:page;mso-position-vertical-relative:page\">" +
                $"<v:textbox inset=\"0,0,0,0\"><w:txbxContent><w:p><w:pPr><w:jc w:val=\"center\"/></w:pPr><w:r>{rPr}<w:t xml:space=\"preserve\">{Esc(box.text.ToString())}</w:t></w:r></w:p></w:txbxContent></v:textbox></v:shape></w:pict></w:r></w:p>";
            return new W.Paragraph(xml);
        }

        private static string Esc(string s) => System.Security.SecurityElement.Escape(s ?? "");

        // ---- PDF ------------------------------------------------------------------------------------------------------
        internal void ExportToPdf(Stream target, bool showDeleted)
        {
            var sect = Body.Elements<SectionProperties>().LastOrDefault() ?? Body.Descendants<SectionProperties>().LastOrDefault() ?? new SectionProperties();
            var size = sect.GetFirstChild<PageSize>();
            var margin = sect.GetFirstChild<PageMargin>();
            double w = (size?.Width?.Value ?? 11906) / 20.0, h = (size?.Height?.Value ?? 16838) / 20.0;
            double m = Math.Max(18, (margin?.Left?.Value ?? 1440) / 20.0);
            var main = package.MainDocumentPart;
            HeaderPart Header(HeaderFooterValues type) { var r = sect.Elements<HeaderReference>().FirstOrDefault(x => (x.Type?.Value ?? HeaderFooterValues.Default) == type); return r == null ? null : (HeaderPart)main.GetPartById(r.Id); }
            var first = new Section(this, sect).DifferentFirstPage ? Header(HeaderFooterValues.First) : null;
            var primary = Header(HeaderFooterValues.Default);
            int pageNo = 0;
            var writer = new TextPdfWriter(w, h, m, (g, page) => { var hp = ++pageNo == 1 && first != null ? first : primary; if (hp != null) DrawHeader(g, hp, w, h, m); });
            var font = new XFont("Calibri", 11);
            // The PDF holds only the paragraphs' plain text in Calibri 11, wrapped on pages sized
            // from the last section and with its left margin used on every side; character
            // formatting, table layout, images and per-section page setups are not laid out in
            // this stub, as they are by DevExpress.
            foreach (var p in Paragraphs(showDeleted)) writer.WriteParagraph(p, font);
            writer.Save(target);
        }

        /// <summary>Draws a header's plain text at the top and its text boxes / WordArt watermarks where they stand.</summary>
        private static void DrawHeader(XGraphics g, HeaderPart part, double pageW, double pageH, double margin)
        {
            var plain = string.Join(" ", part.Header.Elements<W.Paragraph>().Where(p => !p.Descendants().Any(e => e.LocalName == "pict" || e.LocalName == "drawing"))
                .Select(p => ParagraphText(p, false)).Where(s => s.Trim().Length > 0));
            if (plain.Length > 0) g.DrawString(plain, new XFont("Calibri", 9), XBrushes.Gray, new XRect(margin, margin / 3, pageW - 2 * margin, 14), XStringFormats.TopCenter);
            foreach (var shape in part.Header.Descendants().Where(e => e.LocalName == "shape" && e.NamespaceUri == "urn:schemas-microsoft-com:vml"))
            {
                var style = (shape.GetAttributes().FirstOrDefault(a => a.LocalName == "style").Value ?? "").Split(';')
                    .Select(s => s.Split(':')).Where(kv => kv.Length == 2).GroupBy(kv => kv[0].Trim()).ToDictionary(gr => gr.Key, gr => gr.First()[1].Trim());
                double Num(string key, double dflt) => style.TryGetValue(key, out var v) && double.TryParse(v.Replace("pt", ""), NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? d : dflt;
                var textPath = shape.Descendants().FirstOrDefault(e => e.LocalName == "textpath");
                string text = textPath != null ? textPath.GetAttributes().FirstOrDefault(a => a.LocalName == "string").Value : ParagraphText(shape, false);
                if (string.IsNullOrWhiteSpace(text)) continue;
                double bw = Num("width", pageW / 2), bh = Num("height", 60);
                bool relPage = style.TryGetValue("mso-position-horizontal-relative", out var hr) && hr == "page";
                double left = style.TryGetValue("mso-position-horizontal", out var ha) && ha == "center" ? (pageW - bw) / 2 : Num("margin-left", 0) + (relPage ? 0 : margin);
                double top = style.TryGetValue("mso-position-vertical", out var va) && va == "center" ? (pageH - bh) / 2 : Num("margin-top", 0) + (relPage ? 0 : margin);
                var sz = shape.Descendants<FontSize>().FirstOrDefault();
                double fontSize = sz != null ? double.Parse(sz.Val.Value, CultureInfo.InvariantCulture) / 2 : Math.Max(8, bh * 0.6);
                var colorVal = shape.Descendants<W.Color>().FirstOrDefault()?.Val?.Value;
                var color = colorVal != null && colorVal.Length == 6 ? XColor.FromArgb(int.Parse("FF" + colorVal, NumberStyles.HexNumber)) : XColors.Silver;
                var state = g.Save();
                g.TranslateTransform(left + bw / 2, top + bh / 2);
                g.RotateTransform(Num("rotation", 0));
                var xfont = new XFont("Calibri", fontSize, shape.Descendants<Bold>().Any() ? XFontStyleEx.Bold : XFontStyleEx.Regular);
                if (textPath != null) { var measured = g.MeasureString(text, xfont); if (measured.Width > 0) xfont = new XFont("Calibri", fontSize * bw / measured.Width); }
                g.DrawString(text, xfont, new XSolidBrush(color), new XRect(-bw / 2, -bh / 2, bw, bh), XStringFormats.Center);
                g.Restore(state);
            }
        }
    }
}
