// Stand-in for Excel automation (NetOffice.ExcelApi, and the late-bound COM "Excel.Application"): a plain in-process class that
// opens, saves and exports workbooks through the DevExpress Workbook stand-in (NPOI, DocumentFormat.OpenXml, PDFsharp).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using DevExpress.Spreadsheet;
using SheetFormat = DevExpress.Spreadsheet.DocumentFormat;
using NetOffice.ExcelApi.Enums;

namespace NetOffice.ExcelApi
{
    /// <summary>Excel, created with New. It carries no ProgId "Excel.Application": under Mono, Marshal.ReleaseComObject refuses any object
    /// that is not a COM object, so CreateObject("Excel.Application") fails as on a machine without Office and the callers' own fallback runs.</summary>
    public class Application : IDisposable
    {
        public Application() { Workbooks = new Workbooks(); }
        public bool DisplayAlerts { get; set; } = true;
        public bool Visible { get; set; }
        public Workbooks Workbooks { get; }
        public void Quit() { foreach (var w in Workbooks.ToList()) w.Close(false); }
        public void Dispose() { }
    }

    public class Workbooks : IEnumerable<Workbook>
    {
        internal readonly List<Workbook> Open_ = new List<Workbook>();
        public int Count => Open_.Count;
        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null, object Password = null)
        {
            var w = new Workbook(this, Filename);
            Open_.Add(w);
            return w;
        }
        public IEnumerator<Workbook> GetEnumerator() => Open_.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Workbook : IDisposable
    {
        private readonly Workbooks owner;
        private readonly DevExpress.Spreadsheet.Workbook book = new DevExpress.Spreadsheet.Workbook();

        internal Workbook(Workbooks owner, string path)
        {
            this.owner = owner;
            FullName = Path.GetFullPath(path);
            if (!book.LoadDocument(File.ReadAllBytes(FullName))) throw new COMException("The file format or extension is not valid: " + FullName);
        }

        public string FullName { get; private set; }
        public bool HasVBProject => book.HasMacros;

        public void ExportAsFixedFormat(XlFixedFormatType Type, object Filename = null, object Quality = null, object IncludeDocProperties = null,
            object IgnorePrintAreas = null, object From = null, object To = null, object OpenAfterPublish = null)
        {
            if (Type != XlFixedFormatType.xlTypePDF) throw new NotSupportedException("Only PDF export is available.");
            using (var fs = File.Create(Path.GetFullPath(Convert.ToString(Filename)))) book.ExportToPdf(fs);
        }

        /// <summary>FileFormat is an XlFileFormat value (51 xlsx, 52 xlsm, 53 xltm, 54 xltx, 56 xls, 17 xlt); without one, the extension decides.</summary>
        public void SaveAs(object Filename, object FileFormat = null, object Password = null, object WriteResPassword = null, object ReadOnlyRecommended = null, object CreateBackup = null)
        {
            string path = Path.GetFullPath(Convert.ToString(Filename));
            SheetFormat format;
            switch (FileFormat == null ? -1 : Convert.ToInt32(FileFormat))
            {
                case 51: format = SheetFormat.Xlsx; break;
                case 52: format = SheetFormat.Xlsm; break;
                case 53: format = SheetFormat.Xltm; break;
                case 54: format = SheetFormat.Xltx; break;
                case 56: format = SheetFormat.Xls; break;
                case 17: format = SheetFormat.Xlt; break;
                default:
                    var ext = Path.GetExtension(path).ToLowerInvariant();
                    format = ext == ".xls" ? SheetFormat.Xls : ext == ".xlt" ? SheetFormat.Xlt : ext == ".xlsm" ? SheetFormat.Xlsm
                           : ext == ".xltx" ? SheetFormat.Xltx : ext == ".xltm" ? SheetFormat.Xltm : SheetFormat.Xlsx;
                    break;
            }
            File.WriteAllBytes(path, book.SaveDocument(format));
            FullName = path;
        }

        public void Save() => SaveAs(FullName);

        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            if (SaveChanges is bool b && b) Save();
            owner.Open_.Remove(this);
        }

        public void Dispose() { }
    }
}
