' Converts and stamps Office documents held as byte arrays, by two routes: NetOffice automation of
' Word and Excel for PDF export, field refresh and legacy-format watermarks, and the OpenXML SDK
' for editing packages in memory. Each automation method follows the same cycle. It writes the
' bytes to a randomly named temp file that keeps the lowercased original extension, opens it in a
' fresh application instance, does its work, reads the result back, deletes the temp files, and
' quits the application in Finally. The constructor's bytes and file name are the shared state,
' and the property setters replace Me.File as they go. Most failures are recorded in BError and
' answered with Nothing or with the input unchanged.
Imports Lanletia.GalveTor.Shared.Libraries
Imports ExcelApi = NetOffice.ExcelApi
Imports OfficeApi = NetOffice.OfficeApi
Imports WordApi = NetOffice.WordApi

''' <summary>
''' Implements the Tools operations on one file given as bytes plus its name; every public operation
''' reads Me.File and Me.FileName rather than taking the document as an argument.
''' </summary>
Public Class InteropTools
    Inherits Tools


    ''' <summary>
    ''' The name is kept only for its format: the extension checks and the Allow gates look at it,
    ''' and the temp copies reuse its extension.
    ''' </summary>
    Sub New(Doc As Byte(), FileName As String)
        Me.File = Doc
        Me.FileName = FileName
    End Sub

    ''' <summary>
    ''' returns input value
    ''' </summary>
    ''' <param name="Watermark">Text to insert</param>
    ''' <returns>Byte array containing the document file</returns>
    ''' <remarks></remarks>
    Public Overrides Function ExcelWithWatermark(Watermark As String) As Byte()
        ' The watermark text is ignored and the stored bytes are returned unchanged.
        Return Me.File
    End Function
    ''' <summary>
    ''' returns the input value
    ''' </summary>
    ''' <param name="Watermark">Text to insert</param>
    ''' <returns>Byte array containing the document file</returns>
    Public Overrides Function PDFWithWatermark(Watermark As String) As Byte()
        ' As with the Excel variant, the watermark text is not used and Me.File is returned as is.
        Return Me.File
    End Function

    ''' <summary>
    ''' Shared by WordToPDF: round-trips the bytes through a temp file and a private Word instance,
    ''' and returns the PDF bytes, or Nothing when AllowWordToPDF rejects the name.
    ''' </summary>
    Private Function ExportToPDF(File As Byte(), Filename As String) As Byte()
        Dim wordApplication As WordApi.Application = Nothing

        Try
            ' A rejected name starts no Word instance; control skips to Return Nothing at the end.
            If AllowWordToPDF(Filename) Then
                wordApplication = New WordApi.Application()
                ' Turns off Word's alert prompts so an automated instance does not stop on a
                ' message box waiting for a user.
                wordApplication.DisplayAlerts = WordApi.Enums.WdAlertLevel.wdAlertsNone

                'New filename with proper format
                Dim wordFilename As String = IO.Path.ChangeExtension(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName()), IO.Path.GetExtension(Filename).ToLower())
                ' The temp copy keeps the original extension in lower case so Word opens it in the
                ' right format, e.g. a name ending in .DOC is written to a random temp name ending
                ' in .doc.
                IO.File.WriteAllBytes(wordFilename, File)

                ' Opening without the repair dialog means damaged input raises an error here
                ' instead of showing a prompt.
                Dim word As WordApi.Document = wordApplication.Documents.OpenNoRepairDialog(wordFilename)

                Dim pdfFilename = IO.Path.ChangeExtension(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName()), "pdf")
                word.SaveAs(pdfFilename, WordApi.Enums.WdSaveFormat.wdFormatPDF)
                ' The PDF is read before the document is closed; Close(False) then drops any
                ' changes to the source copy without saving.
                Dim result() As Byte = IO.File.ReadAllBytes(pdfFilename)
                word.Close(False)

                ' Both temp files are removed, so nothing from a successful call stays in the temp
                ' folder.
                IO.File.Delete(wordFilename)
                IO.File.Delete(pdfFilename)

                Return result
            End If
        Catch ex As Exception
            ' Unlike the other methods here, this one logs the error and passes it on to the
            ' caller; the Finally block still quits Word before the exception leaves the method.
            BError.LogSystemError(ex)
            Throw ex
        Finally
            If wordApplication IsNot Nothing Then
                ' Quit ends the Word process and Dispose releases the NetOffice proxy, both on
                ' success and on failure.
                wordApplication.Quit()
                wordApplication.Dispose()
            End If
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Plain conversion with no watermark; exceptions from ExportToPDF reach the caller.
    ''' </summary>
    Public Overrides Function WordToPDF() As Byte()
        Return ExportToPDF(Me.File, Me.FileName)
    End Function

    Public Overrides Function WordToPDFWithWaterMark(WaterMark As String) As Byte()
        ' Passing two arguments binds to the private overload, with font size 20 and the default
        ' Arial font; a single argument would bind back to this method.
        Return Me.WordToPDFWithWaterMark(WaterMark, 20)

    End Function

    ''' <summary>
    ''' Converts a word file to PDF and adds a watermark
    ''' </summary>
    ''' <param name="WaterMark">text to insert</param>
    ''' <returns></returns>
    ' ------------------------------------------------------------------------------------
    Private Overloads Function WordToPDFWithWaterMark(WaterMark As String, Size As Integer, Optional FontName As String = "Arial") As Byte()
        ' ------------------------------------------------------------------------------------
        Dim myErr As New BError
        ' Declared outside the Try so that Finally can quit an instance even when the failure
        ' comes after it was started.
        Dim Word As WordApi.Application = Nothing

        Try

            ' Names whose extension is not in WordExtensions skip all work and get Nothing.
            If WordExtensions.Contains(System.IO.Path.GetExtension(Me.FileName).ToLower) Then

                Word = New WordApi.Application()
                Word.DisplayAlerts = WordApi.Enums.WdAlertLevel.wdAlertsNone
                Dim filename As String = System.IO.Path.ChangeExtension(System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName()), System.IO.Path.GetExtension(Me.FileName).ToLower())
                System.IO.File.WriteAllBytes(filename, Me.File)

                Dim doc As WordApi.Document = Word.Documents.OpenNoRepairDialog(filename)
                ' One text-effect shape goes into each section's primary header, so it repeats on
                ' every page that uses that header; pages that use a first-page or even-page
                ' header get no stamp.
                For Each sect As WordApi.Section In doc.Sections
                    ' Arguments to AddTextEffect are the preset style, the text, the font, the
                    ' size in points, bold on, italic off, and a left/top of 0 that the position
                    ' settings below replace.
                    Dim shape As WordApi.Shape = sect.Headers(WordApi.Enums.WdHeaderFooterIndex.wdHeaderFooterPrimary) _
                        .Shapes.AddTextEffect(OfficeApi.Enums.MsoPresetTextEffect.msoTextEffect1, WaterMark, FontName, Size, OfficeApi.Enums.MsoTriState.msoCTrue, OfficeApi.Enums.MsoTriState.msoFalse, 0, 0)
                    shape.Fill.Visible = OfficeApi.Enums.MsoTriState.msoTrue
                    shape.Line.Visible = OfficeApi.Enums.MsoTriState.msoFalse
                    ' A solid fill with no outline gives flat lettering in the colour set on the
                    ' next line.
                    shape.Fill.Solid()
                    shape.Fill.ForeColor.RGB = 13421772
                    ' Left and Top below are measured against the page margins rather than the
                    ' page edge.
                    shape.RelativeHorizontalPosition = WordApi.Enums.WdRelativeHorizontalPosition.wdRelativeHorizontalPositionMargin
                    shape.RelativeVerticalPosition = WordApi.Enums.WdRelativeVerticalPosition.wdRelativeVerticalPositionMargin
                    ' A negative rotation turns the text 45 degrees counterclockwise, so it runs
                    ' diagonally upward across the page.
                    shape.Rotation = -45
                    shape.Left = -999995
                    shape.Top = -999995
                Next

                'New filename with proper format
                Dim pdfFilename = System.IO.Path.ChangeExtension(System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName()), "pdf")
                ' Only the PDF is saved; the temp copy with the added shapes is closed without
                ' saving and then deleted.
                doc.SaveAs(pdfFilename, WordApi.Enums.WdSaveFormat.wdFormatPDF)

                Dim result() As Byte = System.IO.File.ReadAllBytes(pdfFilename)
                doc.Close(False)

                System.IO.File.Delete(filename)
                System.IO.File.Delete(pdfFilename)
                Return result

            End If
        Catch ex As Exception
            ' The error is recorded in myErr and the method falls through to Return Nothing.
            myErr.SetError(ex)
        Finally
            If Word IsNot Nothing Then
                Word.Quit()
            End If
        End Try
        Return Nothing
    End Function
    ' ------------------------------------------------------------------------------------
    Private Function Word2003WithWaterMark(WaterMark As String, fontName As String, fontSize As Integer) As Byte()
        ' ------------------------------------------------------------------------------------
        Dim myErr As New BError
        ' Unlike the overload above, this path returns the edited document in its own format
        ' rather than a PDF.
        Dim Word As WordApi.Application = Nothing

        ' WordWithWaterMark passes Nothing when no font is given, and this turns it into Arial
        ' before it reaches AddTextEffect.
        If String.IsNullOrEmpty(fontName) Then
            fontName = "Arial"
        End If

        Try
            ' Same extension gate as the PDF path; any other name gives Nothing.
            If WordExtensions.Contains(System.IO.Path.GetExtension(Me.FileName).ToLower) Then

                Word = New WordApi.Application()
                Word.DisplayAlerts = WordApi.Enums.WdAlertLevel.wdAlertsNone

                Dim filename As String = System.IO.Path.ChangeExtension(System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName()), System.IO.Path.GetExtension(Me.FileName).ToLower())
                System.IO.File.WriteAllBytes(filename, Me.File)
                Dim doc As WordApi.Document = Word.Documents.OpenNoRepairDialog(filename)

                For Each sect As WordApi.Section In doc.Sections
                    Dim shape As WordApi.Shape = sect.Headers(WordApi.Enums.WdHeaderFooterIndex.wdHeaderFooterPrimary) _
                        .Shapes.AddTextEffect(OfficeApi.Enums.MsoPresetTextEffect.msoTextEffect1, WaterMark, fontName, fontSize, OfficeApi.Enums.MsoTriState.msoCTrue, OfficeApi.Enums.MsoTriState.msoFalse, 0, 0)
                    ' AutoSize lets the shape's frame grow to fit the text at the requested size.
                    shape.TextFrame.AutoSize = True
                    shape.Fill.Visible = OfficeApi.Enums.MsoTriState.msoTrue
                    shape.Line.Visible = OfficeApi.Enums.MsoTriState.msoFalse
                    shape.Fill.Solid()
                    shape.Fill.ForeColor.RGB = 13421772
                    shape.RelativeHorizontalPosition = WordApi.Enums.WdRelativeHorizontalPosition.wdRelativeHorizontalPositionMargin
                    shape.RelativeVerticalPosition = WordApi.Enums.WdRelativeVerticalPosition.wdRelativeVerticalPositionMargin
                    shape.Rotation = -45
                    shape.Left = -999995
                    shape.Top = -999995
                Next

                ' Saves in place in the original format, so a .doc input comes back as a .doc with
                ' the watermark shapes in its headers.
                doc.Save()
                doc.Close(False)

                ' The bytes are read after Close so that Word has released the file.
                Dim result() As Byte = System.IO.File.ReadAllBytes(filename)
                System.IO.File.Delete(filename)

                Return result
            End If
        Catch ex As Exception
            ' Any failure is recorded and the method returns Nothing, not the original bytes.
            myErr.SetError(ex)
        Finally
            If Word IsNot Nothing Then
                Word.Quit()
                Word.Dispose()
            End If
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills a new header part with a minimal valid header holding one empty paragraph styled
    ''' Header; Word2007WithWaterMark later appends the watermark run to that paragraph.
    ''' </summary>
    Private Sub GenerateHeaderPartContent(part As DocumentFormat.OpenXml.Packaging.HeaderPart)
        ' Marking w14 and wp14 as ignorable lets readers that do not know those namespaces skip
        ' them under markup-compatibility rules.
        Dim header As DocumentFormat.OpenXml.Wordprocessing.Header = New DocumentFormat.OpenXml.Wordprocessing.Header() With {
            .MCAttributes = New DocumentFormat.OpenXml.MarkupCompatibilityAttributes With {
                .Ignorable = "w14 wp14"
                }
            }
        ' Declares the usual WordprocessingML prefixes on the root element so that content added
        ' later in those namespaces does not need its own declarations.
        header.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas")
        header.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        header.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office")
        header.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        header.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math")
        header.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml")
        header.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing")
        header.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
        header.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word")
        header.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        header.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        header.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup")
        header.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk")
        header.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml")
        header.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape")
        Dim paragraph1 As DocumentFormat.OpenXml.Wordprocessing.Paragraph = New DocumentFormat.OpenXml.Wordprocessing.Paragraph() With {
            .RsidParagraphAddition = "00164C17",
            .RsidRunAdditionDefault = "00164C17"
            }
        Dim paragraphProperties2 As DocumentFormat.OpenXml.Wordprocessing.ParagraphProperties = New DocumentFormat.OpenXml.Wordprocessing.ParagraphProperties()
        Dim paragraphStyleId1 As DocumentFormat.OpenXml.Wordprocessing.ParagraphStyleId = New DocumentFormat.OpenXml.Wordprocessing.ParagraphStyleId() With {
            .Val = "Header"
            }
        paragraphProperties2.Append(paragraphStyleId1)
        Dim run1 As DocumentFormat.OpenXml.Wordprocessing.Run = New DocumentFormat.OpenXml.Wordprocessing.Run()
        Dim text1 As DocumentFormat.OpenXml.Wordprocessing.Text = New DocumentFormat.OpenXml.Wordprocessing.Text()
        ' An empty text run keeps the paragraph non-empty while showing nothing.
        text1.Text = ""
        run1.Append(text1)
        paragraph1.Append(paragraphProperties2)
        paragraph1.Append(run1)
        header.Append(paragraph1)
        ' Assigning the root element attaches it to the part; it is written out when the package
        ' is saved.
        part.Header = header
    End Sub
    ''' <summary>
    ''' Footer counterpart of GenerateHeaderPartContent: the same namespaces and one empty
    ''' paragraph, styled Footer.
    ''' </summary>
    Private Sub GenerateFooterPartContent(part As DocumentFormat.OpenXml.Packaging.FooterPart)
        Dim footer As DocumentFormat.OpenXml.Wordprocessing.Footer = New DocumentFormat.OpenXml.Wordprocessing.Footer() With {
            .MCAttributes = New DocumentFormat.OpenXml.MarkupCompatibilityAttributes With {
                .Ignorable = "w14 wp14"
                }
            }
        footer.AddNamespaceDeclaration("wpc", "http://schemas.microsoft.com/office/word/2010/wordprocessingCanvas")
        footer.AddNamespaceDeclaration("mc", "http://schemas.openxmlformats.org/markup-compatibility/2006")
        footer.AddNamespaceDeclaration("o", "urn:schemas-microsoft-com:office:office")
        footer.AddNamespaceDeclaration("r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships")
        footer.AddNamespaceDeclaration("m", "http://schemas.openxmlformats.org/officeDocument/2006/math")
        footer.AddNamespaceDeclaration("v", "urn:schemas-microsoft-com:vml")
        footer.AddNamespaceDeclaration("wp14", "http://schemas.microsoft.com/office/word/2010/wordprocessingDrawing")
        footer.AddNamespaceDeclaration("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
        footer.AddNamespaceDeclaration("w10", "urn:schemas-microsoft-com:office:word")
        footer.AddNamespaceDeclaration("w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main")
        footer.AddNamespaceDeclaration("w14", "http://schemas.microsoft.com/office/word/2010/wordml")
        footer.AddNamespaceDeclaration("wpg", "http://schemas.microsoft.com/office/word/2010/wordprocessingGroup")
        footer.AddNamespaceDeclaration("wpi", "http://schemas.microsoft.com/office/word/2010/wordprocessingInk")
        footer.AddNamespaceDeclaration("wne", "http://schemas.microsoft.com/office/word/2006/wordml")
        footer.AddNamespaceDeclaration("wps", "http://schemas.microsoft.com/office/word/2010/wordprocessingShape")
        Dim paragraph1 As DocumentFormat.OpenXml.Wordprocessing.Paragraph = New DocumentFormat.OpenXml.Wordprocessing.Paragraph() With {
            .RsidParagraphAddition = "00164C17",
            .RsidRunAdditionDefault = "00164C17"
            }
        Dim paragraphProperties2 As DocumentFormat.OpenXml.Wordprocessing.ParagraphProperties = New DocumentFormat.OpenXml.Wordprocessing.ParagraphProperties()
        Dim paragraphStyleId1 As DocumentFormat.OpenXml.Wordprocessing.ParagraphStyleId = New DocumentFormat.OpenXml.Wordprocessing.ParagraphStyleId() With {
            .Val = "Footer"
            }
        paragraphProperties2.Append(paragraphStyleId1)
        Dim run1 As DocumentFormat.OpenXml.Wordprocessing.Run = New DocumentFormat.OpenXml.Wordprocessing.Run()
        Dim text1 As DocumentFormat.OpenXml.Wordprocessing.Text = New DocumentFormat.OpenXml.Wordprocessing.Text()
        text1.Text = ""
        run1.Append(text1)
        paragraph1.Append(paragraphProperties2)
        paragraph1.Append(run1)
        footer.Append(paragraph1)
        ' Attaches the footer root to its part, just as the header version does.
        part.Footer = footer
    End Sub

    ''' <summary>
    ''' Watermarks an OpenXML word document in memory in two passes over the same stream. The first
    ''' pass gives a header-less document empty header and footer parts. The second appends a VML
    ''' watermark run to every header part. The edited bytes are returned, or Me.File unchanged if
    ''' anything fails.
    ''' </summary>
    Private Function Word2007WithWaterMark(WaterMark As String, fontName As String, fontSize As Integer) As Byte()
        Dim myErr As New BError

        Try
            ' The input is copied so the package can be opened writable without touching Me.File.
            Dim uploadedFileStream As New IO.MemoryStream
            uploadedFileStream.Write(Me.File, 0, Me.File.Length)
            ' Rewinding to 0 makes Open read the package from its start rather than from the end
            ' of the written data.
            uploadedFileStream.Position = 0

            Using ds As DocumentFormat.OpenXml.Packaging.WordprocessingDocument =
                    DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(uploadedFileStream, True)
                ' Documents that already have any header part skip this block; the watermark then
                ' goes into their existing headers.
                If ds.MainDocumentPart.HeaderParts.Count = 0 Then
                    ' Two pairs are created: the first pair becomes the first-page header and
                    ' footer and the second pair the default ones, so both page kinds carry a
                    ' header for the watermark.
                    Dim headerPart As DocumentFormat.OpenXml.Packaging.HeaderPart = ds.MainDocumentPart.AddNewPart(Of DocumentFormat.OpenXml.Packaging.HeaderPart)()
                    Dim footerPart As DocumentFormat.OpenXml.Packaging.FooterPart = ds.MainDocumentPart.AddNewPart(Of DocumentFormat.OpenXml.Packaging.FooterPart)()

                    ' The relationship ids link each new part to the section references built
                    ' below.
                    Dim relationshipId1 As String = ds.MainDocumentPart.GetIdOfPart(headerPart)
                    Dim relationshipId2 As String = ds.MainDocumentPart.GetIdOfPart(footerPart)
                    Dim headerPartChild As DocumentFormat.OpenXml.Packaging.HeaderPart = ds.MainDocumentPart.AddNewPart(Of DocumentFormat.OpenXml.Packaging.HeaderPart)()
                    Dim footerPartChild As DocumentFormat.OpenXml.Packaging.FooterPart = ds.MainDocumentPart.AddNewPart(Of DocumentFormat.OpenXml.Packaging.FooterPart)()

                    Dim relationshipId3 = ds.MainDocumentPart.GetIdOfPart(headerPartChild)
                    Dim relationshipId4 = ds.MainDocumentPart.GetIdOfPart(footerPartChild)
                    ' Each new part gets its own header or footer element; without a root element
                    ' the part would be empty.
                    GenerateHeaderPartContent(headerPart)
                    GenerateFooterPartContent(footerPart)
                    GenerateHeaderPartContent(headerPartChild)
                    GenerateFooterPartContent(footerPartChild)

                    ' Elements returns only direct children of Body, so this finds the body-level
                    ' section properties and not those nested in paragraph properties.
                    Dim sectionProperties = ds.MainDocumentPart.Document.Body.Elements(Of DocumentFormat.OpenXml.Wordprocessing.SectionProperties)()
                    For Each sectionProp As DocumentFormat.OpenXml.Wordprocessing.SectionProperties In sectionProperties
                        '====================== Modificação para eliminar Headers
                        sectionProp.RemoveAllChildren(Of DocumentFormat.OpenXml.Wordprocessing.HeaderReference)()
                        ' Old references and TitlePage are cleared so that each section keeps only
                        ' the four references added next.
                        sectionProp.RemoveAllChildren(Of DocumentFormat.OpenXml.Wordprocessing.FooterReference)()
                        sectionProp.RemoveAllChildren(Of DocumentFormat.OpenXml.Wordprocessing.TitlePage)()

                        ' Each PrependChild puts its element at the front, so after these four
                        ' calls the order is Default footer, Default header, First footer, First
                        ' header.
                        sectionProp.PrependChild(Of DocumentFormat.OpenXml.Wordprocessing.HeaderReference)(New DocumentFormat.OpenXml.Wordprocessing.HeaderReference() With {.Id = New DocumentFormat.OpenXml.StringValue(relationshipId1), .Type = DocumentFormat.OpenXml.Wordprocessing.HeaderFooterValues.First})
                        sectionProp.PrependChild(Of DocumentFormat.OpenXml.Wordprocessing.FooterReference)(New DocumentFormat.OpenXml.Wordprocessing.FooterReference() With {.Id = New DocumentFormat.OpenXml.StringValue(relationshipId2), .Type = DocumentFormat.OpenXml.Wordprocessing.HeaderFooterValues.First})

                        sectionProp.PrependChild(Of DocumentFormat.OpenXml.Wordprocessing.HeaderReference)(New DocumentFormat.OpenXml.Wordprocessing.HeaderReference() With {.Id = New DocumentFormat.OpenXml.StringValue(relationshipId3), .Type = DocumentFormat.OpenXml.Wordprocessing.HeaderFooterValues.Default})
                        sectionProp.PrependChild(Of DocumentFormat.OpenXml.Wordprocessing.FooterReference)(New DocumentFormat.OpenXml.Wordprocessing.FooterReference() With {.Id = New DocumentFormat.OpenXml.StringValue(relationshipId4), .Type = DocumentFormat.OpenXml.Wordprocessing.HeaderFooterValues.Default})

                        ' TitlePage makes the First references apply to page one. Without it,
                        ' only the Default pair is used. AddChild puts it where the schema
                        ' orders it, after the page settings.
                        sectionProp.AddChild(New DocumentFormat.OpenXml.Wordprocessing.TitlePage())
                        '=======================
                    Next


                End If


            End Using

            ' Reopens the stream that the first Using saved on dispose, so any header parts added
            ' there are present now.
            Using ds As DocumentFormat.OpenXml.Packaging.WordprocessingDocument =
                    DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(uploadedFileStream, True)
                ' HeaderParts may be empty here when the document had no headers and no parts were
                ' added, and then the loop simply does not run.
                If ds.MainDocumentPart.HeaderParts IsNot Nothing Then

                    For Each headerPartItem In ds.MainDocumentPart.HeaderParts

                        ' A new run is built for each header because one OpenXML element can
                        ' belong to only one parent.
                        Dim run As DocumentFormat.OpenXml.Wordprocessing.Run = CreateWatermarkRun(WaterMark, fontName, fontSize)
                        ' Only the header's direct children are searched, so a paragraph inside a
                        ' table is not chosen; the last paragraph found takes the run.
                        Dim p As DocumentFormat.OpenXml.Wordprocessing.Paragraph = headerPartItem.Header.LastOrDefault(Function(c) TypeOf (c) Is DocumentFormat.OpenXml.Wordprocessing.Paragraph)
                        Dim IsAppendElem As Boolean = p Is Nothing

                        ' A header with no top-level paragraph gets a new one, which is attached
                        ' after the run is added.
                        If p Is Nothing Then
                            p = New DocumentFormat.OpenXml.Wordprocessing.Paragraph
                        End If

                        p.Append(run)

                        If IsAppendElem Then
                            headerPartItem.Header.Append(p)
                        End If

                    Next
                End If
            End Using

            ' ToArray runs after both Using blocks, so the stream holds the fully saved package.
            Word2007WithWaterMark = uploadedFileStream.ToArray()

        Catch ex As Exception
            myErr.SetError(ex)
            ' On any error the caller gets the original bytes, not Nothing.
            Word2007WithWaterMark = Me.File
        End Try

    End Function


    ''' <summary>
    ''' Builds a run containing a VML picture: a text-path shape type plus a shape that uses it to
    ''' draw the watermark text, centred on the margins and turned diagonally.
    ''' </summary>
    Private Function CreateWatermarkRun(waterMarkText As String, fontName As String, fontSize As Integer) As DocumentFormat.OpenXml.Wordprocessing.Run
        Dim run1 As DocumentFormat.OpenXml.Wordprocessing.Run = New DocumentFormat.OpenXml.Wordprocessing.Run
        Dim runProperties1 As DocumentFormat.OpenXml.Wordprocessing.RunProperties = New DocumentFormat.OpenXml.Wordprocessing.RunProperties()
        Dim noProof1 As DocumentFormat.OpenXml.Wordprocessing.NoProof = New DocumentFormat.OpenXml.Wordprocessing.NoProof()

        Try

            ' NoProof keeps proofing marks off the watermark text.
            runProperties1.Append(noProof1)

            Dim picture1 As DocumentFormat.OpenXml.Wordprocessing.Picture = New DocumentFormat.OpenXml.Wordprocessing.Picture()

            ' The shape type defines the geometry; the shape further down refers to it through its
            ' Type, which is a hash sign followed by this Id.
            Dim shapetype1 As DocumentFormat.OpenXml.Vml.Shapetype = New DocumentFormat.OpenXml.Vml.Shapetype() With {
                .Id = "_x0000_t136",
                .CoordinateSize = "21600,21600",
                .OptionalNumber = 136,
                .Adjustment = "10800",
                .EdgePath = "m@7,l@8,m@5,21600l@6,21600e"
                }

            ' In the edge path and the connection points, @n refers to the nth formula below,
            ' counted from zero, so these fourteen are appended in a fixed order.
            Dim formulas2 As DocumentFormat.OpenXml.Vml.Formulas = New DocumentFormat.OpenXml.Vml.Formulas()
            Dim formula1 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "sum #0 0 10800"
                }
            Dim formula2 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "prod #0 2 1"
                }
            Dim formula3 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "sum 21600 0 @1"
                }
            Dim formula4 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "sum 0 0 @2"
                }
            Dim formula5 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "sum 21600 0 @3"
                }
            Dim formula6 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "if @0 @3 0"
                }
            Dim formula7 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "if @0 21600 @1"
                }
            Dim formula8 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "if @0 0 @2"
                }
            Dim formula9 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "if @0 @4 21600"
                }
            Dim formula10 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "mid @5 @6"
                }
            Dim formula11 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "mid @8 @5"
                }
            Dim formula12 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "mid @7 @8"
                }
            Dim formula13 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "mid @6 @7"
                }
            Dim formula14 As DocumentFormat.OpenXml.Vml.Formula = New DocumentFormat.OpenXml.Vml.Formula() With {
                .Equation = "sum @6 0 @5"
                }

            formulas2.Append(formula1)
            formulas2.Append(formula2)
            formulas2.Append(formula3)
            formulas2.Append(formula4)
            formulas2.Append(formula5)
            formulas2.Append(formula6)
            formulas2.Append(formula7)
            formulas2.Append(formula8)
            formulas2.Append(formula9)
            formulas2.Append(formula10)
            formulas2.Append(formula11)
            formulas2.Append(formula12)
            formulas2.Append(formula13)
            formulas2.Append(formula14)
            ' AllowTextPath lets text follow this path, and the connection points and angles are
            ' given for the four sides.
            Dim path1 As DocumentFormat.OpenXml.Vml.Path = New DocumentFormat.OpenXml.Vml.Path() With {
                .AllowTextPath = True,
                .ConnectionPointType = DocumentFormat.OpenXml.Vml.Office.ConnectValues.Custom,
                .ConnectionPoints = "@9,0;@10,10800;@11,21600;@12,10800",
                .ConnectAngles = "270,180,90,0"
                }

            ' FitShape stretches the text to fill the shape's box.
            Dim textPath1 As DocumentFormat.OpenXml.Vml.TextPath = New DocumentFormat.OpenXml.Vml.TextPath() With {
                .[On] = True,
                .FitShape = True
                }

            Dim shapeHandles1 As DocumentFormat.OpenXml.Vml.ShapeHandles = New DocumentFormat.OpenXml.Vml.ShapeHandles()

            ' The handle moves adjustment value #0 along the bottom edge within the given range.
            Dim shapeHandle1 As DocumentFormat.OpenXml.Vml.ShapeHandle = New DocumentFormat.OpenXml.Vml.ShapeHandle() With {
                .Position = "#0,bottomRight",
                .XRange = "6629,14971"
                }

            shapeHandles1.Append(shapeHandle1)

            ' The lock keeps the text and shape type from being changed when edited.
            Dim lock1 As DocumentFormat.OpenXml.Vml.Office.Lock = New DocumentFormat.OpenXml.Vml.Office.Lock() With {
                .Extension = DocumentFormat.OpenXml.Vml.ExtensionHandlingBehaviorValues.Edit,
                .TextLock = True,
                .ShapeType = True
                }

            shapetype1.Append(formulas2)
            shapetype1.Append(path1)
            shapetype1.Append(textPath1)
            shapetype1.Append(shapeHandles1)
            shapetype1.Append(lock1)

            ' The style places the shape absolutely, centred on the margins and rotated 315
            ' degrees; the negative z-index puts it behind the body text.
            Dim shape1 As DocumentFormat.OpenXml.Vml.Shape = New DocumentFormat.OpenXml.Vml.Shape() With {
                .Id = "PowerPlusWaterMarkObject346762751",
                .Style = "position:absolute;margin-left:0;margin-top:0;width:527.85pt;height:131.95pt;rotation:315;z-index:-251655168;mso-position-horizontal:center;mso-position-horizontal-relative:margin;mso-position-vertical:center;mso-position-vertical-relative:margin",
                .OptionalString = "_x0000_s2050",
                .AllowInCell = False,
                .FillColor = "silver",
                .Stroked = False,
                .Type = "#_x0000_t136"
                }

            ' Silver fill at half opacity, with no stroke.
            Dim fill1 As DocumentFormat.OpenXml.Vml.Fill = New DocumentFormat.OpenXml.Vml.Fill() With {
                .Opacity = ".5"
                }

            ' The font goes into the text-path style, e.g. fontName Arial and fontSize 20 give
            ' font-family:"Arial";font-size:20pt.
            Dim textPath2 As DocumentFormat.OpenXml.Vml.TextPath = New DocumentFormat.OpenXml.Vml.TextPath() With {
                .Style = "font-family:""" + fontName + """;font-size:" + fontSize.ToString + "pt",
                .[String] = waterMarkText
                }

            shape1.Append(fill1)
            shape1.Append(textPath2)

            ' The shape type is added before the shape that refers to it.
            picture1.Append(shapetype1)
            picture1.Append(shape1)

            run1.Append(runProperties1)
            run1.Append(picture1)

            Return run1
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Dispatches by extension: Word 97-2003 names go through Word automation, Word 2007-and-later
    ''' names go through the OpenXML route, and every other name gets Me.File back unchanged. The
    ''' size is fixed at 20.
    ''' </summary>
    Public Overrides Function WordWithWaterMark(WaterMark As String, Optional fontName As String = Nothing) As Byte()
        Dim ext As String = System.IO.Path.GetExtension(Me.FileName).ToLower()
        If WordExtensions.Contains(ext) Then
            ' The 2003 check runs first, so an extension listed in both sets takes the automation
            ' route.
            If Word2003Extensions.Contains(ext) Then
                'return Word97-2003 doc with watermark
                Return Word2003WithWaterMark(WaterMark, fontName, 20)
            End If
            ' A name in WordExtensions that is in neither subset falls through to the unchanged
            ' return.
            If Word2007Extensions.Contains(ext) Then
                'returns Word 2007 + doc with watermark
                Return Word2007WithWaterMark(WaterMark, fontName, 20)
            End If
        End If
        ' Non-Word files, and Word extensions that neither route handles, come back as the
        ' original bytes.
        Return Me.File

    End Function

    ''' <summary>
    ''' Converts an excel worksheet to PDF
    ''' </summary>
    ''' <returns>Byte array containing the document file</returns>
    ''' <remarks></remarks>
    Public Overrides Function ExcelToPDF() As Byte()
        ' Shared by both Catch blocks below.
        Dim myErr As New BError

        Try

            Dim Excel As ExcelApi.Application = Nothing
            Try
                ' Names rejected by AllowExcelToPDF start no Excel instance and end at Return
                ' Nothing.
                If AllowExcelToPDF(Me.FileName) Then

                    ' As in the Word path, the temp copy keeps the lowercased extension so Excel
                    ' opens it in its own format.
                    Dim excelFilename As String = IO.Path.ChangeExtension(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName()), IO.Path.GetExtension(Me.FileName).ToLower())
                    IO.File.WriteAllBytes(excelFilename, Me.File)

                    Excel = New ExcelApi.Application()
                    Dim excelWorkbook As ExcelApi.Workbook = Excel.Workbooks.Open(excelFilename)
                    Dim pdfFilename As String = IO.Path.ChangeExtension(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName()), "pdf")
                    ' The whole workbook is exported, not only the active sheet.
                    excelWorkbook.ExportAsFixedFormat(ExcelApi.Enums.XlFixedFormatType.xlTypePDF, pdfFilename)
                    Dim result() As Byte = IO.File.ReadAllBytes(pdfFilename)
                    ' The workbook closes without saving, so the temp copy is not changed before
                    ' it is deleted.
                    excelWorkbook.Close(False)

                    IO.File.Delete(excelFilename)
                    IO.File.Delete(pdfFilename)

                    Return result

                End If

            Catch ex As Exception
                ' Failures inside the conversion are recorded and give Nothing; Finally still
                ' quits Excel.
                myErr.SetError(ex)
                Return Nothing

            Finally
                ' Quit and Dispose run on every path through the inner Try, including a successful
                ' Return.
                If Excel IsNot Nothing Then
                    Excel.Quit()
                    Excel.Dispose()
                End If
            End Try
        Catch ex1 As Exception
            ' The outer handler records any exception that escapes the inner block, including from
            ' its Finally, and also returns Nothing.
            myErr.SetError(ex1)
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies each property to Me.File in turn, then has Word refresh the fields so they show the
    ''' new values. Me.File keeps the edited bytes afterwards.
    ''' </summary>
    Public Overrides Function SetWordCustomProperties(propriedades As List(Of CustomProperty)) As Byte()


        Try
            For Each item In propriedades
                ' Every property is written as text whatever its PropertyType, and each call works
                ' on the result of the one before.
                Me.File = SetWordCustomProperty(Me.File, item.PropertyName, item.PropertyValue, PropertyTypes.Text)
            Next

            ' The refresh works on the edited bytes; for a non-Word extension it returns them
            ' without starting Word.
            SetWordCustomProperties = WordRefreshCustomFields(Me.File, Me.FileName)

        Catch ex As Exception
            ' On failure the caller gets Me.File, which already includes every property set before
            ' the error.
            Return Me.File
        End Try

    End Function

    ''' <summary>
    ''' Updates the fields on the document
    ''' </summary>
    ''' <param name="FileContents">The file contents</param>
    ''' <param name="FileName">The file name</param>
    ''' <returns>The refreshed file contents</returns>
    ''' 
    Public Shared Function WordRefreshCustomFields(FileContents() As Byte, FileName As String) As Byte()
        ' Shared helper: opens the bytes in Word, updates fields in the main text and in every
        ' header and footer, and saves in the original format. The input is returned unchanged
        ' when the extension is not a Word one or when anything fails.
        Dim Err As New BError
        Dim Word As WordApi.Application = Nothing
        Dim docFilename As String

        Try
            ' FileContents is reassigned only at the end of the success path, so every other
            ' outcome returns what was passed in.
            If WordExtensions.Contains(System.IO.Path.GetExtension(FileName).ToLower()) Then

                Word = New WordApi.Application()
                Word.DisplayAlerts = WordApi.Enums.WdAlertLevel.wdAlertsNone

                docFilename = System.IO.Path.ChangeExtension(System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName()), System.IO.Path.GetExtension(FileName).ToLower())
                System.IO.File.WriteAllBytes(docFilename, FileContents)

                Dim doc As WordApi.Document = Word.Documents.OpenNoRepairDialog(docFilename)
                ' Document.Fields covers the main text only, which is why the header and footer
                ' fields are updated separately in the loop below.
                doc.Fields.Update()

                ' Each section has its own header and footer collections, including first-page and
                ' even-page variants, and all of them are visited.
                For Each sect As WordApi.Section In doc.Sections

                    Dim header As WordApi.HeadersFooters = sect.Headers
                    For Each h As WordApi.HeaderFooter In header
                        Dim camposh As WordApi.Fields = h.Range.Fields
                        For Each f As WordApi.Field In camposh
                            f.Update()
                        Next
                    Next

                    Dim footer As WordApi.HeadersFooters = sect.Footers
                    For Each h As WordApi.HeaderFooter In footer
                        Dim campos As WordApi.Fields = h.Range.Fields
                        ' Same as the header loop, for footers.
                        For Each Campo In campos
                            Campo.Update()
                        Next
                    Next

                Next

                ' A second pass over the main text picks up fields that depend on results changed
                ' in the headers and footers.
                doc.Fields.Update()
                ' Save keeps the original format, so the bytes read back are the same file type as
                ' the input.
                doc.Save()
                doc.Close()
                doc.Dispose()
                ' The file is read after Close so that Word no longer holds it.
                FileContents = System.IO.File.ReadAllBytes(docFilename)
                System.IO.File.Delete(docFilename)
            End If
        Catch ex As Exception
            ' The error is recorded and the untouched input bytes are returned.
            Err.SetError(ex)
        Finally
            If Word IsNot Nothing Then
                Word.Quit()
                Word.Dispose()
            End If
        End Try
        Return FileContents
    End Function

    'Must not change watermark properties - if possible
    Public Overrides Function SetExcelCustomProperties(propriedades As List(Of CustomProperty)) As Byte()
        Try
            For Each item In propriedades
                ' Unlike the Word version, each item keeps its own PropertyType.
                ' SetExcelCustomProperty returns its input unchanged when it fails, so a bad item
                ' is skipped and the loop goes on.
                Me.File = SetExcelCustomProperty(Me.File, item.PropertyName, item.PropertyValue, item.PropertyType)

            Next

            Return Me.File

        Catch ex As Exception
            ' Reached only if the loop itself fails, e.g. with no list; Me.File holds whatever was
            ' applied by then.
            Return Me.File
        End Try

    End Function


    ''' <summary>
    ''' Set or update a custom property of a spreadsheet document.
    ''' </summary>
    ''' <param name="fileContents">Memory buffer containing the file to edit</param>
    ''' <param name="propertyName">Property name.</param>
    ''' <param name="propertyValue">Property value.</param>
    ''' <param name="propertyType">Property type.</param>
    ''' <returns>Memory buffer containing the edited file.</returns>
    Public Shared Function SetExcelCustomProperty(fileContents As Byte(),
                                            propertyName As String, propertyValue As System.Object, propertyType As PropertyTypes) As Byte()
        ' Every failure, including a value of the wrong type, is caught and answered with the
        ' original bytes.
        Try
            Dim newProp As New DocumentFormat.OpenXml.CustomProperties.CustomDocumentProperty
            Dim validValue As Boolean = False
            ' A property is set only when the runtime type of the value matches the requested
            ' kind, e.g. a Long passed as NumberInteger fails the Integer test and leaves the file
            ' unchanged.
            Select Case (propertyType)
                Case PropertyTypes.DateTime
                    If TypeOf propertyValue Is DateTime Then
                        ' The value is converted to UTC; the "s" format gives the sortable pattern
                        ' yyyy-MM-ddTHH:mm:ss, and the Z is appended as literal text.
                        newProp.VTFileTime =
                        New DocumentFormat.OpenXml.VariantTypes.VTFileTime(String.Format("{0:s}Z", Convert.ToDateTime(propertyValue).ToUniversalTime()))
                        validValue = True
                    End If
                    Exit Select
                Case PropertyTypes.NumberInteger
                    If TypeOf propertyValue Is Integer Then
                        newProp.VTInt32 = New DocumentFormat.OpenXml.VariantTypes.VTInt32(propertyValue.ToString())
                        validValue = True
                    End If
                    Exit Select
                Case PropertyTypes.NumberDouble
                    If TypeOf propertyValue Is Double Then
                        ' Invariant culture fixes the decimal separator, so 1.5 is written as 1.5
                        ' whatever the thread culture is.
                        newProp.VTFloat = New DocumentFormat.OpenXml.VariantTypes.VTFloat(Convert.ToDouble(propertyValue).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        validValue = True
                    End If
                    Exit Select
                Case PropertyTypes.Text
                    ' Text takes any value through ToString; a Nothing value throws here and ends
                    ' in the unchanged return.
                    newProp.VTLPWSTR = New DocumentFormat.OpenXml.VariantTypes.VTLPWSTR(propertyValue.ToString())
                    validValue = True
                    Exit Select
                Case PropertyTypes.YesNo
                    If TypeOf propertyValue Is Boolean Then
                        ' Boolean.ToString gives True or False, lowered here to true or false.
                        newProp.VTBool = New DocumentFormat.OpenXml.VariantTypes.VTBool(Convert.ToBoolean(propertyValue).ToString.ToLower())
                        validValue = True
                    End If
                    Exit Select
                Case Else
                    Exit Select
            End Select

            If Not validValue Then
                ' Reached for a type mismatch or an unknown kind; the outer Catch turns it into
                ' the unchanged return.
                Throw New System.IO.InvalidDataException("propertyValue")
            End If

            ' The same fixed FormatId is written on every property this method creates.
            newProp.FormatId = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}"
            newProp.Name = propertyName

            ' The input is copied so that the original array stays intact for the failure return.
            Dim m = New IO.MemoryStream()
            m.Write(fileContents, 0, fileContents.Length)

            Using document As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(m, True)
                Dim customProps = document.CustomFilePropertiesPart
                ' A workbook with no custom-properties part gets a new part with an empty
                ' Properties root, so the steps below always have a collection.
                If customProps Is Nothing Then
                    ' No custom properties? Add the part, and the
                    ' collection of properties now.
                    customProps = document.AddCustomFilePropertiesPart()
                    customProps.Properties = New DocumentFormat.OpenXml.CustomProperties.Properties()
                End If
                Dim props As DocumentFormat.OpenXml.CustomProperties.Properties = customProps.Properties

                If props IsNot Nothing Then
                    ' This will trigger an exception if the property's Name
                    ' property is null, but if that's the case you have 
                    ' problems anyway.
                    Dim prop = props.FirstOrDefault(Function(p) CType(p, DocumentFormat.OpenXml.CustomProperties.CustomDocumentProperty).Name.Value = propertyName)
                    ' An existing property with the same name is removed, so the new one replaces
                    ' it instead of adding a duplicate.
                    If prop IsNot Nothing Then

                        prop.Remove()
                    End If

                    props.AppendChild(newProp)
                    ' All properties are renumbered in document order starting at 2, e.g. three
                    ' entries get ids 2, 3 and 4, and the new one, appended last, gets the
                    ' highest.
                    Dim pid As Integer = 2

                    For Each item In props
                        CType(item, DocumentFormat.OpenXml.CustomProperties.CustomDocumentProperty).PropertyId = pid
                        pid += 1
                    Next


                    ' Writes the Properties root back to its part; disposing the document then
                    ' saves the package into m.
                    props.Save()
                End If
            End Using
            ' ToArray runs after the Using block so the saved package is in the stream.
            Return m.ToArray()
        Catch ex As Exception
            ' Any error, including an invalid value, gives back the input bytes unchanged.
            Return fileContents
        End Try

    End Function

End Class
