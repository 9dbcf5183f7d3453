// Stand-in for Microsoft.Office.Interop.Excel: the XlFileFormat constants (values as Excel documents them) that part 002 passes to
// the late-bound Workbook.SaveAs of the "Excel.Application" stand-in (stubs/NetOffice).
namespace Microsoft.Office.Interop.Excel
{
    public enum XlFileFormat
    {
        xlTemplate8 = 17,
        xlOpenXMLWorkbook = 51,
        xlOpenXMLWorkbookMacroEnabled = 52,
        xlOpenXMLTemplateMacroEnabled = 53,
        xlOpenXMLTemplate = 54,
        xlExcel8 = 56
    }
}
