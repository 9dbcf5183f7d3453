// Stand-in for DevExpress document processing: shared helpers (fonts for PDFsharp, plain text-to-PDF layout) and the small
// DevExpress.Office / DevExpress.XtraPrinting / DevExpress.XtraSpreadsheet types that 002 uses.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("NetOffice.Stub")]

namespace DevExpress.Docs.Stub
{
    /// <summary>Resolves any font family to a TrueType file found on the machine (the named family when present, else DejaVu Sans / Arial / the first one found).</summary>
    internal sealed class SystemFontResolver : IFontResolver
    {
        private static readonly object Gate = new object();
        private readonly Dictionary<string, string> files = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        private SystemFontResolver()
        {
            var dirs = new[] { "/usr/share/fonts", "/usr/local/share/fonts", Environment.GetFolderPath(Environment.SpecialFolder.Fonts) };
            foreach (var dir in dirs.Where(d => !string.IsNullOrEmpty(d) && Directory.Exists(d)))
                foreach (var f in Directory.EnumerateFiles(dir, "*.ttf", SearchOption.AllDirectories))
                    files[Path.GetFileNameWithoutExtension(f).Replace(" ", "").Replace("_", "")] = f;
        }

        /// <summary>Installs the resolver once, before PDFsharp first needs a font.</summary>
        public static void Ensure()
        {
            lock (Gate)
                if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new SystemFontResolver();
        }

        public FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic)
        {
            string style = bold && italic ? "-BoldOblique" : bold ? "-Bold" : italic ? "-Oblique" : "";
            string[] winStyle = { bold && italic ? "bi" : bold ? "bd" : italic ? "i" : "", bold && italic ? "z" : bold ? "b" : italic ? "i" : "" };
            string name = (familyName ?? "").Replace(" ", "");
            var candidates = new List<string> { name + style, name + winStyle[0], name + winStyle[1], name + (bold ? "-Bold" : "") + (italic ? "Italic" : ""),
                name + "-Regular", name, "DejaVuSans" + style, "LiberationSans" + style.Replace("Oblique", "Italic"), "arial" + winStyle[0], "DejaVuSans", "arial" };
            string key = candidates.FirstOrDefault(files.ContainsKey) ?? files.Keys.OrderBy(k => k).FirstOrDefault();
            if (key == null) throw new InvalidOperationException("No TrueType font found on this machine.");
            bool simulateBold = bold && key.IndexOf("bold", StringComparison.OrdinalIgnoreCase) < 0 && !key.EndsWith("bd") && !key.EndsWith("bi");
            bool simulateItalic = italic && key.IndexOf("oblique", StringComparison.OrdinalIgnoreCase) < 0 && key.IndexOf("italic", StringComparison.OrdinalIgnoreCase) < 0 && !key.EndsWith("i");
            return new FontResolverInfo(key, simulateBold, simulateItalic);
        }

        public byte[] GetFont(string faceName) => File.ReadAllBytes(files[faceName]);
    }

    /// <summary>Writes lines of text onto A4 (or given-size) pages: the plainest layout of a document as PDF.</summary>
    internal sealed class TextPdfWriter
    {
        private readonly PdfDocument doc = new PdfDocument();
        private readonly double width, height, margin;
        private readonly Action<XGraphics, PdfPage> decorate;
        private XGraphics gfx;
        private PdfPage page;
        private double y;

        public TextPdfWriter(double widthPt = 595, double heightPt = 842, double marginPt = 56, Action<XGraphics, PdfPage> decoratePage = null)
        {
            SystemFontResolver.Ensure();
            width = widthPt; height = heightPt; margin = marginPt; decorate = decoratePage;
        }

        private void NewPage()
        {
            gfx?.Dispose();
            page = doc.AddPage();
            page.Width = XUnit.FromPoint(width);
            page.Height = XUnit.FromPoint(height);
            gfx = XGraphics.FromPdfPage(page);
            decorate?.Invoke(gfx, page);
            y = margin;
        }

        /// <summary>Writes one paragraph, wrapping words at the right margin; x is an indent in points.</summary>
        public void WriteParagraph(string text, XFont font, double x = 0)
        {
            if (page == null) NewPage();
            double lineHeight = font.GetHeight() * 1.15, maxWidth = width - 2 * margin - x;
            foreach (var line in Wrap(text ?? "", font, maxWidth))
            {
                if (y + lineHeight > height - margin) NewPage();
                gfx.DrawString(line, font, XBrushes.Black, new XPoint(margin + x, y + font.GetHeight()));
                y += lineHeight;
            }
        }

        /// <summary>Writes one row of cells at given x offsets (points from the left margin).</summary>
        public void WriteRow(IList<(double x, string text)> cells, XFont font)
        {
            if (page == null) NewPage();
            double lineHeight = font.GetHeight() * 1.2;
            if (y + lineHeight > height - margin) NewPage();
            foreach (var (x, text) in cells)
                gfx.DrawString(text ?? "", font, XBrushes.Black, new XPoint(margin + x, y + font.GetHeight()));
            y += lineHeight;
        }

        public void PageBreak() { if (page != null) NewPage(); }

        private IEnumerable<string> Wrap(string text, XFont font, double maxWidth)
        {
            var words = text.Replace("\t", "    ").Split(' ');
            string line = "";
            foreach (var w in words)
            {
                string candidate = line.Length == 0 ? w : line + " " + w;
                if (line.Length > 0 && gfx.MeasureString(candidate, font).Width > maxWidth) { yield return line; line = w; }
                else line = candidate;
            }
            yield return line;
        }

        public void Save(Stream stream)
        {
            if (page == null) NewPage();
            gfx.Dispose();
            doc.Save(stream, false);
        }
    }
}

namespace DevExpress.Office.Utils
{
    /// <summary>Stand-in: conversions between pixels and document units (1/300 inch).</summary>
    public static partial class Units
    {
        public static float PixelsToDocumentsF(float value, float dpi) => value * 300f / dpi;
    }
}

namespace DevExpress.Office.Services
{
    /// <summary>Stand-in: chart support registration (charts are not drawn by the stand-in).</summary>
    public sealed class OfficeCharts
    {
        public static OfficeCharts Instance { get; } = new OfficeCharts();
        private OfficeCharts() { }
    }
}

namespace DevExpress.XtraSpreadsheet.Services
{
    /// <summary>Stand-in: registering cross-platform charts is a no-op.</summary>
    public static class OfficeChartsCrossPlatformExtensions
    {
        public static void ActivateCrossPlatformCharts(DevExpress.Office.Services.OfficeCharts charts) { }
    }
}

namespace DevExpress.XtraPrinting
{
    /// <summary>Stand-in: PDF export settings (cosmetic for the stand-in's plain text layout).</summary>
    public class PdfExportOptions
    {
        public string NeverEmbeddedFonts { get; set; } = "";
        public bool ExportEditingFieldsToAcroForms { get; set; }
    }
}
