''' <summary>
''' The files the tests work on, made with the Open XML SDK (the .xls saved through the DevExpress Workbook), and readers of the results (Open XML SDK, PdfPig).
''' </summary>
Public Module Ficheiros

    Public Const Frase As String = "O contrato de fornecimento foi assinado em Lisboa."

    Public Function Docx(ParamArray elementos As OpenXmlElement()) As Byte()
        Dim ms As New MemoryStream
        Using doc = WordprocessingDocument.Create(ms, WordprocessingDocumentType.Document)
            doc.AddMainDocumentPart().Document = New W.Document(New W.Body(elementos))
        End Using
        Return ms.ToArray()
    End Function

    Public Function Paragrafo(texto As String) As W.Paragraph
        Return New W.Paragraph(New W.Run(New W.Text(texto)))
    End Function

    ''' <summary>An inline content control tagged tag, holding texto.</summary>
    Public Function Controlo(tag As String, texto As String) As W.SdtRun
        Return New W.SdtRun(New W.SdtProperties(New W.Tag With {.Val = tag}), New W.SdtContentRun(New W.Run(New W.Text(texto))))
    End Function

    ''' <summary>One sheet whose column A holds textos; nomeDefinido, when given, names the range referencia.</summary>
    Public Function Xlsx(folha As String, textos As String(), Optional nomeDefinido As String = Nothing, Optional referencia As String = Nothing) As Byte()
        Dim ms As New MemoryStream
        Using doc = SpreadsheetDocument.Create(ms, SpreadsheetDocumentType.Workbook)
            Dim livro = doc.AddWorkbookPart()
            Dim parte = livro.AddNewPart(Of WorksheetPart)()
            Dim dados As New S.SheetData
            For i = 0 To textos.Length - 1
                dados.AppendChild(New S.Row(New S.Cell(New S.InlineString(New S.Text(textos(i)))) With {.CellReference = "A" & (i + 1), .DataType = S.CellValues.InlineString}) With {.RowIndex = CUInt(i + 1)})
            Next
            parte.Worksheet = New S.Worksheet(dados)
            livro.Workbook = New S.Workbook(New S.Sheets(New S.Sheet With {.Id = livro.GetIdOfPart(parte), .SheetId = 1UI, .Name = folha}))
            If nomeDefinido IsNot Nothing Then
                livro.Workbook.AppendChild(New S.DefinedNames(New S.DefinedName(referencia) With {.Name = nomeDefinido}))
            End If
        End Using
        Return ms.ToArray()
    End Function

    ''' <summary>A copy of docx with one comment per text.</summary>
    Public Function ComComentarios(docx As Byte(), ParamArray textos As String()) As Byte()
        Dim ms As New MemoryStream
        ms.Write(docx, 0, docx.Length)
        Using doc = WordprocessingDocument.Open(ms, True)
            doc.MainDocumentPart.AddNewPart(Of WordprocessingCommentsPart)().Comments =
                New W.Comments(textos.Select(Function(t, i) New W.Comment(Paragrafo(t)) With {.Id = i.ToString(), .Author = "Teste"}))
        End Using
        Return ms.ToArray()
    End Function

    ''' <summary>A copy of xlsx whose (only) sheet prints the footer, in Excel's header/footer codes.</summary>
    Public Function ComRodape(xlsx As Byte(), rodape As String) As Byte()
        Dim ms As New MemoryStream
        ms.Write(xlsx, 0, xlsx.Length)
        Using doc = SpreadsheetDocument.Open(ms, True)
            doc.WorkbookPart.WorksheetParts.Single().Worksheet.AppendChild(New S.HeaderFooter(New S.OddFooter(rodape)))
        End Using
        Return ms.ToArray()
    End Function

    ''' <summary>The same sheet as Xlsx, saved as an Excel 97-2003 workbook.</summary>
    Public Function Xls(folha As String, textos As String()) As Byte()
        Using livro As New DevExpress.Spreadsheet.Workbook
            livro.LoadDocument(Xlsx(folha, textos))
            Return livro.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xls)
        End Using
    End Function

    ''' <summary>A Word 97-2003 binary document (NPOI's compound file) whose main text is texto, 8-bit, in one piece.</summary>
    Public Function Doc97(texto As String) As Byte()
        Dim palavra = New Byte(&H400 + texto.Length - 1) {}, tabela = New Byte(20) {}
        BitConverter.GetBytes(CUShort(&H200)).CopyTo(palavra, &HA)          ' the piece table is in 1Table
        BitConverter.GetBytes(texto.Length).CopyTo(palavra, &H4C)           ' ccpText
        Text.Encoding.GetEncoding(1252).GetBytes(texto).CopyTo(palavra, &H400)
        tabela(0) = 2                                                       ' Clx: Pcdt of one piece, cp 0 to ccpText
        BitConverter.GetBytes(16).CopyTo(tabela, 1)
        BitConverter.GetBytes(texto.Length).CopyTo(tabela, 9)
        BitConverter.GetBytes(&H40000000 Or (&H400 * 2)).CopyTo(tabela, 15)
        Dim fs As New NPOI.POIFS.FileSystem.POIFSFileSystem()
        fs.CreateDocument(New MemoryStream(palavra), "WordDocument")
        fs.CreateDocument(New MemoryStream(tabela), "1Table")
        Dim ms As New MemoryStream
        fs.WriteFileSystem(ms)
        Return ms.ToArray()
    End Function

    ''' <summary>The text of every cell, keyed "Sheet!A1".</summary>
    Public Function Celulas(xlsx As Byte()) As Dictionary(Of String, String)
        Dim resultado As New Dictionary(Of String, String)
        Using doc = SpreadsheetDocument.Open(New MemoryStream(xlsx), False)
            Dim livro = doc.WorkbookPart
            Dim partilhados = livro.SharedStringTablePart?.SharedStringTable.Elements(Of S.SharedStringItem)().ToList()
            For Each folha In livro.Workbook.Descendants(Of S.Sheet)()
                For Each c In CType(livro.GetPartById(folha.Id), WorksheetPart).Worksheet.Descendants(Of S.Cell)()
                    Dim texto As String = c.CellValue?.Text
                    If c.DataType IsNot Nothing AndAlso c.DataType.Value = S.CellValues.SharedString Then
                        texto = partilhados(CInt(texto)).InnerText
                    ElseIf c.InlineString IsNot Nothing Then
                        texto = c.InlineString.InnerText
                    End If
                    resultado(folha.Name.Value & "!" & c.CellReference.Value) = texto
                Next
            Next
        End Using
        Return resultado
    End Function

    ''' <summary>The text of every page in the order it was drawn, pages one space apart.</summary>
    Public Function TextoPdf(pdf As Byte()) As String
        Using doc = UglyToad.PdfPig.PdfDocument.Open(pdf)
            Return String.Join(" ", doc.GetPages().Select(Function(p) p.Text))
        End Using
    End Function

    Public Function PaginasPdf(pdf As Byte()) As Integer
        Using doc = UglyToad.PdfPig.PdfDocument.Open(pdf)
            Return doc.NumberOfPages
        End Using
    End Function

    Public Function Propriedade(nome As String, valor As Object) As List(Of OfficeTools.CustomProperty)
        Return New List(Of OfficeTools.CustomProperty) From {New OfficeTools.CustomProperty(nome, valor, OfficeTools.PropertyTypes.Text)}
    End Function

End Module
