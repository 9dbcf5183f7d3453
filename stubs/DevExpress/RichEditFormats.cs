// Stand-in for DevExpress RichEdit's file formats: reads plain text, RTF, HTML (HtmlAgilityPack) and Word 97-2003 binary
// text (NPOI's compound-file reader) into paragraphs, and writes paragraphs as RTF, HTML and plain text.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using HtmlAgilityPack;

namespace DevExpress.Docs.Stub
{
    internal static class TextFormats
    {
        public static List<string> FromPlainText(string text)
            => (text ?? "").Replace("\r\n", "\n").Replace('\r', '\n').Split('\n').ToList();

        // ---- RTF ------------------------------------------------------------------------------------------------
        private static readonly HashSet<string> SkippedDestinations = new HashSet<string>(new[] {
            "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "headerl", "headerr", "headerf", "footer", "footerl", "footerr",
            "footerf", "listtable", "listoverridetable", "rsidtbl", "generator", "themedata", "colorschememapping", "datastore",
            "latentstyles", "xmlnstbl", "object", "fldinst", "filetbl", "revtbl", "pgdsctbl", "mmathPr", "nonshppict", "shpinst" });

        /// <summary>The paragraphs of the RTF's text; the header groups' paragraphs go into header when it is given.</summary>
        public static List<string> FromRtf(string rtf, List<string> header = null)
        {
            // Only the text is kept: formatting, images and field instructions are dropped, table
            // cells become tabs, footers are skipped, and header groups are kept only as plain
            // paragraphs. DevExpress's RTF import instead loads formatting, tables, images,
            // headers and footers into a full document model.
            var paragraphs = new List<string>();
            var current = new StringBuilder();
            var skip = new Stack<bool>();
            bool skipping = false;
            List<string> body = paragraphs;     // the header's paragraphs are read into their own list
            StringBuilder bodyCurrent = current;
            int headerDepth = 0;
            int uc = 1, pendingSkip = 0;
            Encoding ansi = Encoding.GetEncoding(1252);
            for (int i = 0; i < rtf.Length; i++)
            {
                char c = rtf[i];
                if (c == '{') { skip.Push(skipping); continue; }
                if (c == '}')
                {
                    skipping = skip.Count > 0 && skip.Pop();
                    if (headerDepth > skip.Count) { if (current.Length > 0) paragraphs.Add(current.ToString()); paragraphs = body; current = bodyCurrent; headerDepth = 0; }
                    continue;
                }
                if (c == '\r' || c == '\n') continue;
                if (c != '\\')
                {
                    if (pendingSkip > 0) { pendingSkip--; continue; }
                    if (!skipping) current.Append(c);
                    continue;
                }
                if (++i >= rtf.Length) break;
                c = rtf[i];
                if (c == '\'')
                {
                    var b = Convert.ToByte(rtf.Substring(i + 1, 2), 16);
                    i += 2;
                    if (pendingSkip > 0) { pendingSkip--; continue; }
                    if (!skipping) current.Append(ansi.GetString(new[] { b }));
                    continue;
                }
                if (!char.IsLetter(c))
                {
                    if (c == '*') skipping = true;
                    else if (!skipping && (c == '\\' || c == '{' || c == '}')) current.Append(c);
                    else if (!skipping && c == '~') current.Append('\u00A0');
                    else if (c == '\r' || c == '\n') { if (!skipping) { paragraphs.Add(current.ToString()); current.Clear(); } }
                    continue;
                }
                int start = i;
                while (i < rtf.Length && char.IsLetter(rtf[i])) i++;
                string word = rtf.Substring(start, i - start);
                int numStart = i;
                if (i < rtf.Length && (rtf[i] == '-' || char.IsDigit(rtf[i]))) { i++; while (i < rtf.Length && char.IsDigit(rtf[i])) i++; }
                int? param = i > numStart ? int.Parse(rtf.Substring(numStart, i - numStart)) : (int?)null;
                if (i >= rtf.Length || rtf[i] != ' ') i--;
                if (header != null && headerDepth == 0 && !skipping && word.StartsWith("header") && SkippedDestinations.Contains(word))
                {
                    headerDepth = skip.Count;
                    paragraphs = header;
                    current = new StringBuilder();
                    continue;
                }
                if (SkippedDestinations.Contains(word)) { skipping = true; continue; }
                if (skipping) continue;
                switch (word)
                {
                    case "par": case "line": case "row": case "sect": case "page": paragraphs.Add(current.ToString()); current.Clear(); break;
                    case "tab": case "cell": current.Append('\t'); break;
                    case "uc": uc = param ?? 1; break;
                    case "u": current.Append((char)(param < 0 ? param + 65536 : param)); pendingSkip = uc; break;
                    case "emdash": current.Append('\u2014'); break;
                    case "endash": current.Append('\u2013'); break;
                    case "bullet": current.Append('\u2022'); break;
                    case "lquote": current.Append('\u2018'); break;
                    case "rquote": current.Append('\u2019'); break;
                    case "ldblquote": current.Append('\u201C'); break;
                    case "rdblquote": current.Append('\u201D'); break;
                }
            }
            if (current.Length > 0 || paragraphs.Count == 0) paragraphs.Add(current.ToString());
            return paragraphs;
        }

        public static string ToRtf(IEnumerable<string> paragraphs, IEnumerable<string> headerLines = null)
        {
            // Every paragraph is written in one plain style, font f0 at fs22 (11 pt, since RTF
            // sizes are in half-points), and only the header is centered. DevExpress's RTF export
            // instead writes each paragraph's own character and paragraph formatting.
            var sb = new StringBuilder(@"{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fswiss Calibri;}}\uc1");
            var header = headerLines?.Where(h => h.Length > 0).ToList();
            if (header != null && header.Count > 0)
            {
                sb.Append(@"{\header\pard\qc ");
                foreach (var h in header) sb.Append(EscapeRtf(h)).Append(@"\par ");
                sb.Append('}');
            }
            sb.Append(@"\pard\plain\f0\fs22 ");
            foreach (var p in paragraphs) sb.Append(EscapeRtf(p)).Append("\\par\r\n");
            return sb.Append('}').ToString();
        }

        private static string EscapeRtf(string text)
        {
            var sb = new StringBuilder();
            foreach (char c in text)
            {
                if (c == '\\' || c == '{' || c == '}') sb.Append('\\').Append(c);
                else if (c == '\t') sb.Append(@"\tab ");
                else if (c > 127) sb.Append(@"\u").Append((short)c).Append('?');
                else sb.Append(c);
            }
            return sb.ToString();
        }

        // ---- HTML -----------------------------------------------------------------------------------------------
        private static readonly HashSet<string> BlockTags = new HashSet<string>(new[] {
            "p", "div", "li", "tr", "h1", "h2", "h3", "h4", "h5", "h6", "table", "ul", "ol", "blockquote", "pre", "section", "article", "dt", "dd" },
            StringComparer.OrdinalIgnoreCase);

        public static List<string> FromHtml(string html)
        {
            // Yields only trimmed text paragraphs, with table cells joined by tabs, so styles,
            // links, images and list numbering are lost. DevExpress's HTML import keeps that
            // formatting and structure.
            var doc = new HtmlDocument();
            doc.LoadHtml(html ?? "");
            var paragraphs = new List<string>();
            var current = new StringBuilder();
            void Break(bool always) { if (always || current.ToString().Trim().Length > 0) { paragraphs.Add(current.ToString().Trim()); current.Clear(); } }
            void Walk(HtmlNode node, bool pre)
            {
                foreach (var child in node.ChildNodes)
                {
                    if (child.NodeType == HtmlNodeType.Text)
                    {
                        string t = HtmlEntity.DeEntitize(child.InnerText);
                        if (!pre) t = System.Text.RegularExpressions.Regex.Replace(t, @"\s+", " ");
                        if (current.Length == 0 || current[current.Length - 1] == ' ' || current[current.Length - 1] == '\t') t = pre ? t : t.TrimStart();
                        current.Append(t);
                    }
                    else if (child.NodeType == HtmlNodeType.Element)
                    {
                        string name = child.Name.ToLowerInvariant();
                        if (name == "script" || name == "style" || name == "head" || name == "title") continue;
                        if (name == "br") { Break(true); continue; }
                        bool block = BlockTags.Contains(name);
                        if (block) Break(false);
                        if ((name == "td" || name == "th") && current.Length > 0) current.Append('\t');
                        Walk(child, pre || name == "pre");
                        if (block) Break(false);
                    }
                }
            }
            Walk(doc.DocumentNode, false);
            Break(false);
            if (paragraphs.Count == 0) paragraphs.Add("");
            return paragraphs;
        }

        public static string ToHtml(IEnumerable<string> paragraphs)
        {
            // Each paragraph becomes a bare p element with no styling. DevExpress's HTML export
            // carries the document's formatting as CSS.
            var sb = new StringBuilder("<!DOCTYPE html>\r\n<html><head><meta charset=\"utf-8\"></head><body>\r\n");
            // Only markup characters are escaped: the page is UTF-8, other characters (such as a template's §field§) stay as typed.
            foreach (var p in paragraphs) sb.Append("<p>").Append(p.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\"", "&quot;")).Append("</p>\r\n");
            return sb.Append("</body></html>").ToString();
        }

        // ---- Word 97-2003 binary (.doc/.dot): main text through the piece table ----------------------------------
        public static List<string> FromWordBinary(byte[] bytes)
        {
            // Reads only the main text through the piece table, keeping field results and turning
            // cell marks into tabs. Headers, footnotes, formatting and images are not read,
            // whereas DevExpress's DOC import loads them.
            var fs = new NPOI.POIFS.FileSystem.POIFSFileSystem(new MemoryStream(bytes));
            byte[] word = ReadEntry(fs, "WordDocument");
            bool table1 = (BitConverter.ToUInt16(word, 0x0A) & 0x0200) != 0;
            byte[] table = ReadEntry(fs, table1 ? "1Table" : "0Table");
            int ccpText = BitConverter.ToInt32(word, 0x4C), fcClx = BitConverter.ToInt32(word, 0x1A2);
            int pos = fcClx;
            while (table[pos] == 0x01) pos += 3 + BitConverter.ToInt16(table, pos + 1);   // skip Prc entries
            if (table[pos] != 0x02) throw new InvalidDataException("Word binary piece table not found.");
            int lcb = BitConverter.ToInt32(table, pos + 1), plc = pos + 5, n = (lcb - 4) / 12;
            var text = new StringBuilder();
            for (int k = 0; k < n && text.Length < ccpText; k++)
            {
                int cpStart = BitConverter.ToInt32(table, plc + 4 * k), cpEnd = BitConverter.ToInt32(table, plc + 4 * (k + 1));
                uint fc = BitConverter.ToUInt32(table, plc + 4 * (n + 1) + 8 * k + 2);
                int count = Math.Min(cpEnd - cpStart, ccpText - text.Length);
                if ((fc & 0x40000000) != 0) text.Append(Encoding.GetEncoding(1252).GetString(word, (int)((fc & 0x3FFFFFFF) / 2), count));
                else text.Append(Encoding.Unicode.GetString(word, (int)fc, count * 2));
            }
            // Drop field codes (between 0x13 and 0x14), keep field results; cell marks become tabs, and the row-end mark
            // (the cell mark right after a row's last cell mark) ends the row's paragraph.
            var clean = new StringBuilder();
            int depth = 0;
            char previous = '\0';
            foreach (char c in text.ToString())
            {
                if (c == '\u0013') { depth++; continue; }
                if (c == '\u0014' || c == '\u0015') { if (depth > 0) depth--; continue; }
                if (depth > 0) continue;
                bool rowEnd = c == '\u0007' && previous == '\u0007';
                clean.Append(rowEnd ? '\r' : c == '\u0007' ? '\t' : c == '\u000B' || c == '\u000C' ? '\r' : c);
                previous = rowEnd ? '\r' : c;
            }
            var paragraphs = clean.ToString().TrimEnd('\r').Split('\r').ToList();
            return paragraphs;
        }

        private static byte[] ReadEntry(NPOI.POIFS.FileSystem.POIFSFileSystem fs, string name)
        {
            using (var s = fs.CreateDocumentInputStream(name))
            {
                var ms = new MemoryStream();
                s.CopyTo(ms);
                return ms.ToArray();
            }
        }

        /// <summary>Guesses a file's format from its first bytes.</summary>
        public static string Sniff(byte[] bytes)
        {
            if (bytes.Length >= 4 && bytes[0] == 'P' && bytes[1] == 'K') return "zip";
            if (bytes.Length >= 8 && bytes[0] == 0xD0 && bytes[1] == 0xCF && bytes[2] == 0x11 && bytes[3] == 0xE0) return "ole";
            string head = Encoding.UTF8.GetString(bytes, 0, Math.Min(bytes.Length, 512)).TrimStart('\uFEFF', ' ', '\r', '\n', '\t');
            if (head.StartsWith(@"{\rtf", StringComparison.Ordinal)) return "rtf";
            if (head.StartsWith("<", StringComparison.Ordinal)) return "html";
            return "text";
        }
    }
}
