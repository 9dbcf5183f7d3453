''' <summary>Part 004's PDFViewer and scanner settings dialog.</summary>
Public Class PdfViewerTests

    ''' <summary>A PDF with one line of text on each page.</summary>
    Private Shared Function NovoPdf(ParamArray paginas() As String) As MemoryStream
        ' The stream is created outside the processor's Using block so that the document written
        ' into it survives the processor and goes back to the caller, who disposes it.
        Dim ms As New MemoryStream()
        Using processador As New PdfDocumentProcessor()
            ' CreateEmptyDocument binds the processor to ms, so every page added below is written
            ' into that stream.
            processador.CreateEmptyDocument(ms, New PdfCreationOptions())
            For Each texto In paginas
                ' One A4 page is added per argument, in argument order, so page n holds paginas(n
                ' - 1); with no arguments the loop adds no page.
                Dim pagina = processador.AddNewPage(PdfPaperSize.A4)
                ' A new graphics object is made for each page, and what it draws is attached only
                ' to the page passed to AddToPageForeground.
                Using g = processador.CreateGraphics()
                    ' The line is drawn as text, not as an image, at (50, 50); the viewer's
                    ' selection content and the text extraction checked in the test look for it.
                    g.DrawString(texto, New Font("DejaVu Sans", 12), Brushes.Black, New PointF(50, 50))
                    ' The two 72s are the horizontal and vertical resolution used to map the
                    ' graphics coordinates onto the page.
                    g.AddToPageForeground(pagina, 72, 72)
                End Using
            Next
        End Using
        ' Rewound because anything that reads from the current position, such as the viewer
        ' opening FileStream, would otherwise start at the end of what was just written.
        ms.Position = 0
        Return ms
    End Function

    <Fact>
    Public Sub PdfViewer_OpensAFileOrStream_ShowsItsPages_WithTheOptionsAllowed()
        ' The name holds a space and a non-ASCII letter, and the form caption is compared with it
        ' below; the same temp file is overwritten on each run.
        Dim ficheiro = Path.Combine(Path.GetTempPath(), "T16 relatório.pdf")
        Using pdf = NovoPdf("Relatório de ensaio 16", "Anexo de medições")
            ' The bytes are copied to disk before the stream is disposed at End Using; this form
            ' opens the file, not the stream.
            File.WriteAllBytes(ficheiro, pdf.ToArray())
        End Using
        ' OpenAs chooses whether FileName or FileStream is read; AllowSave is set and AllowPrint
        ' is not, which the two visibility checks below depend on.
        Using form As New PDFViewer With {.OpenAs = PDFViewer.PDFFileFormat.File, .FileName = ficheiro, .AllowSave = True}
            Mostra16(form)
            ' The caption is the file name without its folder.
            Assert.Equal("T16 relatório.pdf", form.Text)
            ' The inner viewer is a private member reached by its name, so renaming txtPdfViewer
            ' breaks this line.
            Dim visor = DirectCast(Membro16(form, "txtPdfViewer"), DevExpress.XtraPdfViewer.PdfViewer)
            Assert.Equal(2, visor.PageCount)
            Assert.Contains("Relatório de ensaio 16", visor.GetSelectionContent().Text)
            ' Page numbers are 1-based: 2 is the second argument given to NovoPdf.
            visor.CurrentPageNumber = 2
            Assert.Contains("Anexo de medições", visor.GetSelectionContent().Text)
            ' The read-aloud takes the page's text from the file too.
            Assert.Contains("Anexo de medições", PDFTools.extractTextFromPDF(form.FileStream, 2))
            ' Save As is shown because AllowSave was set; Print stays hidden because AllowPrint
            ' was left unset.
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Always, Membro16(form, "PdfFileSaveAsBarItem1").Visibility)
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Never, Membro16(form, "PdfFilePrintBarItem1").Visibility)
            ' Save As writes the open document under the name given in the save dialog.
            Dim copia = Path.Combine(Path.GetTempPath(), "T16 copia.pdf")
            ' Deleted first so that the byte comparison below cannot pass on a copy left by an
            ' earlier run; File.Delete does nothing when the file is absent.
            File.Delete(copia)
            Respondendo16(Sub() DirectCast(Membro16(form, "PdfFileSaveAsBarItem1"), DevExpress.XtraBars.BarItem).PerformClick(),
                          Sub(f)
                              ' The save dialog is filled through its controls: the first visible
                              ' editable combo box takes the full target path, and the button
                              ' whose text contains Save confirms it.
                              Todos(f).OfType(Of ComboBox).First(Function(c) c.Visible AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = copia
                              Todos(f).OfType(Of Button).First(Function(b) b.Text.Contains("Save")).PerformClick()
                          End Sub)
            ' Equal bytes mean the copy is the document exactly as it was opened.
            Assert.Equal(File.ReadAllBytes(ficheiro), File.ReadAllBytes(copia))
        End Using

        ' From a stream, whose text the read-aloud takes (page by page) through 003.
        Using pdf = NovoPdf("Certificado 7"), form As New PDFViewer With {.OpenAs = PDFViewer.PDFFileFormat.Stream, .FileStream = pdf, .AllowPrint = True}
            ' With OpenAs Stream the viewer reads FileStream, here the rewound stream from
            ' NovoPdf, and FileName is never set.
            Mostra16(form)
            Assert.Equal(1, DirectCast(Membro16(form, "txtPdfViewer"), DevExpress.XtraPdfViewer.PdfViewer).PageCount)
            ' The page number passed to extractTextFromPDF is 1-based here as well.
            Assert.Contains("Certificado 7", PDFTools.extractTextFromPDF(form.FileStream, 1))
            ' Only printing was allowed for this form, so Save As stays hidden.
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Never, Membro16(form, "PdfFileSaveAsBarItem1").Visibility)
        End Using

        ' Setting the properties does not fail; the missing file is only found when the form is
        ' shown, so the exception is expected from Mostra16.
        Using form As New PDFViewer With {.OpenAs = PDFViewer.PDFFileFormat.File, .FileName = ficheiro & ".nao-existe"}
            ' A file that is not there is refused with an error (Err.Raise 733002).
            Assert.ThrowsAny(Of Exception)(Sub() Mostra16(form))
        End Using
    End Sub

    ''' <summary>The scanner settings the host keeps (handed to the dialog as its service).</summary>
    Private Class Definicoes
        Implements Interfaces.IScannerDefinicoes
        ''' <summary>
        ''' Plain auto-properties. Id is the key GetDefinicoesScanner searches for, and the form
        ''' writes Cor, DPI, Zoom and ScannerNome back onto an instance it is given.
        ''' </summary>
        Public Property Id As Integer Implements Interfaces.IScannerDefinicoes.Id
        Public Property UtilizadorId As Integer Implements Interfaces.IScannerDefinicoes.UtilizadorId
        Public Property ModuloId As Integer Implements Interfaces.IScannerDefinicoes.ModuloId
        Public Property MaquinaId As String Implements Interfaces.IScannerDefinicoes.MaquinaId
        Public Property ScannerNome As String Implements Interfaces.IScannerDefinicoes.ScannerNome
        Public Property Cor As Integer Implements Interfaces.IScannerDefinicoes.Cor
        Public Property DPI As Integer Implements Interfaces.IScannerDefinicoes.DPI
        Public Property Zoom As Integer Implements Interfaces.IScannerDefinicoes.Zoom
    End Class

    ''' <summary>
    ''' An in-memory service. Gravadas plays the part of the store, every conexao argument is
    ''' ignored, and a save adds a given instance at most once.
    ''' </summary>
    Private Class Servico
        Implements Interfaces.IScannerDefinicoesServico
        Public ReadOnly Gravadas As New List(Of Interfaces.IScannerDefinicoes)
        Public Function GetDefinicoesScanners(conexao As String) As IEnumerable(Of Interfaces.IScannerDefinicoes) Implements Interfaces.IScannerDefinicoesServico.GetDefinicoesScanners
            Return Gravadas
        End Function
        Public Function GetDefinicoesScanners(conexao As String, utilizadorId As Integer, moduloId As Integer, scannerNome As String) As IEnumerable(Of Interfaces.IScannerDefinicoes) Implements Interfaces.IScannerDefinicoesServico.GetDefinicoesScanners
            ' All three fields must match. Where is deferred, so the result also reflects later
            ' additions to Gravadas.
            Return Gravadas.Where(Function(d) d.UtilizadorId = utilizadorId AndAlso d.ModuloId = moduloId AndAlso d.ScannerNome = scannerNome)
        End Function
        Public Function GetDefinicoesScanner(conexao As String, chave As Integer) As Interfaces.IScannerDefinicoes Implements Interfaces.IScannerDefinicoesServico.GetDefinicoesScanner
            ' Returns Nothing when no stored settings have that Id.
            Return Gravadas.FirstOrDefault(Function(d) d.Id = chave)
        End Function
        Public Function NovasDefinicoesScanner(utilizadorId As Integer, maquinaId As String, moduloId As Integer, dpi As Integer, cor As Integer) As Interfaces.IScannerDefinicoes Implements Interfaces.IScannerDefinicoesServico.NovasDefinicoesScanner
            ' Id and Zoom are left at 0 and ScannerNome at Nothing; the second test expects Zoom
            ' and ScannerNome to be filled in by the time the settings are saved.
            Return New Definicoes With {.UtilizadorId = utilizadorId, .MaquinaId = maquinaId, .ModuloId = moduloId, .DPI = dpi, .Cor = cor}
        End Function
        Public Function SetDefinicoesScanner(conexao As String, definicoesScanner As Interfaces.IScannerDefinicoes) As BError Implements Interfaces.IScannerDefinicoesServico.SetDefinicoesScanner
            ' Definicoes does not override Equals, so Contains compares references: saving an
            ' object already in the list again does not add a second entry, and the first test's
            ' Single() relies on that.
            If Not Gravadas.Contains(definicoesScanner) Then Gravadas.Add(definicoesScanner)
            Return New BError()
        End Function
    End Class

    <Fact>
    Public Sub ScannerSettings_ShowsTheGivenSettings_SavesTheChangesThroughTheService()
        Dim servico As New Servico()
        ' Existing settings for user 1, machine PC1 and module 5. They are passed as the form's
        ' last argument, so the form edits this very instance.
        Dim atuais As New Definicoes With {.Id = 1, .UtilizadorId = 1, .ModuloId = 5, .MaquinaId = "PC1", .Cor = 2, .DPI = 300, .Zoom = 100}
        Using form As New DefinicoesScannerForm(Conexao, 1, "PC1", 5, "Scanner A", servico, atuais)
            Mostra16(form)
            ' The three editors start from the given instance's Cor, DPI and Zoom.
            Assert.Equal({2, 300, 100}, {CInt(Membro16(form, "cmbCor").EditValue), CInt(Membro16(form, "cmbDPI").EditValue), CInt(Membro16(form, "editZoom").EditValue)})
            Membro16(form, "editZoom").EditValue = 120
            Dim mensagens = Respondendo16(Sub() DirectCast(Membro16(form, "txtOkCancel"), OkCancelOperation).ButtonSave.PerformClick())
            Assert.Equal(DialogResult.OK, form.DialogResult)
            ' Assert.Same shows that the form saved the object it was given, not a copy, and the
            ' reference check in SetDefinicoesScanner kept it as the only record.
            Assert.Same(atuais, servico.Gravadas.Single())
            ' Zoom carries the edit, and ScannerNome was filled from the constructor's scanner
            ' name.
            Assert.Equal((120, "Scanner A"), (atuais.Zoom, atuais.ScannerNome))
        End Using

        ' No settings yet: a mandatory field left empty is refused; filled in, new settings are made by the service.
        Using form As New DefinicoesScannerForm(Conexao, 1, "PC1", 6, "Scanner B", servico)
            Mostra16(form)
            Dim gravar = DirectCast(Membro16(form, "txtOkCancel"), OkCancelOperation).ButtonSave
            ' With the editors left empty, exactly one message is shown, and it names Cor.
            Assert.Contains("O campo Cor é obrigatório", Respondendo16(Sub() gravar.PerformClick()).Single())
            ' DialogResult stays None, so the form is not closed as accepted.
            Assert.Equal(DialogResult.None, form.DialogResult)
            ' Nothing was added: the only record is still the one from the first part of the test.
            Assert.Single(servico.Gravadas)
            Membro16(form, "cmbCor").EditValue = 1
            Membro16(form, "cmbDPI").EditValue = 200
            Membro16(form, "editZoom").EditValue = 80
            Respondendo16(Sub() gravar.PerformClick())
            Dim novas = servico.Gravadas.Last()
            ' Module, machine and scanner name come from the constructor arguments, and Cor, DPI
            ' and Zoom come from the editors.
            Assert.Equal((6, "PC1", "Scanner B", 1, 200, 80), (novas.ModuloId, novas.MaquinaId, novas.ScannerNome, novas.Cor, novas.DPI, novas.Zoom))
        End Using
    End Sub

End Class
