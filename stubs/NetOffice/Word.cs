// Stand-in for Word automation (NetOffice.WordApi): a plain in-process class that
// opens, edits, saves and exports documents through the DevExpress RichEditDocumentServer stand-in (DocumentFormat.OpenXml, PDFsharp).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using DevExpress.XtraRichEdit;
using WordFormat = DevExpress.XtraRichEdit.DocumentFormat;
using Xml = global::DocumentFormat.OpenXml;
using NetOffice.OfficeApi.Enums;
using NetOffice.WordApi.Enums;
using Native = DevExpress.XtraRichEdit.API.Native;

namespace NetOffice.WordApi
{
    /// <summary>Word, created with New. It carries no ProgId "Word.Application": under Mono, Marshal.ReleaseComObject refuses any object
    /// that is not a COM object, so CreateObject("Word.Application") fails as on a machine without Office and the callers' own fallback runs.</summary>
    public class Application : IDisposable
    {
        public Application() { Documents = new Documents(); }
        /// <summary>
        /// This value is only stored; nothing in this stub raises alerts, so it has no effect.
        /// </summary>
        public WdAlertLevel DisplayAlerts { get; set; }
        public Documents Documents { get; }
        public void Quit() { foreach (var d in Documents.ToList()) d.Close(false); }
        public void Dispose() { }
    }

    public class Documents : IEnumerable<Document>
    {
        internal readonly List<Document> Open_ = new List<Document>();
        public Document OpenNoRepairDialog(string FileName)
        {
            var d = new Document(this, FileName);
            Open_.Add(d);
            return d;
        }
        public IEnumerator<Document> GetEnumerator() => Open_.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Document : IDisposable
    {
        private readonly Documents owner;
        internal readonly RichEditDocumentServer Server = new RichEditDocumentServer();

        internal Document(Documents owner, string path)
        {
            this.owner = owner;
            FullName = Path.GetFullPath(path);
            Server.LoadDocument(File.ReadAllBytes(FullName), RichEditDocumentServer.FormatOf(FullName));
            Sections = new Sections(Server.Document.Sections.Select((s, i) => new Section(this, i)));
        }

        public string FullName { get; private set; }
        public Sections Sections { get; }
        public Fields Fields => new Fields(this, null);

        /// <summary>Writes the text effects added through Shapes.AddTextEffect into the document's headers.</summary>
        internal void Flush() { foreach (var s in Sections) s.Flush(); }

        public void Save() => SaveAs(FullName);

        /// <summary>wdFormatPDF exports the document as PDF; without a format it is saved in the format of its extension.</summary>
        public void SaveAs(string FileName, WdSaveFormat? FileFormat = null)
        {
            Flush();
            string path = Path.GetFullPath(FileName);
            if (FileFormat == WdSaveFormat.wdFormatPDF) { using (var fs = File.Create(path)) Server.ExportToPdf(fs); return; }
            var dx = RichEditDocumentServer.FormatOf(path);
            if (dx == WordFormat.Undefined) dx = WordFormat.OpenXml;
            using (var fs = File.Create(path)) Server.SaveDocument(fs, dx);
            FullName = path;
        }

        public void Close(object SaveChanges = null)
        {
            // Only a boolean true saves. Word also takes WdSaveOptions values, and given none it
            // prompts, whereas this closes without saving.
            if (SaveChanges is bool b && b) Save();
            owner.Open_.Remove(this);
        }

        public void Dispose() { }
    }

    public class Sections : IEnumerable<Section>
    {
        private readonly List<Section> items;
        internal Sections(IEnumerable<Section> items) { this.items = items.ToList(); }
        public IEnumerator<Section> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Section
    {
        internal readonly Document Doc;
        internal readonly int Index;
        internal Section(Document doc, int index) { Doc = doc; Index = index; Headers = new HeadersFooters(this, true); Footers = new HeadersFooters(this, false); }
        public HeadersFooters Headers { get; }
        public HeadersFooters Footers { get; }

        internal void Flush()
        {
            var section = Doc.Server.Document.Sections[Index];
            // Only header shapes are written. Shapes added through Footers stay pending and never
            // reach the document, unlike in Word.
            foreach (var hf in Headers.Where(h => h.Shapes.Pending.Count > 0))
            {
                var sub = section.BeginUpdateHeader(hf.Index == WdHeaderFooterIndex.wdHeaderFooterFirstPage ? Native.HeaderFooterType.First
                    : hf.Index == WdHeaderFooterIndex.wdHeaderFooterEvenPages ? Native.HeaderFooterType.Even : Native.HeaderFooterType.Primary);
                foreach (var s in hf.Shapes.Pending) s.WriteTo(sub, section);
                section.EndUpdateHeader(sub);
                hf.Shapes.Pending.Clear();
            }
        }
    }

    public class HeadersFooters : IEnumerable<HeaderFooter>
    {
        private readonly List<HeaderFooter> items;
        internal HeadersFooters(Section section, bool headers)
        {
            items = new[] { WdHeaderFooterIndex.wdHeaderFooterPrimary, WdHeaderFooterIndex.wdHeaderFooterFirstPage, WdHeaderFooterIndex.wdHeaderFooterEvenPages }
                .Select(i => new HeaderFooter(section, i, headers)).ToList();
        }
        public HeaderFooter this[WdHeaderFooterIndex index] => items.First(h => h.Index == index);
        public IEnumerator<HeaderFooter> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class HeaderFooter
    {
        internal HeaderFooter(Section section, WdHeaderFooterIndex index, bool header)
        {
            Index = index;
            Shapes = new Shapes();
            Range = new Range(section.Doc, header ? "header" : "footer");
        }
        internal WdHeaderFooterIndex Index { get; }
        public Shapes Shapes { get; }
        public Range Range { get; }
    }

    public class Range
    {
        private readonly Document doc;
        private readonly string partKind;
        internal Range(Document doc, string partKind) { this.doc = doc; this.partKind = partKind; }
        public Fields Fields => new Fields(doc, partKind);
    }

    /// <summary>The fields of the document's body, headers or footers; updating one refreshes DOCPROPERTY results.</summary>
    public class Fields : IEnumerable<Field>
    {
        private readonly Document doc;
        private readonly List<Field> items;
        internal Fields(Document doc, string partKind)
        {
            this.doc = doc;
            var main = doc.Server.Document.Package.MainDocumentPart;
            IEnumerable<Xml.OpenXmlElement> roots = partKind == "header" ? main.HeaderParts.Select(h => (Xml.OpenXmlElement)h.Header)
                : partKind == "footer" ? main.FooterParts.Select(f => (Xml.OpenXmlElement)f.Footer) : new[] { (Xml.OpenXmlElement)main.Document };
            int count = roots.Sum(r => r.Descendants<Xml.Wordprocessing.SimpleField>().Count()
                + r.Descendants<Xml.Wordprocessing.FieldChar>().Count(f => f.FieldCharType?.Value == Xml.Wordprocessing.FieldCharValues.Begin));
            items = Enumerable.Range(0, count).Select(_ => new Field(doc)).ToList();
        }
        /// <summary>
        /// Refreshes every field of the whole document, not only those of this body, header or
        /// footer part as Word does.
        /// </summary>
        public int Update() { doc.Server.Document.UpdateAllFields(); return 0; }
        public IEnumerator<Field> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Field
    {
        private readonly Document doc;
        internal Field(Document doc) { this.doc = doc; }
        /// <summary>
        /// Updates all the document's fields rather than this one alone.
        /// </summary>
        public bool Update() { doc.Server.Document.UpdateAllFields(); return true; }
    }

    public class Shapes
    {
        internal readonly List<Shape> Pending = new List<Shape>();
        /// <summary>
        /// The shape is only queued until the document is saved, whereas Word adds it at once.
        /// PresetTextEffect and Anchor are ignored.
        /// </summary>
        public Shape AddTextEffect(MsoPresetTextEffect PresetTextEffect, string Text, string FontName, float FontSize, MsoTriState FontBold, MsoTriState FontItalic, float Left, float Top, object Anchor = null)
        {
            var s = new Shape { Text = Text, FontName = FontName, FontSize = FontSize, Bold = FontBold != MsoTriState.msoFalse, Italic = FontItalic != MsoTriState.msoFalse, Left = Left, Top = Top };
            Pending.Add(s);
            return s;
        }
    }

    public class ColorFormat { public int RGB { get; set; } }
    public class FillFormat
    {
        public MsoTriState Visible { get; set; } = MsoTriState.msoTrue;
        public ColorFormat ForeColor { get; } = new ColorFormat();
        /// <summary>
        /// Does nothing; Fill.Visible and ForeColor alone decide the text colour written.
        /// </summary>
        public void Solid() { }
    }
    public class LineFormat { public MsoTriState Visible { get; set; } = MsoTriState.msoTrue; }
    /// <summary>
    /// AutoSize is only stored; the box is sized from the text when it is written.
    /// </summary>
    public class TextFrame { public int AutoSize { get; set; } }

    /// <summary>A WordArt text effect; Left/Top of -999995 (Word's "center") centre it on the page.</summary>
    public class Shape
    {
        internal string Text, FontName;
        internal float FontSize;
        internal bool Bold, Italic;
        public FillFormat Fill { get; } = new FillFormat();
        public LineFormat Line { get; } = new LineFormat();
        public TextFrame TextFrame { get; } = new TextFrame();
        public WdRelativeHorizontalPosition RelativeHorizontalPosition { get; set; }
        public WdRelativeVerticalPosition RelativeVerticalPosition { get; set; }
        public float Rotation { get; set; }
        public float Left { get; set; }
        public float Top { get; set; }

        internal void WriteTo(Native.SubDocument header, Native.Section section)
        {
            var box = header.Shapes.InsertTextBox(header.Range.Start);
            box.ShapeFormat.TextBox.Document.AppendText(Text);
            var ch = box.ShapeFormat.TextBox.Document.BeginUpdateCharacters(box.ShapeFormat.TextBox.Document.Range);
            if (!string.IsNullOrEmpty(FontName)) ch.FontName = FontName;
            ch.FontSize = FontSize;
            // RGB packs red in the low byte as Office does, so 0x0000FF becomes red 255. A hidden
            // fill gives black text rather than no fill.
            int bgr = Fill.Visible == MsoTriState.msoFalse ? 0 : Fill.ForeColor.RGB;
            ch.ForeColor = Color.FromArgb(bgr & 0xFF, (bgr >> 8) & 0xFF, (bgr >> 16) & 0xFF);
            ch.Bold = Bold;
            ch.Italic = Italic;
            box.ShapeFormat.TextBox.Document.EndUpdateCharacters(ch);
            box.RotationAngle = Rotation;
            // Box sized to the text (about 0.6 em a character), in document units (1/300 inch).
            float w = Math.Max(1, (Text ?? "").Length) * FontSize * 0.6f * 300f / 72f, h = FontSize * 1.4f * 300f / 72f;
            box.Size = new SizeF(w, h);
            const float center = -999995f;
            box.Offset = new PointF(Left == center ? (section.Page.Width - w) / 2 : Left * 300f / 72f, Top == center ? (section.Page.Height - h) / 2 : Top * 300f / 72f);
        }
    }
}
