Imports DevExpress.XtraGrid.Views.Grid

''' <summary>MyDXGrid's jobs: rows shown, exports written as files, SQL-defined columns, totals, find and replace.</summary>
<Collection("i15 janelas")>
Public Class GridTests

    ''' <summary>
    ''' Valor is 10.5, 20 and 4, so the filter "[Valor] &gt; 5" later keeps Ana and Bruno and drops
    ''' Carla.
    ''' </summary>
    Private Shared Function Tabela() As DataTable
        Dim t As New DataTable("Pessoas")
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("Nome", GetType(String))
        t.Columns.Add("Valor", GetType(Decimal))
        t.Rows.Add(1, "Ana", 10.5D)
        t.Rows.Add(2, "Bruno", 20D)
        t.Rows.Add(3, "Carla", 4D)
        Return t
    End Function

    ''' <summary>
    ''' StConnection is set before DataSource, and the form is shown last so the grid has its data
    ''' when it is created.
    ''' </summary>
    Private Shared Function Grelha(form As Form, dados As Object) As MyDXGrid
        Dim g As New MyDXGrid With {.Dock = DockStyle.Fill, .StConnection = Conexao}
        form.Controls.Add(g)
        g.DataSource = dados
        form.Show()
        Return g
    End Function

    <Fact>
    Public Sub Grid_ShowsRows_AndExportsEachFormatToAFile()
        Using f As New Form
            Dim g = Grelha(f, Tabela())
            Dim v = DirectCast(g.MainView, GridView)
            Assert.Equal(3, v.DataRowCount)
            ' The columns follow the DataTable's column order.
            Assert.Equal({"ID", "Nome", "Valor"}, v.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn).Select(Function(c) c.FieldName))
            v.FocusedRowHandle = 1
            Assert.Equal("Bruno", v.GetFocusedRowCellValue("Nome"))
            ' Ctrl+C copies the selected row's cells; more than one cell, so with the captions (SetBaseConfiguration's copy rule).
            v.ClearSelection()
            v.SelectRow(1)
            Dim quadro = g.Controls.OfType(Of DataGridView).Single()
            ' Ctrl+C goes through the protected OnKeyDown. The three selected cells give a caption
            ' line and then the values, with 20D written as "20".
            Chama16(quadro, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.C))
            Assert.Equal("ID" & vbTab & "Nome" & vbTab & "Valor" & Environment.NewLine & "2" & vbTab & "Bruno" & vbTab & "20", Clipboard.GetText())
            ' "Exportar grelha expandida" writes the selected rows, in a sheet named after the grid's view.
            Dim expandida = g.TrataDataSetParaExportar().Tables(0)
            ' Only the selected row is exported, with every value as text.
            Assert.Equal({"2", "Bruno", "20"}, expandida.Rows.Cast(Of DataRow).Single().ItemArray)
            ' The filter is set before exporting, so each file must contain Bruno and not Carla.
            v.ActiveFilterString = "[Valor] > 5"
            Assert.Equal(2, v.DataRowCount)

            Dim pasta = Path.Combine(Path.GetTempPath(), "i15grid")
            Directory.CreateDirectory(pasta)
            For Each ext In {".csv", ".html", ".txt", ".rtf"}
                Dim ficheiro = Path.Combine(pasta, "grelha" & ext)
                ' The old file is deleted first, so whatever is read back was written by this
                ' Export.
                File.Delete(ficheiro)
                g.Export(ficheiro)
                Dim texto = File.ReadAllText(ficheiro)
                Assert.Contains("Bruno", texto)
                Assert.DoesNotContain("Carla", texto)
            Next
            ' These binary formats are only checked for a size above 100 bytes.
            For Each ext In {".xlsx", ".xls", ".pdf", ".mht"}
                Dim ficheiro = Path.Combine(pasta, "grelha" & ext)
                File.Delete(ficheiro)
                g.Export(ficheiro)
                Assert.True(New FileInfo(ficheiro).Length > 100, ext)
            Next
            ' An xlsx file is a zip archive. One of its parts under xl/ must hold the text
            ' "Bruno".
            Using zip = IO.Compression.ZipFile.OpenRead(Path.Combine(pasta, "grelha.xlsx"))
                Dim partilhadas = zip.Entries.Where(Function(e) e.FullName.StartsWith("xl/")).Select(Function(e) New StreamReader(e.Open()).ReadToEnd())
                Assert.Contains(partilhadas, Function(x) x.Contains("Bruno"))
            End Using
            ' An unknown extension writes nothing.
            g.Export(Path.Combine(pasta, "grelha.zzz"))
            ' An unknown extension produces no file at all.
            Assert.False(File.Exists(Path.Combine(pasta, "grelha.zzz")))
        End Using
    End Sub

    <Fact>
    Public Sub SqlColumn_FilledForEveryRowByOneBatch()
        Executa("delete from Colab where ID in (9151, 9152)")
        Executa("insert into Colab (ID, Nome, Activo) values (9151, 'Sra. Uma', 1), (9152, 'Sr. Dois', 1)")
        Dim t As New DataTable
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("Ref", GetType(String))
        ' The rows are out of ID order (9152, 9151, 1), so the expected names show each value was
        ' matched by ID, not by row position. The third row expects an empty value.
        t.Rows.Add(9152, "b")
        t.Rows.Add(9151, "a")
        t.Rows.Add(1, "c")
        Using f As New Form
            Dim g = Grelha(f, t)
            Dim v = DirectCast(g.MainView, GridView)
            Dim c = v.Columns.AddField("AmbSql_nome")
            c.UnboundType = DevExpress.Data.UnboundColumnType.String
            c.Visible = True
            ' The Tag is JSON holding the query, whose @ID comes from each row's ID column, and
            ' the flag for automatic reload.
            c.Tag = "{""Query"":""select Nome from Colab where ID = @ID and 'x' <> 'y'"",""RecarregarDadosAutomatico"":true}"
            g.RecarregarColunasSQLAutomaticas(v)
            Assert.Equal({"Sr. Dois", "Sra. Uma", ""}, Enumerable.Range(0, 3).Select(Function(i) CStr(v.GetRowCellValue(i, "AmbSql_nome"))))
        End Using
    End Sub

    <Fact>
    Public Sub FindAndReplace_ReplacesInTheValueColumn()
        Dim t As New DataTable
        t.Columns.Add("Key", GetType(String))
        t.Columns.Add("Value", GetType(String))
        t.Rows.Add("a", "Casa azul")
        t.Rows.Add("b", "AZUL")
        t.Rows.Add("c", "verde")
        Using f As New Form
            Dim g = Grelha(f, t)
            Using dlg As New FindAndReplaceForm(DirectCast(g.MainView, GridView))
                dlg.Show()
                ' Replace All ignores case and matches inside values: "Casa azul" becomes "Casa
                ' roxo" and "AZUL" becomes "roxo".
                dlg.Controls.Find("textLocalizar", True)(0).Text = "azul"
                dlg.Controls.Find("textSubstituir", True)(0).Text = "roxo"
                DirectCast(dlg.Controls.Find("buttonReplaceAll", True)(0), Button).PerformClick()
                ' Whole values only, letter case aside.
                t.Rows.Add("d", "VERDE")
                t.Rows.Add("e", "verde claro")
                ' With whole values only, "verde" and "VERDE" become "cinza", and "verde claro" is
                ' left alone.
                DirectCast(dlg.Controls.Find("checkPalavraCompleta", True)(0), DevExpress.XtraEditors.CheckEdit).Checked = True
                dlg.Controls.Find("textLocalizar", True)(0).Text = "verde"
                dlg.Controls.Find("textSubstituir", True)(0).Text = "cinza"
                DirectCast(dlg.Controls.Find("buttonReplaceAll", True)(0), Button).PerformClick()
                ' Any part of a value: Replace from a row with no match goes on to the next match, Find All selects every
                ' match, and Find after the last row starts again at the first.
                DirectCast(dlg.Controls.Find("checkPalavraCompleta", True)(0), DevExpress.XtraEditors.CheckEdit).Checked = False
                Dim vista = DirectCast(g.MainView, GridView)
                ' MultiSelect lets Find All select several rows at once.
                vista.OptionsSelection.MultiSelect = True
                vista.ClearSelection()
                vista.SelectRow(0)
                dlg.Controls.Find("textLocalizar", True)(0).Text = "claro"
                dlg.Controls.Find("textSubstituir", True)(0).Text = "escuro"
                ' Row 0 has no "claro", so Replace moves on to row 4 and changes it to "verde
                ' escuro".
                DirectCast(dlg.Controls.Find("buttonReplace", True)(0), Button).PerformClick()
                dlg.Controls.Find("textLocalizar", True)(0).Text = "cinza"
                DirectCast(dlg.Controls.Find("buttonFindAll", True)(0), Button).PerformClick()
                ' Rows 2 and 3 hold "cinza" after the whole-value replace.
                Assert.Equal({2, 3}, vista.GetSelectedRows())
                vista.ClearSelection()
                vista.SelectRow(4)
                dlg.Controls.Find("textLocalizar", True)(0).Text = "roxo"
                DirectCast(dlg.Controls.Find("buttonFind", True)(0), Button).PerformClick()
                ' Find from row 4, the last row, wraps around to row 0, "Casa roxo".
                Assert.Equal(0, vista.FocusedRowHandle)
            End Using
            Assert.Equal({"Casa roxo", "roxo", "cinza", "cinza", "verde escuro"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Value"))))
        End Using
    End Sub

    <Fact>
    Public Sub PrintPreview_WatermarkKeptWithTheLayout()
        ' The module's saved layouts are removed and a new user is made, so the first grid starts
        ' with no layout.
        Executa("delete from DL_Layouts where ModuleName='T15Impressao'")
        Dim utilizador = NovoUtilizador("t15impressao", "x")
        ' preview opens the print preview from the grid's menu. It returns the watermark text
        ' shown there, then sets "CONFIDENCIAL" and closes the preview.
        Dim preview = Function(g As MyDXGrid) As String
                          Dim marca As String = Nothing
                          LayoutTests.Responde(Of DevExpress.XtraPrinting.Preview.PrintPreviewFormEx)(
                              Sub(p)
                                  marca = p.PrintingSystem.Watermark.Text
                                  p.PrintingSystem.Watermark.Text = "CONFIDENCIAL"
                                  p.Close()
                              End Sub)
                          Dim item As New DevExpress.Utils.Menu.DXMenuCheckItem With {.Tag = New MyDXGrid.MenuColumnInfo(MyDXGrid.MenuColumnInfo.enumOperation.PrintPreview, Nothing, Nothing)}
                          ' A menu item tagged with the PrintPreview operation is passed straight
                          ' to the grid's click handler, without any popup menu.
                          g.OnIssueMenuItemClick(item, EventArgs.Empty)
                          Return marca
                      End Function
        Using f = LayoutTests.Janela()
            Dim g = Grelha(f, Tabela())
            g.AtivaConfiguracaoLayouts(Conexao, "T15Impressao", "", utilizador)
            ' The first grid has no watermark. If returns "" when the text is Nothing.
            Assert.Equal("", If(preview(g), ""))
            ' SaveLayout stores the watermark set in the preview together with the layout.
            g.SaveLayout()
        End Using
        Using f = LayoutTests.Janela()
            Dim g = Grelha(f, Tabela())
            g.AtivaConfiguracaoLayouts(Conexao, "T15Impressao", "", utilizador)
            ' A new grid with the same module and user loads that layout, and the watermark comes
            ' back.
            Assert.Equal("CONFIDENCIAL", preview(g))
        End Using
    End Sub

End Class
