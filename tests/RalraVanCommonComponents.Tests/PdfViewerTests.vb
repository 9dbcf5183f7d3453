''' <summary>Part 004's PDFViewer and scanner settings dialog.</summary>
Public Class PdfViewerTests

    ''' <summary>A PDF with one line of text on each page.</summary>
    Private Shared Function NovoPdf(ParamArray paginas() As String) As MemoryStream
        Dim ms As New MemoryStream()
        Using processador As New PdfDocumentProcessor()
            processador.CreateEmptyDocument(ms, New PdfCreationOptions())
            For Each texto In paginas
                Dim pagina = processador.AddNewPage(PdfPaperSize.A4)
                Using g = processador.CreateGraphics()
                    g.DrawString(texto, New Font("DejaVu Sans", 12), Brushes.Black, New PointF(50, 50))
                    g.AddToPageForeground(pagina, 72, 72)
                End Using
            Next
        End Using
        ms.Position = 0
        Return ms
    End Function

    <Fact>
    Public Sub PdfViewer_OpensAFileOrStream_ShowsItsPages_WithTheOptionsAllowed()
        Dim ficheiro = Path.Combine(Path.GetTempPath(), "T16 relatório.pdf")
        Using pdf = NovoPdf("Relatório de ensaio 16", "Anexo de medições")
            File.WriteAllBytes(ficheiro, pdf.ToArray())
        End Using
        Using form As New PDFViewer With {.OpenAs = PDFViewer.PDFFileFormat.File, .FileName = ficheiro, .AllowSave = True}
            Mostra16(form)
            Assert.Equal("T16 relatório.pdf", form.Text)
            Dim visor = DirectCast(Membro16(form, "txtPdfViewer"), DevExpress.XtraPdfViewer.PdfViewer)
            Assert.Equal(2, visor.PageCount)
            Assert.Contains("Relatório de ensaio 16", visor.GetSelectionContent().Text)
            visor.CurrentPageNumber = 2
            Assert.Contains("Anexo de medições", visor.GetSelectionContent().Text)
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Always, Membro16(form, "PdfFileSaveAsBarItem1").Visibility)
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Never, Membro16(form, "PdfFilePrintBarItem1").Visibility)
        End Using

        ' From a stream, whose text the read-aloud takes (page by page) through 003.
        Using pdf = NovoPdf("Certificado 7"), form As New PDFViewer With {.OpenAs = PDFViewer.PDFFileFormat.Stream, .FileStream = pdf, .AllowPrint = True}
            Mostra16(form)
            Assert.Equal(1, DirectCast(Membro16(form, "txtPdfViewer"), DevExpress.XtraPdfViewer.PdfViewer).PageCount)
            Assert.Contains("Certificado 7", PDFTools.extractTextFromPDF(form.FileStream, 1))
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Never, Membro16(form, "PdfFileSaveAsBarItem1").Visibility)
        End Using

        Using form As New PDFViewer With {.OpenAs = PDFViewer.PDFFileFormat.File, .FileName = ficheiro & ".nao-existe"}
            ' A file that is not there is refused with an error (Err.Raise 733002).
            Assert.ThrowsAny(Of Exception)(Sub() Mostra16(form))
        End Using
    End Sub

End Class
