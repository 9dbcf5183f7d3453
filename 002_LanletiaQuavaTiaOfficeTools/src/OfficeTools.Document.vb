''' <summary>
''' The document held by a tool class (DevExpressTools, InteropTools) and the work each one does on it;
''' OfficeToolsFactory gives the tool of the type asked for.
''' </summary>
Partial Public Class OfficeTools

    Public Property File As Byte()
    Public Property FileName As String

    Public MustOverride Function WordToPDF() As Byte()
    Public MustOverride Function WordToPDFWithWaterMark(WaterMark As String) As Byte()
    Public MustOverride Function ExcelWithWatermark(watermark As String) As Byte()
    Public MustOverride Function PDFWithWatermark(watermark As String) As Byte()
    Public MustOverride Function ExcelToPDF() As Byte()
    Public MustOverride Function WordWithWaterMark(WaterMark As String, Optional fontName As String = Nothing) As Byte()
    Public MustOverride Function SetWordCustomProperties(propriedades As List(Of CustomProperty)) As Byte()
    Public MustOverride Function SetExcelCustomProperties(propriedades As List(Of CustomProperty)) As Byte()

End Class
