' Converts and stamps office documents held in memory, using the DevExpress word-processing,
' spreadsheet and PDF libraries. The constructor keeps the file bytes and file name, and each
' conversion method reloads a fresh document from those bytes, picks a load or save format from
' the file extension, and returns the result as bytes without changing the stored fields. Word
' files are loaded through CreateRichEditDocumentServer, and the watermark helpers then insert a
' text box into each section header before the file is saved or exported to PDF. Spreadsheets get
' a footer stamp or custom properties, and PDFs get rotated translucent text drawn over every
' page.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Lanletia.GalveTor.[Shared].Libraries
Imports DevExpress.Pdf
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Public Class DevExpressTools
    Inherits Tools
    ''' <summary>
    ''' Stores the raw bytes and the name whose extension every conversion method later uses to
    ''' choose a format.
    ''' </summary>
    Public Sub New(File As Byte(), FileName As String)
        Me.File = File
        Me.FileName = FileName
    End Sub

    Private Function CreateRichEditDocumentServer(fileContents() As Byte, fileName As String) As RichEditDocumentServer
        ' Cross-platform chart support is turned on before each load, so documents that contain
        ' charts are loaded and rendered with it.
        DevExpress.XtraSpreadsheet.Services.OfficeChartsCrossPlatformExtensions.ActivateCrossPlatformCharts(DevExpress.Office.Services.OfficeCharts.Instance)
        Dim documentServer = New RichEditDocumentServer()
        ' The extension is lowercased because the format mapping compares it against lowercase
        ' literals.
        Dim ext As String = IO.Path.GetExtension(fileName).ToLower()
        documentServer.LoadDocument(New IO.MemoryStream(fileContents), GetWordDocumentFormat(ext))
        Return documentServer
    End Function

    Private Overloads Sub WordWithWaterMark(server As RichEditDocumentServer, FileName As String, WaterMark As String, Optional FontName As String = Nothing)

        For Each section As Section In server.Document.Sections
            ' The primary header is stamped, and so is the first-page header when the section has
            ' a distinct first page.
            For Each headerType In If(section.DifferentFirstPage, {HeaderFooterType.First, HeaderFooterType.Primary}, {HeaderFooterType.Primary})
                Dim subDoc As SubDocument = section.BeginUpdateHeader(headerType)
                ' A header that cannot be opened is skipped, so EndUpdateHeader is only called for
                ' a header that was actually opened.
                If subDoc IsNot Nothing Then
                    AddWatermark(server, subDoc, section, WaterMark, FontName)
                    section.EndUpdateHeader(subDoc)
                End If
            Next
        Next
    End Sub

    Private Sub AddWatermark(server As RichEditDocumentServer, SubDocument As SubDocument, Section As Section, WaterMark As String, Optional FontName As String = Nothing)
        Dim fontSizeMarca As Integer = 42
        ' The text box is inserted at the start of the header sub-document, so it is tied to the
        ' header and repeats on every page that uses that header.
        Dim txtbox As DevExpress.XtraRichEdit.API.Native.Shape = SubDocument.Shapes.InsertTextBox(SubDocument.Range.Start)
        txtbox.ShapeFormat.TextBox.Document.AppendText(WaterMark)

        Dim ch As CharacterProperties = txtbox.ShapeFormat.TextBox.Document.BeginUpdateCharacters(txtbox.ShapeFormat.TextBox.Document.Range)
        ' With no font name given, the text keeps its default font, and that font is what gets
        ' measured below.
        If Not String.IsNullOrEmpty(FontName) Then
            ch.FontName = FontName
        End If

        ch.FontSize = fontSizeMarca
        ch.ForeColor = Color.FromArgb(192, 192, 192)
        ch.Bold = True
        ch.Italic = False
        ' The font is built after the size and name are set, so the measurement matches the text
        ' as it is rendered, at 42 points.
        Dim font As New Font(ch.FontName, ch.FontSize.Value)
        txtbox.ShapeFormat.TextBox.Document.EndUpdateCharacters(ch)

        txtbox.RotationAngle = -45
        ' MeasureText returns pixels, which are converted to document units with the server's DPI
        ' so the box fits the text exactly.
        Dim sz = TextRenderer.MeasureText(WaterMark, font)
        txtbox.Size = New SizeF(DevExpress.Office.Utils.Units.PixelsToDocumentsF(sz.Width, server.DpiX), DevExpress.Office.Utils.Units.PixelsToDocumentsF(sz.Height, server.DpiY))
        txtbox.ShapeFormat.TextBox.HeightRule = TextBoxSizeRule.Exact
        ' Centres the box on the page by subtracting half its size from half the page size, using
        ' whole-number division. For example, a page width of 12240 and a box width of 4000 give
        ' 6120 - 2000 = 4120.
        txtbox.Offset = New PointF(CType(Section.Page.Width, Long) \ 2 - CType(txtbox.Size.Width, Long) \ 2, CType(Section.Page.Height, Long) \ 2 - CType(txtbox.Size.Height, Long) \ 2)

    End Sub

    ''' <summary>
    ''' Returns the PDF bytes, or Nothing when AllowWordToPDF rejects the file name. Any exception
    ''' is passed to BError.LogSystemError and then thrown again.
    ''' </summary>
    Public Overrides Function WordToPDF() As Byte()
        Try
            Dim doc As RichEditDocumentServer
            Dim ms As MemoryStream
            If AllowWordToPDF(FileName) Then
                doc = CreateRichEditDocumentServer(File, FileName)
                ' When the document has tracked revisions, all markup is shown so that the changes
                ' appear in the exported PDF.
                If doc.Document.Revisions.Any Then
                    doc.Options.Annotations.TrackChanges.DisplayForReviewMode = DisplayForReviewMode.AllMarkup
                End If
                For Each style As ParagraphStyle In doc.Document.ParagraphStyles
                    ' Matches paragraph styles whose lowercased name contains "toc". For each
                    ' match, a last tab stop beyond 1800 is pulled back to 1800.
                    If style.Name.ToLower.Contains("toc") Then
                        Dim tabs As TabInfoCollection = style.BeginUpdateTabs(False)
                        If tabs.Count > 0 Then
                            If tabs.LastOrDefault().Position > 1800 Then
                                tabs.LastOrDefault().Position = 1800
                            End If
                        End If
                        style.EndUpdateTabs(tabs)
                    End If
                Next
                ' Fields are recalculated after the style changes, so the exported PDF shows
                ' current field results.
                doc.Document.UpdateAllFields()
                Dim options As New PdfExportOptions()
                options.NeverEmbeddedFonts = ""
                ' Editable ranges in the document are exported as PDF form fields.
                options.ExportEditingFieldsToAcroForms = True
                ms = New MemoryStream()
                doc.ExportToPdf(ms, options)
                Return ms.ToArray()

            End If
        Catch ex As Exception
            BError.LogSystemError(ex)
            Throw ex

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike WordToPDF, a failure here is logged and the method returns Nothing instead of
    ''' throwing. The PDF is exported with default options.
    ''' </summary>
    Public Overrides Function WordToPDFWithWaterMark(WaterMark As String) As Byte()
        Try
            If AllowWordToPDF(FileName) Then

                Dim doc As RichEditDocumentServer = CreateRichEditDocumentServer(File, FileName)
                WordWithWaterMark(doc, FileName, WaterMark)
                Dim ms As MemoryStream = New MemoryStream()
                doc.ExportToPdf(ms)
                Return ms.ToArray()
            End If
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Stamps the text into the centred footer of the first worksheet only. The workbook is loaded
    ''' and saved in the same format.
    ''' </summary>
    Public Overrides Function ExcelWithWatermark(watermark As String) As Byte()
        Dim ext As DevExpress.Spreadsheet.DocumentFormat = DevExpress.Spreadsheet.DocumentFormat.OpenXml
        ' Falls back to OpenXml only when there is no file name. An unknown extension maps to
        ' Undefined.
        If Not String.IsNullOrEmpty(Me.FileName) Then
            ext = GetExcelDocumentFormat(IO.Path.GetExtension(Me.FileName).ToLower)
        End If
        Using workbook As Workbook = New Workbook()
            workbook.LoadDocument(Me.File, ext)
            Dim headFoot As WorksheetHeaderFooterOptions = workbook.Worksheets(0).HeaderFooterOptions
            ' Turning off the separate first-page and even-page footers makes this odd footer
            ' apply to every printed page.
            headFoot.DifferentFirst = False
            headFoot.DifferentOddEven = False
            Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
            ' The header/footer codes set the colour, size and bold font, and they must come
            ' before the text so that they apply to it.
            sb.Append(DevExpress.Spreadsheet.HeaderFooterCode.FontColor(System.Drawing.Color.Black))
            sb.Append(DevExpress.Spreadsheet.HeaderFooterCode.FontSize(10))
            sb.Append(DevExpress.Spreadsheet.HeaderFooterCode.Font("Gill Sans MT", DevExpress.Spreadsheet.SpreadsheetFontStyle.Bold))
            sb.Append(watermark)
            headFoot.OddFooter.Center = sb.ToString()

            Return workbook.SaveDocument(ext)
        End Using
    End Function

    ''' <summary>
    ''' Draws the text once per page in black at an alpha of 63 of 255, rotated -45 degrees about
    ''' the crop box centre and scaled to span three quarters of the crop box width.
    ''' </summary>
    Public Overrides Function PDFWithWatermark(watermark As String) As Byte()
        Dim buffer As Byte()
        Using documentProcessor As PdfDocumentProcessor = New PdfDocumentProcessor()
            Dim fontFamily = "Gill Sans MT"
            Dim fontSize = 10
            Dim sf = PdfStringFormat.GenericTypographic

            sf.Alignment = PdfStringAlignment.Center
            sf.LineAlignment = PdfStringAlignment.Center

            documentProcessor.LoadDocument(New System.IO.MemoryStream(Me.File))
            Using brush = New SolidBrush(Color.FromArgb(63, Color.Black))
                Using font = New Font(fontFamily, fontSize)
                    For Each page As PdfPage In documentProcessor.Document.Pages

                        Dim width As Double = page.CropBox.Width * 0.75

                        Using graphics As PdfGraphics = documentProcessor.CreateGraphics()
                            Dim sizeF = graphics.MeasureString(watermark, font)

                            ' For example, a 600-wide crop box gives a target width of 450. If the
                            ' text measures 90 wide, the scale is 5 and the drawing font size
                            ' becomes 50.
                            Dim scale As Single = CType(width / sizeF.Width, Single)

                            ' The transforms move to the page centre, rotate, and then shift back
                            ' by half the scaled text size, so the text rectangle is centred on
                            ' the page.
                            graphics.TranslateTransform(CSng(page.CropBox.Width * 0.5), CSng(page.CropBox.Height * 0.5))
                            graphics.RotateTransform(-45)
                            graphics.TranslateTransform(-sizeF.Width * scale * 0.5, -sizeF.Height * scale * 0.5)
                            Using font2 = New Font(fontFamily, fontSize * scale)
                                Dim rect As New RectangleF(0, 0, sizeF.Width * scale, sizeF.Height * scale)
                                graphics.DrawString(watermark, font2, brush, rect, sf)
                            End Using
                            ' Draws at 72 DPI in both directions, so drawing units line up with
                            ' the crop box measurements used above.
                            graphics.AddToPageForeground(page, 72, 72)
                        End Using
                    Next page
                End Using
            End Using
            Using ms = New System.IO.MemoryStream()
                documentProcessor.SaveDocument(ms)
                buffer = ms.ToArray()
            End Using
            Return buffer
        End Using
    End Function

    ''' <summary>
    ''' Returns the watermarked document in the same format as its extension, or the original bytes
    ''' unchanged when AllowWordToPDF rejects the name.
    ''' </summary>
    Public Overrides Function WordWithWaterMark(WaterMark As String, Optional fontName As String = Nothing) As Byte()
        Dim ext As String = IO.Path.GetExtension(Me.FileName).ToLower
        If Me.AllowWordToPDF(Me.FileName) Then
            Dim doc As RichEditDocumentServer = CreateRichEditDocumentServer(Me.File, Me.FileName)
            WordWithWaterMark(doc, Me.FileName, WaterMark, fontName)
            Dim ms As New IO.MemoryStream
            doc.SaveDocument(ms, GetWordDocumentFormat(ext))
            Return ms.ToArray
        Else
            Return Me.File
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when AllowExcelToPDF rejects the file name. The load format comes from the
    ''' stored extension, with no OpenXml fallback.
    ''' </summary>
    Public Overrides Function ExcelToPDF() As Byte()
        Dim ret As Byte() = Nothing
        If Me.AllowExcelToPDF(Me.FileName) Then
            Using wb As New Workbook
                wb.LoadDocument(Me.File, GetExcelDocumentFormat)
                Dim ms As New IO.MemoryStream
                wb.ExportToPdf(ms)
                ret = ms.ToArray()
            End Using
        End If
        Return ret

    End Function

    ''' <summary>
    ''' Lowercases the stored file name's extension invariantly and maps it with the shared
    ''' overload.
    ''' </summary>
    Private Function GetExcelDocumentFormat(Optional openXmlAsFallback As Boolean = False) As DevExpress.Spreadsheet.DocumentFormat
        Dim ext As String = IO.Path.GetExtension(Me.FileName).ToLowerInvariant()
        Return GetExcelDocumentFormat(ext, openXmlAsFallback)
    End Function

    ''' <summary>
    ''' Matching is on exact lowercase extensions that include the dot. Anything else gives OpenXml
    ''' when openXmlAsFallback is set, and Undefined otherwise.
    ''' </summary>
    Public Shared Function GetExcelDocumentFormat(extensao As String, Optional openXmlAsFallback As Boolean = False) As DevExpress.Spreadsheet.DocumentFormat
        Select Case extensao
            Case ".xls"
                Return DevExpress.Spreadsheet.DocumentFormat.Xls
            Case ".xlsm"
                Return DevExpress.Spreadsheet.DocumentFormat.Xlsm
            Case ".xlsx"
                Return DevExpress.Spreadsheet.DocumentFormat.Xlsx
            Case ".xlt"
                Return DevExpress.Spreadsheet.DocumentFormat.Xlt
            Case ".xltm"
                Return DevExpress.Spreadsheet.DocumentFormat.Xltm
            Case ".xltx"
                Return DevExpress.Spreadsheet.DocumentFormat.Xltx
            Case Else
                If openXmlAsFallback Then
                    Return DevExpress.Spreadsheet.DocumentFormat.OpenXml
                Else
                    Return DevExpress.Spreadsheet.DocumentFormat.Undefined
                End If
        End Select
    End Function

    ''' <summary>
    ''' ".docx" maps to OpenXml. Extensions that are not listed, ".dotm" among them, give OpenXml
    ''' only when openXmlAsFallback is set, and Undefined otherwise.
    ''' </summary>
    Public Shared Function GetWordDocumentFormat(extensao As String, Optional openXmlAsFallback As Boolean = False) As DevExpress.XtraRichEdit.DocumentFormat
        Select Case extensao
            Case ".doc"
                Return DevExpress.XtraRichEdit.DocumentFormat.Doc
            Case ".docm"
                Return DevExpress.XtraRichEdit.DocumentFormat.Docm
            Case ".docx"
                Return DevExpress.XtraRichEdit.DocumentFormat.OpenXml
            Case ".dot"
                Return DevExpress.XtraRichEdit.DocumentFormat.Dot
            Case ".dotx"
                Return DevExpress.XtraRichEdit.DocumentFormat.Dotx
            Case Else
                If openXmlAsFallback Then
                    Return DevExpress.XtraRichEdit.DocumentFormat.OpenXml
                Else
                    Return DevExpress.XtraRichEdit.DocumentFormat.Undefined
                End If
        End Select
    End Function
    ''' <summary>
    ''' Unlike the shared overload, this version also recognises ".dotm" and treats every unlisted
    ''' extension, ".docx" included, as OpenXml.
    ''' </summary>
    Private Function GetWordDocumentFormat(extension As String) As DevExpress.XtraRichEdit.DocumentFormat
        Select Case extension
            Case ".doc"
                Return DevExpress.XtraRichEdit.DocumentFormat.Doc
            Case ".dot"
                Return DevExpress.XtraRichEdit.DocumentFormat.Dot
            Case ".docm"
                Return DevExpress.XtraRichEdit.DocumentFormat.Docm
            Case ".dotx"
                Return DevExpress.XtraRichEdit.DocumentFormat.Dotx
            Case ".dotm"
                Return DevExpress.XtraRichEdit.DocumentFormat.Dotm
            Case Else
                Return DevExpress.XtraRichEdit.DocumentFormat.OpenXml
        End Select
    End Function
    ''' <summary>
    ''' Writes every property and saves the document in the format of its extension. A name that
    ''' already exists is removed first, so when names repeat in the list, the last value wins.
    ''' </summary>
    Public Overrides Function SetWordCustomProperties(propriedades As List(Of CustomProperty)) As Byte()
        Dim doc As RichEditDocumentServer = CreateRichEditDocumentServer(Me.File, Me.FileName)
        Dim ext As String = IO.Path.GetExtension(Me.FileName).ToLower()
        Dim memoryStream As New MemoryStream()
        Dim document As DevExpress.XtraRichEdit.API.Native.Document = doc.Document
        ' BeginUpdate and EndUpdate batch all property changes into one update before the fields
        ' are recalculated.
        document.BeginUpdate()
        propriedades.ForEach(
            Sub(prop)
                If (document.CustomProperties.Names.Any(Function(n) n = prop.PropertyName)) Then
                    document.CustomProperties.Remove(prop.PropertyName)
                End If
                document.CustomProperties.Add(prop.PropertyName, BUtils.ACStr(prop.PropertyValue))
            End Sub
        )
        document.EndUpdate()
        ' Fields are recalculated after the properties change, so they show the new values before
        ' saving.
        document.UpdateAllFields()
        document.SaveDocument(memoryStream, GetWordDocumentFormat(ext))


        Return memoryStream.ToArray

    End Function

    ''' <summary>
    ''' Assigning through the Custom indexer sets each named property. Load and save both fall back
    ''' to OpenXml for unknown extensions.
    ''' </summary>
    Public Overrides Function SetExcelCustomProperties(propriedades As List(Of CustomProperty)) As Byte()
        Using workbook As Workbook = New Workbook()
            workbook.LoadDocument(Me.File, GetExcelDocumentFormat(True))
            propriedades.ForEach(
                Sub(prop)
                    workbook.DocumentProperties.Custom(prop.PropertyName) = BUtils.ACStr(prop.PropertyValue)
                End Sub
            )
            Return workbook.SaveDocument(GetExcelDocumentFormat(True))
        End Using
    End Function
    ''' <summary>
    ''' Returns the plain text that the rich-edit server produces from the HTML. Null or empty input
    ''' is returned unchanged.
    ''' </summary>
    Public Shared Function HtmlParaTextoSimples(textoHtml As String) As String
        If Not String.IsNullOrEmpty(textoHtml) Then
            Using server As New DevExpress.XtraRichEdit.RichEditDocumentServer()
                server.HtmlText = textoHtml
                Return server.Text
            End Using
        Else
            Return textoHtml
        End If
    End Function

End Class
