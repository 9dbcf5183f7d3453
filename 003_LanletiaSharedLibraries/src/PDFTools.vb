' Stamps images onto PDF pages, and also creates an empty or copied PDF on a file handle and
' extracts text from a PDF. An instance holds an original document stream, taken from a stream or
' a file path. AddImage loads that original into a processor, draws one Image on the first page,
' the last page or every page as PDFOptions selects, and saves the result into a separate memory
' stream exposed as Document. DrawImage disposes the graphics object it receives, so each drawn
' page needs a fresh one from CreateGraphics. Dispose releases only the original stream; the
' result stream is left to the caller.
Imports System.IO
Imports DevExpress.Pdf
Imports System.Drawing
Imports Lanletia.GalveTor.Shared.Libraries
Imports Microsoft.Win32.SafeHandles

Public Class PDFTools
    Implements IDisposable

    Private Property OriginalDocument As Stream

    Private _resultDocument As Stream

    Public ReadOnly Property Document As Stream
        Get
            Return _resultDocument
        End Get
    End Property

    Public Sub New()
        _resultDocument = New MemoryStream()
        ' The parameterless form starts with an empty original, so AddImage has no pages to load
        ' until content is written into it.
        OriginalDocument = New MemoryStream()
    End Sub

    Public Sub New(document As Stream)
        _resultDocument = New MemoryStream()
        ' The caller's stream is kept, not copied, and Dispose will dispose it.
        OriginalDocument = document
    End Sub

    Public Sub New(documentPath As String)
        _resultDocument = New MemoryStream()
        OriginalDocument = New MemoryStream()
        ' The file is copied into memory so it is closed once construction ends; the position is
        ' then rewound so LoadDocument reads from byte 0.
        Using fs As New FileStream(documentPath, FileMode.Open, FileAccess.Read)
            fs.CopyTo(OriginalDocument)
            fs.Close()
        End Using
        OriginalDocument.Position = 0
    End Sub

    Public Sub AddImage(opcoes As PDFOptions, imagem As Image)
        Using processor As PdfDocumentProcessor = New PdfDocumentProcessor()
            ' Each call loads the original rather than Document, so images from an earlier call
            ' are not carried into the next result.
            processor.LoadDocument(OriginalDocument)

            Dim pdfGraphics As PdfGraphics = processor.CreateGraphics()
            ' Draw each page
            Select Case opcoes.ApplyToPage
                Case PDFOptions.enumApplyToPage.First
                    ' First() and Last() throw on a document with no pages.
                    Dim pdfPage As PdfPage = processor.Document.Pages.First()
                    DrawImage(pdfGraphics, pdfPage, imagem)
                Case PDFOptions.enumApplyToPage.Last
                    Dim pdfPage As PdfPage = processor.Document.Pages.Last()
                    DrawImage(pdfGraphics, pdfPage, imagem)
                Case PDFOptions.enumApplyToPage.All
                    ' Each page reads the image again from where the first page began reading it.
                    Dim inicioImagem As Long = If(imagem.ImageContent.CanSeek, imagem.ImageContent.Position, 0)
                    For Each pdfPage As PdfPage In processor.Document.Pages
                        ' DrawImage disposes the graphics it is given, so every page after the
                        ' first needs a new one from CreateGraphics.
                        If pdfGraphics Is Nothing Then pdfGraphics = processor.CreateGraphics()
                        ' Building the Bitmap reads and advances the image stream, so it is
                        ' rewound before each page.
                        If imagem.ImageContent.CanSeek Then imagem.ImageContent.Position = inicioImagem
                        DrawImage(pdfGraphics, pdfPage, imagem)
                        pdfGraphics = Nothing
                    Next
            End Select
            ' The stamped document goes to _resultDocument while the original stream stays
            ' unchanged.
            processor.SaveDocument(_resultDocument)
        End Using
    End Sub

    Private Sub DrawImage(graphics As PdfGraphics, ByVal page As PdfPage, Image As Image)
        ' The Using block disposes the caller's graphics once the image is added to the page.
        Using graphics
            Using bmp As New Bitmap(Image.ImageContent)
                Dim rect As New RectangleF
                rect.X = Image.X
                rect.Y = Image.Y
                ' Only the Signature type and PrePrint with Normal or Stretched set a size; for
                ' any other combination the rectangle's width and height stay 0.
                Select Case Image.ImageType
                    Case Image.enumImageType.Signature
                        rect.Height = Image.Height
                        rect.Width = Image.Width
                    Case Image.enumImageType.PrePrint
                        Select Case Image.ImageEffect
                            Case Image.enumImageEffect.Stretched
                                ' Stretched ignores Width and Height and fills the page's ArtBox
                                ' from the X/Y origin, so for example a 595x842 ArtBox gives a
                                ' 595x842 rectangle.
                                rect.Width = page.ArtBox.Width
                                rect.Height = page.ArtBox.Height
                            Case Image.enumImageEffect.Normal
                                rect.Height = Image.Height
                                rect.Width = Image.Width
                        End Select
                End Select

                ' Draw an image to the page
                graphics.DrawImage(bmp, rect)
            End Using

            ' Register graphics content at the page foreground.
            graphics.AddToPageForeground(page, 72.0F, 72.0F)
        End Using
    End Sub

    ''' <summary>
    ''' The result stream is not disposed here, so Document stays usable after the instance is
    ''' disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        OriginalDocument.Dispose()
        OriginalDocument = Nothing
    End Sub

    Public Class Image
        Implements IDisposable

        Public Enum enumImageType
            Image = 0
            Signature = 1
            PrePrint = 2
            WaterMark = 3
        End Enum

        Public Enum enumImageEffect
            Normal = 0
            Center = 1
            Stretched = 2
        End Enum

        Public Property ImageType() As enumImageType = enumImageType.Image

        ''' <summary>
        ''' Owned by the instance: Dispose disposes whatever stream is held here, including one
        ''' passed in through the constructor.
        ''' </summary>
        Public Property ImageContent As Stream

        Public Property X() As Single = 0

        Public Property Y() As Single = 0

        Public Property Width() As Single = 0

        Public Property Height() As Single = 0

        Public Property ImageEffect() As enumImageEffect = enumImageEffect.Normal

        Public Sub New()

        End Sub

        Public Sub New(ImagePath As String)
            ImageContent = New MemoryStream()
            Using fs As New FileStream(ImagePath, FileMode.Open, FileAccess.Read)
                fs.CopyTo(ImageContent)
                fs.Close()
            End Using
            ImageContent.Position = 0
        End Sub

        Public Sub New(ImageContent As Stream)
            Me.ImageContent = ImageContent
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ImageContent.Dispose()
            ImageContent = Nothing
        End Sub

    End Class

    Public Class PDFOptions
        Public Enum enumApplyToPage
            First
            Last
            All
        End Enum
        ''' <summary>
        ''' All is the default, so an unconfigured options object stamps every page.
        ''' </summary>
        Public Property ApplyToPage() As enumApplyToPage = enumApplyToPage.All
    End Class

    Public Function getEmptyPDF(h As SafeFileHandle) As FileStream
        Return getEmptyPDF(h, Nothing)
    End Function

    Public Function getEmptyPDF(h As SafeFileHandle, pdffilename As String) As FileStream
        Try

            ' The returned stream wraps the caller's handle and is left open for the caller to use
            ' and close.
            Dim m As New FileStream(h, FileAccess.ReadWrite)
            Using proc As New PdfDocumentProcessor()
                ' With no file name, a new PDF/A-2b document with one A4 page is written;
                ' otherwise the named PDF is loaded and saved unchanged into the handle's stream.
                If pdffilename Is Nothing Then
                    proc.CreateEmptyDocument(m, New PdfCreationOptions() With {
                        .Compatibility = PdfCompatibility.PdfA2b,
                        .DisableEmbeddingAllFonts = False})
                    proc.AddNewPage(PdfPaperSize.A4)
                Else
                    proc.LoadDocument(pdffilename)
                    proc.SaveDocument(m)
                End If
            End Using
            Return m
        Catch ex As Exception
            ' Any failure is logged, and the method then returns Nothing instead of a stream.
            Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(ex)
        End Try
        Return Nothing
    End Function

    Public Shared Function extractTextFromPDF(ByVal fileStream As System.IO.Stream, ByVal page As System.Nullable(Of Integer)) As String
        Dim result As String = ""
        Try

            Using processor = New PdfDocumentProcessor()
                processor.LoadDocument(fileStream)

                ' Without a page number, the text of the whole document is returned.
                If Not page.HasValue Then
                    result = processor.Text
                Else
                    ' ClipToCropBox off keeps text that lies outside the page's crop box.
                    result = processor.GetPageText(page.Value, New PdfTextExtractionOptions With {
                        .ClipToCropBox = False
                    })
                End If
            End Using
        Catch
        End Try
        ' Any exception is swallowed, so a failed load or a bad page number gives an empty string.
        Return result
    End Function


End Class
