// Stand-in for Microsoft.Office.Interop.Excel: the XlFileFormat constants (values as Excel documents them) that part 002 passes to
// the late-bound Workbook.SaveAs of Excel through COM (OfficeTools.ConverteExcel2003ParaExcel2013).
namespace Microsoft.Office.Interop.Excel
{
    public enum XlFileFormat
    {
        xlOpenXMLWorkbook = 51,
        xlOpenXMLWorkbookMacroEnabled = 52,
        xlOpenXMLTemplateMacroEnabled = 53,
        xlOpenXMLTemplate = 54
    }
}
