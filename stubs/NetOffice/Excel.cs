// Stand-in for Excel automation (NetOffice.ExcelApi): a plain in-process class that
// opens workbooks and exports them as PDF through the DevExpress Workbook stand-in (NPOI, DocumentFormat.OpenXml, PDFsharp).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using NetOffice.ExcelApi.Enums;

namespace NetOffice.ExcelApi
{
    /// <summary>Excel, created with New. It carries no ProgId "Excel.Application": under Mono, Marshal.ReleaseComObject refuses any object
    /// that is not a COM object, so CreateObject("Excel.Application") fails as on a machine without Office and the callers' own fallback runs.</summary>
    public class Application : IDisposable
    {
        public Application() { Workbooks = new Workbooks(); }
        public Workbooks Workbooks { get; }
        public void Quit() { foreach (var w in Workbooks.ToList()) w.Close(false); }
        public void Dispose() { }
    }

    public class Workbooks : IEnumerable<Workbook>
    {
        internal readonly List<Workbook> Open_ = new List<Workbook>();
        public Workbook Open(string Filename)
        {
            var w = new Workbook(this, Filename);
            Open_.Add(w);
            return w;
        }
        public IEnumerator<Workbook> GetEnumerator() => Open_.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Workbook
    {
        private readonly Workbooks owner;
        private readonly DevExpress.Spreadsheet.Workbook book = new DevExpress.Spreadsheet.Workbook();

        internal Workbook(Workbooks owner, string path)
        {
            this.owner = owner;
            string fullName = Path.GetFullPath(path);
            if (!book.LoadDocument(File.ReadAllBytes(fullName))) throw new COMException("The file format or extension is not valid: " + fullName);
        }

        public void ExportAsFixedFormat(XlFixedFormatType Type, string Filename)
        {
            using (var fs = File.Create(Path.GetFullPath(Filename))) book.ExportToPdf(fs);
        }

        /// <summary>Closes without saving (the workbook is only read and exported here).</summary>
        public void Close(bool SaveChanges) => owner.Open_.Remove(this);
    }
}
