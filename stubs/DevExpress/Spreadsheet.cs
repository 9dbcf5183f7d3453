// Stand-in for DevExpress.Spreadsheet (Workbook, worksheets, defined names, header/footer codes, custom properties, PDF export):
// workbooks are read and written by NPOI (.xls/.xlt and the .xlsx family), custom properties and content types of the .xlsx
// family by DocumentFormat.OpenXml, and the PDF export lays the cells' text out with PDFsharp.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using DevExpress.Docs.Stub;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using CustomProps = DocumentFormat.OpenXml.CustomProperties;
using VariantTypes = DocumentFormat.OpenXml.VariantTypes;
using NPOI.HSSF.UserModel;
using NPOI.SS;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;
using PdfSharp.Drawing;

namespace DevExpress.Spreadsheet
{
    public enum DocumentFormat { Undefined, Xlsx, Xlsm, Xltx, Xltm, Xls, Xlt, OpenXml = Xlsx }
    public enum SpreadsheetFontStyle { Regular, Bold, Italic, BoldItalic }

    /// <summary>Excel header/footer formatting codes.</summary>
    public static class HeaderFooterCode
    {
        public static string FontColor(Color color) => $"&K{color.R:X2}{color.G:X2}{color.B:X2}";
        public static string FontSize(int size) => "&" + size.ToString(CultureInfo.InvariantCulture);
        public static string Font(string fontName, SpreadsheetFontStyle style)
            => $"&\"{fontName},{(style == SpreadsheetFontStyle.BoldItalic ? "Bold Italic" : style.ToString())}\"";
        /// <summary>The text without its codes; the page-number field (&P) prints page.</summary>
        internal static string Strip(string text, int page) => Regex.Replace(text ?? "", "&(K[0-9A-Fa-f]{6}|\"[^\"]*\"|\\d+|[A-Za-z])", m => m.Value == "&P" ? page.ToString(CultureInfo.InvariantCulture) : "").Replace("&&", "&");
    }

    public class WorksheetCopyOptions
    {
        public IDictionary<string, string> SheetMappings { get; set; } = new Dictionary<string, string>();
    }

    public class DefinedName
    {
        internal DefinedName(IName name) { Name = name.NameName; }
        public string Name { get; }
    }

    /// <summary>The center part of a page header or footer, written through to the sheet.</summary>
    public class HeaderFooterSection
    {
        private readonly Func<IHeaderFooter> target;
        internal HeaderFooterSection(Func<IHeaderFooter> target) { this.target = target; }
        public string Center { get => target().Center; set => target().Center = value; }
    }

    public class WorksheetHeaderFooterOptions
    {
        private readonly ISheet sheet;
        internal WorksheetHeaderFooterOptions(ISheet sheet) { this.sheet = sheet; }
        public HeaderFooterSection OddFooter => new HeaderFooterSection(() => sheet.Footer);
        public bool DifferentFirst
        {
            get => (sheet as XSSFSheet)?.GetCTWorksheet().headerFooter?.differentFirst ?? false;
            set { if (sheet is XSSFSheet x) HeaderFooterXml(x).differentFirst = value; }
        }
        public bool DifferentOddEven
        {
            get => (sheet as XSSFSheet)?.GetCTWorksheet().headerFooter?.differentOddEven ?? false;
            set { if (sheet is XSSFSheet x) HeaderFooterXml(x).differentOddEven = value; }
        }
        private static NPOI.OpenXmlFormats.Spreadsheet.CT_HeaderFooter HeaderFooterXml(XSSFSheet x)
        {
            var ws = x.GetCTWorksheet();
            return ws.headerFooter ?? (ws.headerFooter = new NPOI.OpenXmlFormats.Spreadsheet.CT_HeaderFooter());
        }
    }

    public class Sheet
    {
        internal Sheet(ISheet sheet) { NSheet = sheet; }
        internal ISheet NSheet { get; }
        internal IWorkbook NBook => NSheet.Workbook;
        internal int Index => NBook.GetSheetIndex(NSheet);
        public int Id => Index;
        public string Name { get => NSheet.SheetName; set => NBook.SetSheetName(Index, value); }
        public bool Visible { get => !NBook.IsSheetHidden(Index); set => NBook.SetSheetHidden(Index, value ? SheetState.Visible : SheetState.Hidden); }
    }

    public class CellRange
    {
        internal CellRange(Worksheet sheet, int top, int left, int bottom, int right) { Worksheet = sheet; TopRowIndex = top; LeftColumnIndex = left; BottomRowIndex = bottom; RightColumnIndex = right; }
        public Worksheet Worksheet { get; }
        public int TopRowIndex { get; }
        public int LeftColumnIndex { get; }
        public int BottomRowIndex { get; }
        public int RightColumnIndex { get; }

        /// <summary>Removes the cells (content and formatting) of the range.</summary>
        public void Clear()
        {
            for (int r = TopRowIndex; r <= BottomRowIndex; r++)
            {
                var row = Worksheet.NSheet.GetRow(r);
                if (row == null) continue;
                for (int c = LeftColumnIndex; c <= RightColumnIndex; c++) { var cell = row.GetCell(c); if (cell != null) row.RemoveCell(cell); }
            }
        }
    }

    public class Worksheet : Sheet
    {
        internal Worksheet(ISheet sheet) : base(sheet) { }

        public WorksheetHeaderFooterOptions HeaderFooterOptions => new WorksheetHeaderFooterOptions(NSheet);

        /// <summary>Names scoped to this sheet.</summary>
        public IList<DefinedName> DefinedNames => NBook.GetAllNames().Where(n => n.SheetIndex == Index).Select(n => new DefinedName(n)).ToList();

        /// <summary>A range given by a defined name (this sheet's, then the workbook's) or by a reference such as A1:C5.</summary>
        public CellRange Range(string reference)
        {
            var name = NBook.GetAllNames().Where(n => string.Equals(n.NameName, reference, StringComparison.OrdinalIgnoreCase))
                .OrderBy(n => n.SheetIndex == Index ? 0 : n.SheetIndex < 0 ? 1 : 2).FirstOrDefault(n => n.SheetIndex == Index || n.SheetIndex < 0);
            string formula = name?.RefersToFormula ?? reference;
            try
            {
                var area = new AreaReference(formula, Workbook.Version(NBook));
                var sheetName = area.FirstCell.SheetName;
                var sheet = sheetName == null ? NSheet : NBook.GetSheet(sheetName) ?? throw new ArgumentException("Unknown sheet " + sheetName);
                return new CellRange(new Worksheet(sheet), area.FirstCell.Row, area.FirstCell.Col, area.LastCell.Row, area.LastCell.Col);
            }
            catch (Exception ex) when (!(ex is ArgumentException)) { throw new ArgumentException("Invalid range reference: " + reference, nameof(reference), ex); }
        }

        /// <summary>Writes a table from (firstRow, firstColumn), the column names first when asked.</summary>
        public void Import(DataTable table, bool addHeader, int firstRowIndex, int firstColumnIndex)
        {
            int r = firstRowIndex;
            if (addHeader)
            {
                var row = NSheet.GetRow(r) ?? NSheet.CreateRow(r);
                for (int c = 0; c < table.Columns.Count; c++) SheetCopier.SetValue(row.GetCell(firstColumnIndex + c) ?? row.CreateCell(firstColumnIndex + c), table.Columns[c].ColumnName);
                r++;
            }
            foreach (DataRow dataRow in table.Rows)
            {
                var row = NSheet.GetRow(r) ?? NSheet.CreateRow(r);
                for (int c = 0; c < table.Columns.Count; c++) SheetCopier.SetValue(row.GetCell(firstColumnIndex + c) ?? row.CreateCell(firstColumnIndex + c), dataRow[c]);
                r++;
            }
        }

        /// <summary>Replaces this sheet's content by a copy of another sheet (any workbook), with its sheet-level names.</summary>
        public void CopyFrom(Worksheet source, WorksheetCopyOptions options)
        {
            SheetCopier.Copy(source.NSheet, NSheet, options?.SheetMappings);
            foreach (var n in source.NBook.GetAllNames().Where(n => n.SheetIndex == source.Index || (n.SheetIndex < 0 && RefersToSheet(n.RefersToFormula, source.Name))).ToList())
            {
                if (NBook.GetAllNames().Any(x => x.SheetIndex == Index && string.Equals(x.NameName, n.NameName, StringComparison.OrdinalIgnoreCase))) continue;
                try
                {
                    var copy = NBook.CreateName();
                    copy.SheetIndex = Index;   // scope first: a workbook-wide name of the same name may exist
                    copy.NameName = n.NameName;
                    copy.RefersToFormula = SheetCopier.RenameSheet(n.RefersToFormula, source.Name, Name);
                }
                catch (Exception) { /* a name that cannot be expressed in this workbook is left out */ }
            }
        }

        /// <summary>The range from the first to the last used cell.</summary>
        public CellRange GetUsedRange()
        {
            int top = NSheet.FirstRowNum, bottom = Math.Max(top, NSheet.LastRowNum), right = 0;
            for (int r = top; r <= bottom; r++) if (NSheet.GetRow(r) is IRow row) right = Math.Max(right, row.LastCellNum - 1);
            // The left column is always 0 here. DevExpress's GetUsedRange starts the range at the
            // first used column.
            return new CellRange(this, top, 0, bottom, Math.Max(0, right));
        }

        /// <summary>The sheet's tables (Excel tables of the .xlsx family).</summary>
        public TableCollection Tables => new TableCollection(this);

        private static bool RefersToSheet(string formula, string sheet)
            => formula != null && (formula.StartsWith(sheet + "!", StringComparison.OrdinalIgnoreCase) || formula.StartsWith("'" + sheet.Replace("'", "''") + "'!", StringComparison.OrdinalIgnoreCase));
    }

    public enum BuiltInTableStyleId { TableStyleMedium8 }

    public class TableStyle
    {
        internal TableStyle(string name) { Name = name; }
        public string Name { get; }
    }

    public class TableStyleCollection
    {
        public TableStyle this[BuiltInTableStyleId id] => new TableStyle(id.ToString());
    }

    /// <summary>An Excel table over a range; its name and style are written into the workbook.</summary>
    public class Table
    {
        private readonly NPOI.XSSF.UserModel.XSSFTable table;
        private TableStyle style;
        internal Table(NPOI.XSSF.UserModel.XSSFTable table) { this.table = table; }
        public string Name
        {
            get => table?.Name;
            set { if (table != null) { table.Name = value; table.DisplayName = value; } }
        }
        public TableStyle Style
        {
            get => style;
            set
            {
                style = value;
                if (table != null && value != null)
                    table.GetCTTable().tableStyleInfo = new NPOI.OpenXmlFormats.Spreadsheet.CT_TableStyleInfo { name = value.Name, showRowStripes = true, showRowStripesSpecified = true };
            }
        }
    }

    public class TableCollection
    {
        private readonly Worksheet sheet;
        internal TableCollection(Worksheet sheet) { this.sheet = sheet; }

        /// <summary>Makes the range a table (its first row the header when asked); a binary .xls sheet has no tables, so only the range stays.</summary>
        public Table Add(CellRange range, bool hasHeaders)
        {
            if (!(sheet.NSheet is XSSFSheet x)) return new Table(null);
            var area = new AreaReference(new CellReference(range.TopRowIndex, range.LeftColumnIndex), new CellReference(range.BottomRowIndex, range.RightColumnIndex), SpreadsheetVersion.EXCEL2007);
            var table = x.CreateTable();
            table.SetCellReferences(area);
            table.GetCTTable().headerRowCount = hasHeaders ? 1u : 0u;
            table.UpdateHeaders();
            return new Table(table);
        }
    }

    /// <summary>The sheets of a workbook by position.</summary>
    public class SheetCollection : ICollection
    {
        private readonly Workbook owner;
        internal SheetCollection(Workbook owner) { this.owner = owner; }
        public Sheet this[int index] => new Worksheet(owner.Book.GetSheetAt(index));
        public int Count => owner.Book.NumberOfSheets;
        public bool IsSynchronized => false;
        public object SyncRoot => this;
        public void CopyTo(Array array, int index) { for (int i = 0; i < Count; i++) array.SetValue(this[i], index + i); }
        public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return this[i]; }
    }

    public static class WorksheetExtensions
    {
        public static void Import(Worksheet sheet, DataTable table, bool addHeader, int firstRowIndex, int firstColumnIndex) => sheet.Import(table, addHeader, firstRowIndex, firstColumnIndex);
    }

    public class WorksheetCollection : IEnumerable<Worksheet>
    {
        private readonly Workbook owner;
        internal WorksheetCollection(Workbook owner) { this.owner = owner; }
        public int Count => owner.Book.NumberOfSheets;
        public Worksheet this[int index] => new Worksheet(owner.Book.GetSheetAt(index));
        public Worksheet this[string name] => owner.Book.GetSheet(name) is ISheet s ? new Worksheet(s) : throw new ArgumentException("No worksheet named " + name);
        public bool Contains(string name) => owner.Book.GetSheetIndex(name) >= 0;
        public Worksheet Add(string name) => new Worksheet(owner.Book.CreateSheet(name));
        public Worksheet Add() => new Worksheet(owner.Book.CreateSheet());
        public IEnumerator<Worksheet> GetEnumerator() { for (int i = 0; i < Count; i++) yield return this[i]; }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class CustomDocumentProperties
    {
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>();
        public object this[string name] { get => Values.TryGetValue(name, out var v) ? v : null; set => Values[name] = value; }
        public IEnumerable<string> Names => Values.Keys;
    }

    public class DocumentProperties
    {
        public CustomDocumentProperties Custom { get; } = new CustomDocumentProperties();
    }

    /// <summary>A workbook loaded from or saved to .xls/.xlt/.xlsx/.xlsm/.xltx/.xltm bytes.</summary>
    public class Workbook : IDisposable
    {
        private bool vbaInBinary;

        public Workbook() { Book = new XSSFWorkbook(); Book.CreateSheet("Sheet1"); }

        internal IWorkbook Book { get; private set; }
        internal static SpreadsheetVersion Version(IWorkbook wb) => wb is HSSFWorkbook ? SpreadsheetVersion.EXCEL97 : SpreadsheetVersion.EXCEL2007;

        public WorksheetCollection Worksheets => new WorksheetCollection(this);
        public SheetCollection Sheets => new SheetCollection(this);
        public TableStyleCollection TableStyles { get; } = new TableStyleCollection();
        public DocumentProperties DocumentProperties { get; private set; } = new DocumentProperties();
        public bool HasMacros => Book is XSSFWorkbook x ? x.IsMacroEnabled() : vbaInBinary;

        /// <summary>Loads a workbook of any supported format; False when the bytes hold none.</summary>
        public bool LoadDocument(byte[] buffer) => LoadDocument(buffer, DocumentFormat.Undefined);

        public bool LoadDocument(byte[] buffer, DocumentFormat format)
        {
            if (buffer == null || buffer.Length == 0) return false;
            string kind = TextFormats.Sniff(buffer);
            if (kind != "zip" && kind != "ole") return false;
            Book = WorkbookFactory.Create(new MemoryStream(buffer));
            vbaInBinary = kind == "ole" && new NPOI.POIFS.FileSystem.POIFSFileSystem(new MemoryStream(buffer)).Root.HasEntry("_VBA_PROJECT_CUR");
            // Custom properties stored in the loaded file are not read. The collection starts
            // empty after every load, whereas DevExpress's Workbook exposes the properties the
            // document already holds.
            DocumentProperties = new DocumentProperties();
            return true;
        }

        public bool LoadDocument(Stream stream, DocumentFormat format) => LoadDocument(DevExpress.Pdf.PdfDocumentProcessor.ReadAll(stream), format);
        public bool LoadDocument(string fileName) => LoadDocument(File.ReadAllBytes(fileName));

        /// <summary>Evaluates every formula and marks the sheets for recalculation when opened.</summary>
        public void CalculateFull()
        {
            var evaluator = Book.GetCreationHelper().CreateFormulaEvaluator();
            evaluator.ClearAllCachedResultValues();
            for (int i = 0; i < Book.NumberOfSheets; i++)
            {
                var sheet = Book.GetSheetAt(i);
                foreach (IRow row in sheet)
                    foreach (var cell in row.Cells.Where(c => c.CellType == CellType.Formula))
                        try { evaluator.EvaluateFormulaCell(cell); } catch (Exception) { /* functions NPOI cannot evaluate keep their cached value */ }
                sheet.ForceFormulaRecalculation = true;
            }
        }

        public byte[] SaveDocument(DocumentFormat format)
        {
            if (format == DocumentFormat.Undefined) format = Book is HSSFWorkbook ? DocumentFormat.Xls : HasMacros ? DocumentFormat.Xlsm : DocumentFormat.Xlsx;
            bool binary = format == DocumentFormat.Xls || format == DocumentFormat.Xlt;
            IWorkbook target = binary == (Book is HSSFWorkbook) ? Book : SheetCopier.ConvertBook(Book, binary);
            if (target is HSSFWorkbook h && DocumentProperties.Custom.Values.Count > 0)
            {
                if (h.DocumentSummaryInformation == null) h.CreateInformationProperties();
                var custom = h.DocumentSummaryInformation.CustomProperties ?? new NPOI.HPSF.CustomProperties();
                // Every custom value is written as text, whatever its .NET type, both here and for
                // the .xlsx family in FinishOpenXml. DevExpress keeps numbers, dates and Boolean
                // values as typed properties.
                foreach (var kv in DocumentProperties.Custom.Values) custom.Put(kv.Key, Convert.ToString(kv.Value, CultureInfo.InvariantCulture));
                h.DocumentSummaryInformation.CustomProperties = custom;
            }
            var ms = new MemoryStream();
            target.Write(ms, true);
            return binary ? ms.ToArray() : FinishOpenXml(ms.ToArray(), format);
        }

        public void SaveDocument(Stream stream, DocumentFormat format) { var b = SaveDocument(format); stream.Write(b, 0, b.Length); }
        public void SaveDocument(string fileName, DocumentFormat format) => File.WriteAllBytes(fileName, SaveDocument(format));

        /// <summary>Sets the package's content type for the chosen format and writes the custom properties.</summary>
        private byte[] FinishOpenXml(byte[] bytes, DocumentFormat format)
        {
            var ms = new MemoryStream();
            ms.Write(bytes, 0, bytes.Length);
            using (var doc = SpreadsheetDocument.Open(ms, true))
            {
                var type = format == DocumentFormat.Xlsm ? SpreadsheetDocumentType.MacroEnabledWorkbook : format == DocumentFormat.Xltx ? SpreadsheetDocumentType.Template
                         : format == DocumentFormat.Xltm ? SpreadsheetDocumentType.MacroEnabledTemplate : SpreadsheetDocumentType.Workbook;
                if (doc.DocumentType != type) doc.ChangeDocumentType(type);
                if (DocumentProperties.Custom.Values.Count > 0)
                {
                    var part = doc.CustomFilePropertiesPart ?? doc.AddCustomFilePropertiesPart();
                    var props = part.Properties ?? (part.Properties = new CustomProps.Properties());
                    foreach (var kv in DocumentProperties.Custom.Values)
                    {
                        foreach (var old in props.Elements<CustomProps.CustomDocumentProperty>().Where(p => p.Name == kv.Key).ToList()) old.Remove();
                        int pid = props.Elements<CustomProps.CustomDocumentProperty>().Select(p => p.PropertyId?.Value ?? 1).DefaultIfEmpty(1).Max() + 1;
                        props.AppendChild(new CustomProps.CustomDocumentProperty(
                            new VariantTypes.VTLPWSTR(Convert.ToString(kv.Value, CultureInfo.InvariantCulture) ?? ""))
                            { FormatId = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}", PropertyId = pid, Name = kv.Key });
                    }
                    props.Save();
                }
            }
            return ms.ToArray();
        }

        /// <summary>Writes the text of every visible sheet's cells onto landscape A4 pages, with the sheet's footer text.</summary>
        public void ExportToPdf(Stream stream)
        {
            // Only the cells' formatted text is drawn, on fixed landscape A4 pages shrunk to fit
            // the width. DevExpress's PDF export applies the sheet's page setup and cell
            // formatting.
            var formatter = new DataFormatter(CultureInfo.CurrentCulture);
            var evaluator = Book.GetCreationHelper().CreateFormulaEvaluator();
            string footer = "";
            int pageNo = 0;
            var writer = new TextPdfWriter(842, 595, 36, (g, page) =>
            {
                string text = HeaderFooterCode.Strip(footer, ++pageNo);
                if (text.Length > 0) g.DrawString(text, new XFont("Calibri", 9), XBrushes.Black, new XRect(36, 595 - 30, 842 - 72, 14), XStringFormats.Center);
            });
            var font = new XFont("Calibri", 9);   // after the writer, which installs the font resolver
            bool first = true;
            for (int i = 0; i < Book.NumberOfSheets; i++)
            {
                if (Book.IsSheetHidden(i) || Book.IsSheetVeryHidden(i)) continue;
                var sheet = Book.GetSheetAt(i);
                footer = string.Join("  ", new[] { sheet.Footer.Left, sheet.Footer.Center, sheet.Footer.Right }.Where(s => !string.IsNullOrEmpty(s)));
                if (!first) writer.PageBreak();
                first = false;
                int lastCol = Enumerable.Range(sheet.FirstRowNum, Math.Max(0, sheet.LastRowNum - sheet.FirstRowNum + 1)).Select(sheet.GetRow).Where(r => r != null).Select(r => (int)r.LastCellNum).DefaultIfEmpty(0).Max();
                var x = new double[Math.Max(1, lastCol + 1)];
                for (int c = 1; c < x.Length; c++) x[c] = x[c - 1] + sheet.GetColumnWidthInPixels(c - 1) * 0.75;
                double scale = x[x.Length - 1] > 770 ? 770 / x[x.Length - 1] : 1;
                foreach (IRow row in sheet)
                {
                    var cells = row.Cells.Select(c => (x[Math.Min(c.ColumnIndex, x.Length - 1)] * scale, Text(formatter, evaluator, c))).Where(t => t.Item2.Length > 0).ToList();
                    writer.WriteRow(cells, font);
                }
            }
            if (first) writer.WriteParagraph("", font);
            writer.Save(stream);
        }

        private static string Text(DataFormatter formatter, IFormulaEvaluator evaluator, ICell cell)
        {
            try { return formatter.FormatCellValue(cell, evaluator); }
            catch (Exception) { return formatter.FormatCellValue(cell); }
        }

        /// <summary>
        /// Nothing is released here, while DevExpress's Workbook frees its resources on Dispose.
        /// </summary>
        public void Dispose() { }
    }
}

namespace DevExpress.Docs.Stub
{
    /// <summary>Copies sheets and cells between NPOI workbooks of either kind (.xls or .xlsx).</summary>
    internal static class SheetCopier
    {
        public static void SetValue(ICell cell, object value)
        {
            switch (value)
            {
                case null: case DBNull _: cell.SetBlank(); break;
                case string s: cell.SetCellValue(s); break;
                case bool b: cell.SetCellValue(b); break;
                case DateTime d:
                    cell.SetCellValue(d);
                    var wb = cell.Sheet.Workbook;
                    var style = wb.CreateCellStyle();
                    style.CloneStyleFrom(cell.CellStyle);
                    style.DataFormat = wb.CreateDataFormat().GetFormat(d.TimeOfDay == TimeSpan.Zero ? "dd/mm/yyyy" : "dd/mm/yyyy hh:mm");
                    cell.CellStyle = style;
                    break;
                case byte _: case sbyte _: case short _: case ushort _: case int _: case uint _: case long _: case ulong _: case float _: case double _: case decimal _:
                    cell.SetCellValue(Convert.ToDouble(value, CultureInfo.InvariantCulture)); break;
                default: cell.SetCellValue(Convert.ToString(value, CultureInfo.InvariantCulture)); break;
            }
        }

        public static string RenameSheet(string formula, string from, string to)
        {
            if (string.IsNullOrEmpty(formula) || from == to) return formula;
            string quotedTo = Regex.IsMatch(to, @"^[A-Za-z_][A-Za-z0-9_.]*$") ? to : "'" + to.Replace("'", "''") + "'";
            formula = formula.Replace("'" + from.Replace("'", "''") + "'!", quotedTo + "!");
            return Regex.Replace(formula, @"(?<![A-Za-z0-9_.'])" + Regex.Escape(from) + "!", quotedTo + "!");
        }

        public static void Copy(ISheet src, ISheet dst, IDictionary<string, string> mappings)
        {
            var dstBook = dst.Workbook;
            bool sameKind = src.Workbook.GetType() == dstBook.GetType();
            var styles = new Dictionary<short, ICellStyle>();
            for (int r = dst.LastRowNum; r >= 0; r--) { var row = dst.GetRow(r); if (row != null) dst.RemoveRow(row); }
            for (int i = dst.NumMergedRegions - 1; i >= 0; i--) dst.RemoveMergedRegion(i);
            int maxCol = 0;
            foreach (IRow srow in src)
            {
                var drow = dst.CreateRow(srow.RowNum);
                drow.Height = srow.Height;
                maxCol = Math.Max(maxCol, (int)srow.LastCellNum);
                foreach (var scell in srow.Cells)
                {
                    var dcell = drow.CreateCell(scell.ColumnIndex);
                    CopyValue(scell, dcell, mappings);
                    if (!styles.TryGetValue(scell.CellStyle.Index, out var style))
                    {
                        style = dstBook.CreateCellStyle();
                        // Between workbooks of different kinds only a style's number format is
                        // carried over. DevExpress's CopyFrom also keeps fonts, fills and borders.
                        try { if (sameKind) style.CloneStyleFrom(scell.CellStyle); else throw new NotSupportedException(); }
                        catch (Exception) { style.DataFormat = dstBook.CreateDataFormat().GetFormat(scell.CellStyle.GetDataFormatString() ?? "General"); }
                        styles[scell.CellStyle.Index] = style;
                    }
                    dcell.CellStyle = style;
                }
            }
            for (int c = 0; c < maxCol; c++) dst.SetColumnWidth(c, Math.Min(255 * 256, src.GetColumnWidth(c)));
            for (int i = 0; i < src.NumMergedRegions; i++) dst.AddMergedRegion(src.GetMergedRegion(i));
            dst.Header.Left = src.Header.Left; dst.Header.Center = src.Header.Center; dst.Header.Right = src.Header.Right;
            dst.Footer.Left = src.Footer.Left; dst.Footer.Center = src.Footer.Center; dst.Footer.Right = src.Footer.Right;
        }

        private static void CopyValue(ICell s, ICell d, IDictionary<string, string> mappings)
        {
            switch (s.CellType)
            {
                case CellType.Numeric: d.SetCellValue(s.NumericCellValue); break;
                case CellType.String: d.SetCellValue(s.StringCellValue); break;
                case CellType.Boolean: d.SetCellValue(s.BooleanCellValue); break;
                case CellType.Error: d.SetCellErrorValue(s.ErrorCellValue); break;
                case CellType.Formula:
                    string f = s.CellFormula;
                    if (mappings != null) foreach (var kv in mappings) f = RenameSheet(f, kv.Key, kv.Value);
                    try { d.SetCellFormula(f); }
                    catch (Exception)
                    {   // a formula the target cannot hold (e.g. a missing sheet) keeps its last value
                        if (s.CachedFormulaResultType == CellType.Numeric) d.SetCellValue(s.NumericCellValue);
                        else if (s.CachedFormulaResultType == CellType.Boolean) d.SetCellValue(s.BooleanCellValue);
                        else if (s.CachedFormulaResultType == CellType.String) d.SetCellValue(s.StringCellValue);
                    }
                    break;
            }
        }

        /// <summary>A copy of a workbook in the other file kind: sheets (in order, with visibility) and names.</summary>
        public static IWorkbook ConvertBook(IWorkbook src, bool toBinary)
        {
            IWorkbook dst = toBinary ? (IWorkbook)new HSSFWorkbook() : new XSSFWorkbook();
            for (int i = 0; i < src.NumberOfSheets; i++) dst.CreateSheet(src.GetSheetName(i));
            for (int i = 0; i < src.NumberOfSheets; i++)
            {
                Copy(src.GetSheetAt(i), dst.GetSheetAt(i), null);
                dst.SetSheetHidden(i, src.IsSheetVeryHidden(i) ? SheetState.VeryHidden : src.IsSheetHidden(i) ? SheetState.Hidden : SheetState.Visible);
            }
            foreach (var n in src.GetAllNames())
                try { var c = dst.CreateName(); c.SheetIndex = n.SheetIndex; c.NameName = n.NameName; c.RefersToFormula = n.RefersToFormula; }
                catch (Exception) { /* built-in or unparsable names are not carried over */ }
            return dst;
        }
    }
}
