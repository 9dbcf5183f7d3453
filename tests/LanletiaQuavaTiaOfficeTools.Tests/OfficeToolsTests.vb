''' <summary>
''' The jobs of part 002 on files the tests make; the Interop cases open the file in Word or Excel (the NetOffice stand-ins).
''' </summary>
Public Class OfficeToolsTests

    <Theory>
    <InlineData(Ferramenta.DevExpress)>
    <InlineData(Ferramenta.Interop)>
    Public Sub WordToPDF_OPdfTemOTextoDoDocumento(tipo As Ferramenta)
        ' Counts the .tmp files in the temp folder before converting, so any temporary file the
        ' conversion leaves behind raises the count compared afterwards.
        Dim temporarios = Directory.GetFiles(Path.GetTempPath(), "*.tmp").Length
        Dim pdf = OfficeToolsFactory.GetOfficeTools(Docx(Paragrafo(Frase)), "contrato.docx", tipo).WordToPDF()

        Assert.Contains(Frase, TextoPdf(pdf))
        ' The conversion leaves no temporary file behind.
        Assert.Equal(temporarios, Directory.GetFiles(Path.GetTempPath(), "*.tmp").Length)
    End Sub

    <Theory>
    <InlineData(Ferramenta.DevExpress)>
    <InlineData(Ferramenta.Interop)>
    Public Sub ExcelToPDF_OPdfTemOTextoDasCelulas(tipo As Ferramenta)
        Dim pdf = OfficeToolsFactory.GetOfficeTools(Xlsx("Folha1", {"Mapa de vendas"}), "mapa.xlsx", tipo).ExcelToPDF()

        ' In the footer text, '&C' puts it in the centre section and '&P' is the page number, so
        ' the one-page sheet must print 'Página 1'.
        Assert.Contains("Mapa de vendas", TextoPdf(pdf))

        ' A page-number field in the footer prints the page's number.
        Assert.Contains("Página 1", TextoPdf(OfficeToolsFactory.GetOfficeTools(ComRodape(Xlsx("Folha1", {"Mapa de vendas"}), "&CPágina &P"), "mapa.xlsx", tipo).ExcelToPDF()))
    End Sub

    <Theory>
    <InlineData(Ferramenta.DevExpress)>
    <InlineData(Ferramenta.Interop)>
    Public Sub WordToPDFWithWaterMark_OPdfTemAMarcaEOTexto(tipo As Ferramenta)
        Dim texto = TextoPdf(OfficeTools.WordToPDFWithWaterMark(Docx(Paragrafo(Frase)), "contrato.docx", "CONFIDENCIAL", tipo))

        Assert.Contains("CONFIDENCIAL", texto)
        Assert.Contains(Frase, texto)
        If tipo = Ferramenta.DevExpress Then
            ' A file that can't be read gives Nothing, and the error is logged.
            Dim registos = Function() Directory.GetFiles(Environment.CurrentDirectory, "*.log", SearchOption.AllDirectories).Sum(Function(f) Text.RegularExpressions.Regex.Matches(File.ReadAllText(f), "WordToPDFWithWaterMark").Count)
            ' registos counts occurrences of the method's name across all .log files. The
            ' three-byte input, which is no real .docx, must add at least one.
            Dim antes = registos()
            Assert.Null(OfficeTools.WordToPDFWithWaterMark(New Byte() {1, 2, 3}, "estragado.docx", "CONFIDENCIAL", tipo))
            Assert.True(registos() > antes)
        End If
    End Sub

    <Theory>
    <InlineData(Ferramenta.DevExpress)>
    <InlineData(Ferramenta.Interop)>
    Public Sub WordWithWaterMark_OCabecalhoTemAMarca(tipo As Ferramenta)
        ' The mark is looked for in the header parts, while the body must still hold the original
        ' sentence.
        Dim docx = OfficeTools.WordWithWaterMark(Ficheiros.Docx(Paragrafo(Frase)), "contrato.docx", "RASCUNHO", tipo)

        Using doc = WordprocessingDocument.Open(New MemoryStream(docx), False)
            Assert.Contains("RASCUNHO", String.Concat(doc.MainDocumentPart.HeaderParts.Select(Function(h) h.Header.OuterXml)))
            Assert.Contains(Frase, doc.MainDocumentPart.Document.Body.InnerText)
        End Using
        If tipo = Ferramenta.DevExpress Then
            ' With a distinct first page, both the first page's header and the other pages' header carry it.
            Dim capa = OfficeTools.WordWithWaterMark(Ficheiros.Docx(Paragrafo(Frase), New W.SectionProperties(New W.TitlePage())), "contrato.docx", "RASCUNHO", tipo)
            ' TitlePage gives the section its own first-page header, so exactly two header parts
            ' must carry the mark.
            Using doc = WordprocessingDocument.Open(New MemoryStream(capa), False)
                Assert.Equal(2, doc.MainDocumentPart.HeaderParts.Count(Function(h) h.Header.OuterXml.Contains("RASCUNHO")))
            End Using
        Else
            ' The section's first-page flag goes after its page size, where the schema puts it.
            Dim seccao = OfficeTools.WordWithWaterMark(Ficheiros.Docx(Paragrafo(Frase), New W.SectionProperties(New W.PageSize With {.Width = 11906UI, .Height = 16838UI})), "contrato.docx", "RASCUNHO", tipo)
            Using doc = WordprocessingDocument.Open(New MemoryStream(seccao), False)
                ' The section starts with only PageSize, so the first-page flag must end up as its
                ' last child.
                Assert.IsType(Of W.TitlePage)(doc.MainDocumentPart.Document.Body.GetFirstChild(Of W.SectionProperties)().LastChild)
            End Using
        End If

        ' A .doc keeps the watermark in its header when it is read again, here to make a PDF.
        Dim doc2003 = OfficeTools.WordWithWaterMark(Text.Encoding.ASCII.GetBytes("{\rtf1\ansi " & Frase & "\par}"), "contrato.doc", "RASCUNHO", tipo)
        ' The .doc here is RTF text under a .doc name. Converting the watermarked result to PDF
        ' checks that the mark survives a second read.
        Assert.Contains("RASCUNHO", TextoPdf(OfficeTools.WordToPDF(doc2003, "contrato.doc", tipo)))
    End Sub

    <Fact>
    Public Sub ExcelWithWatermark_ORodapeTemAMarca()
        ' Unlike the other calls here, ExcelWithWatermark takes the tool before the file name. The
        ' mark is expected at the end of the sheet's odd-page footer text.
        Dim xlsx = OfficeTools.ExcelWithWatermark(Ficheiros.Xlsx("Folha1", {"Mapa de vendas"}), "INTERNO", Ferramenta.DevExpress, "mapa.xlsx")

        Using doc = SpreadsheetDocument.Open(New MemoryStream(xlsx), False)
            Assert.EndsWith("INTERNO", doc.WorkbookPart.WorksheetParts.Single().Worksheet.Descendants(Of S.OddFooter)().Single().Text)
        End Using
    End Sub

    <Fact>
    Public Sub PDFWithWatermark_OPdfTemAMarcaEOTexto()
        ' A PDF made from a .docx gives the watermark a page that already holds text, so both the
        ' mark and the sentence must be found afterwards.
        Dim pdf = OfficeTools.WordToPDF(Docx(Paragrafo(Frase)), "contrato.docx", Ferramenta.DevExpress)

        Dim texto = TextoPdf(OfficeTools.PDFWithWatermark(pdf, "COPIA", Ferramenta.DevExpress))

        Assert.Contains("COPIA", texto)
        Assert.Contains(Frase, texto)
    End Sub

    <Theory>
    <InlineData(Ferramenta.DevExpress)>
    <InlineData(Ferramenta.Interop)>
    Public Sub SetWordCustomProperties_APropriedadeLeSeDeVolta(tipo As Ferramenta)
        ' Propriedade builds a one-entry list holding a Text property. GetWordCustomProperty reads
        ' it back without being given a tool.
        Dim docx = OfficeTools.SetWordCustomProperties(Ficheiros.Docx(Paragrafo(Frase)), "contrato.docx", Propriedade("Cliente", "ACME"), tipo)

        Assert.Equal("ACME", OfficeTools.GetWordCustomProperty(docx, "Cliente"))
    End Sub

    <Theory>
    <InlineData(Ferramenta.DevExpress)>
    <InlineData(Ferramenta.Interop)>
    Public Sub SetExcelCustomProperties_APropriedadeLeSeDeVolta(tipo As Ferramenta)
        Dim xlsx = OfficeTools.SetExcelCustomProperties(Ficheiros.Xlsx("Folha1", {"Mapa de vendas"}), "mapa.xlsx", Propriedade("Cliente", "ACME"), tipo)

        Assert.Equal("ACME", OfficeTools.GetExcelCustomProperty(xlsx, "Cliente"))
    End Sub

    <Fact>
    Public Sub SetWordCustomProperty_UmNumeroEscreveSeComPontoEmQualquerCultura()
        ' pt-PT writes decimals with a comma, so reading back '1.5' shows the number was stored
        ' with a dot. The original culture is restored whatever the outcome.
        Dim anterior = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-PT")
            Dim docx = OfficeTools.SetWordCustomProperty(Ficheiros.Docx(Paragrafo(Frase)), "Taxa", 1.5, OfficeTools.PropertyTypes.NumberDouble)

            Assert.Equal("1.5", OfficeTools.GetWordCustomProperty(docx, "Taxa"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = anterior
        End Try
    End Sub

    <Fact>
    Public Sub GetWordComments_DevolveOTextoDeCadaComentario()
        ' The two comments get ids 0 and 1 in this order, and they must come back in that same
        ' order.
        Dim docx = ComComentarios(Ficheiros.Docx(Paragrafo(Frase)), "Rever a data", "Confirmar o valor")

        Assert.Equal({"Rever a data", "Confirmar o valor"}, OfficeTools.GetWordComments(docx).ToArray())
    End Sub

    <Fact>
    Public Sub ParseWordContentControls_PreencheOsControlosComAsPropriedadesDoObjeto()
        ' Two tag forms are used. '§Cliente§' is filled from the property Cliente. 'Campos_Cidade'
        ' is filled from the key Cidade of the dictionary property Campos. Each control's '?' must
        ' be replaced by its value.
        Dim docx = Ficheiros.Docx(New W.Paragraph(Controlo("§Cliente§", "?"), Controlo("Campos_Cidade", "?")))
        Dim dados = New With {.Cliente = "ACME", .Campos = New Dictionary(Of String, Object) From {{"Cidade", "Porto"}}}

        Using doc = WordprocessingDocument.Open(New MemoryStream(OfficeTools.ParseWordContentControls(docx, dados)), False)
            Assert.Equal({"ACME", "Porto"}, doc.MainDocumentPart.Document.Body.Descendants(Of W.SdtRun)().Select(Function(c) c.InnerText).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub AdicionaCustomXmlParts_ODocumentoLevaODataSetComoXml()
        Dim ds As New DataSet("Listagem")
        ds.Tables.Add("Cliente").Columns.Add("Nome")
        ds.Tables("Cliente").Rows.Add("ACME")
        Dim esquema As New StringWriter
        ' WriteSchema writes the inline schema ahead of the data. The custom part is expected to
        ' carry the data with root TabelasListagem in the LanletiaListagens namespace, not under
        ' the DataSet's name Listagem.
        ds.WriteXml(esquema, XmlWriteMode.WriteSchema)

        Dim docx = OfficeTools.AdicionaCustomXmlParts(Ficheiros.Docx(Paragrafo(Frase)), esquema.ToString())

        Using doc = WordprocessingDocument.Open(New MemoryStream(docx), False)
            Dim xml = XDocument.Load(doc.MainDocumentPart.CustomXmlParts.Single().GetStream())
            Dim ns As XNamespace = "LanletiaListagens"
            Assert.Equal(ns + "TabelasListagem", xml.Root.Name)
            Assert.Equal("ACME", xml.Root.Element(ns + "Cliente").Element(ns + "Nome").Value)
        End Using
    End Sub

    <Fact>
    Public Sub AppendPDFDocumentsToPDFDocument_JuntaAsPaginasDeAmbos()
        Dim word = OfficeTools.WordToPDF(Docx(Paragrafo(Frase)), "contrato.docx", Ferramenta.DevExpress)
        Dim excel = OfficeTools.ExcelToPDF(Xlsx("Folha1", {"Mapa de vendas"}), "mapa.xlsx", Ferramenta.DevExpress)

        Dim pdf = OfficeTools.AppendPDFDocumentsToPDFDocument(word, excel)

        Assert.Equal(2, PaginasPdf(pdf))
        Assert.Matches(Frase & ".*Mapa de vendas", TextoPdf(pdf))
    End Sub

    <Fact>
    Public Sub InsereDataSourceEmRangesExcel_PreencheORangeEJuntaAsFolhasDosAnexos()
        ' The defined name Dados covers Folha1 A3 to A5. The table of the same name is expected
        ' there, with its column header at A3 and its one row at A4. Each row of Anexos gives a
        ' workbook's bytes and a sheet name, and sheet Extra must show up in the result with its
        ' cell.
        Dim modelo = Xlsx("Folha1", {"Relatório"}, "Dados", "Folha1!$A$3:$A$5")
        Dim ds As New DataSet
        Dim dados = ds.Tables.Add("Dados")
        dados.Columns.Add("Nome")
        dados.Rows.Add("Ana")
        Dim anexos = ds.Tables.Add("Anexos")
        anexos.Columns.Add("Anexo_EXCEL", GetType(Byte()))
        anexos.Columns.Add("Anexo_FOLHAS")
        anexos.Rows.Add(Xlsx("Extra", {"Anexo anual"}), "Extra")

        Dim resultado = Celulas(OfficeTools.InsereDataSourceEmRangesExcel(modelo, ds, ".xlsx"))

        Assert.Equal("Nome", resultado("Folha1!A3"))
        Assert.Equal("Ana", resultado("Folha1!A4"))
        Assert.Equal("Anexo anual", resultado("Extra!A1"))
    End Sub

    <Fact>
    Public Sub ConverteWord2003ParaWord2013_DaUmDocxComOMesmoTexto()
        ' RTF text under a .doc name: the conversion must report the extension .docx and give back
        ' exactly the same text.
        Dim doc2003 = Text.Encoding.ASCII.GetBytes("{\rtf1\ansi " & Frase & "\par}")

        Dim convertido = OfficeTools.ConverteWord2003ParaWord2013(doc2003, "contrato.doc")

        Assert.Equal(".docx", convertido.Item1)
        Using doc = WordprocessingDocument.Open(New MemoryStream(convertido.Item2), False)
            Assert.Equal(Frase, doc.MainDocumentPart.Document.Body.InnerText)
        End Using

        ' A .doc table: each row (cells ending in cell marks, then the row-end mark) is a paragraph of its own.
        Dim tabela = OfficeTools.ConverteWord2003ParaWord2013(Doc97("Item" & ChrW(7) & "Qtd" & ChrW(7) & ChrW(7) & "Mesa" & ChrW(7) & "2" & ChrW(7) & ChrW(7) & Frase & vbCr), "contrato.doc")
        ' In the Doc97 text, each ChrW(7) after a cell's text ends that cell and the extra ChrW(7)
        ' ends the row. Each cell must come back as its text followed by a tab, and the final vbCr
        ' ends the closing paragraph.
        Using doc = WordprocessingDocument.Open(New MemoryStream(tabela.Item2), False)
            Assert.Equal({"Item" & vbTab & "Qtd" & vbTab, "Mesa" & vbTab & "2" & vbTab, Frase},
                         doc.MainDocumentPart.Document.Body.Elements(Of W.Paragraph)().Select(Function(p) String.Concat(p.Descendants().Select(Function(e) If(TypeOf e Is W.TabChar, vbTab, If(TypeOf e Is W.Text, e.InnerText, ""))))).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ConverteExcel2003ParaExcel2013_DaUmXlsxComAsMesmasCelulas()
        ' The .xls is the same one-cell sheet saved through the DevExpress Workbook, so the
        ' converted .xlsx must have Folha1!A1 back.
        Dim convertido = OfficeTools.ConverteExcel2003ParaExcel2013(Xls("Folha1", {"Mapa de vendas"}), "mapa.xls")

        Assert.Equal(".xlsx", convertido.Item1)
        Assert.Equal("Mapa de vendas", Celulas(convertido.Item2)("Folha1!A1"))
    End Sub

    <Fact>
    Public Sub HtmlParaTextoSimples_TiraAsMarcas()
        ' Tags are removed, '&amp;' decodes to '&', and each paragraph becomes its own line. Empty
        ' entries are dropped in the split, so whichever line break is used does not matter.
        Dim texto = DevExpressTools.HtmlParaTextoSimples("<p>Olá <b>mundo</b></p><p>x &amp; y</p>")

        Assert.Equal({"Olá mundo", "x & y"}, texto.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

End Class
