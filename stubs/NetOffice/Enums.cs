// Stand-in for NetOffice's Office enumerations (values as Office documents them) used by part 002.
namespace NetOffice.OfficeApi.Enums
{
    /// <summary>
    /// Only some of Office's members are declared; MsoTriState here lacks msoTriStateMixed and
    /// msoTriStateToggle.
    /// </summary>
    public enum MsoTriState { msoTrue = -1, msoFalse = 0, msoCTrue = 1 }
    public enum MsoPresetTextEffect { msoTextEffect1 = 0 }
}

namespace NetOffice.WordApi.Enums
{
    public enum WdAlertLevel { wdAlertsNone = 0 }
    public enum WdSaveFormat { wdFormatXMLDocument = 12, wdFormatXMLTemplate = 14, wdFormatPDF = 17 }
    public enum WdCompatibilityMode { wdCurrentVersion = 65535 }
    public enum WdHeaderFooterIndex { wdHeaderFooterPrimary = 1, wdHeaderFooterFirstPage = 2, wdHeaderFooterEvenPages = 3 }
    public enum WdRelativeHorizontalPosition { wdRelativeHorizontalPositionMargin = 0 }
    public enum WdRelativeVerticalPosition { wdRelativeVerticalPositionMargin = 0 }
}

namespace NetOffice.ExcelApi.Enums
{
    public enum XlFixedFormatType { xlTypePDF = 0 }
}
