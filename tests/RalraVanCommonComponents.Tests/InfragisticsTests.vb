Imports Infragistics.Win.UltraWinGrid

''' <summary>Infragistics-based controls: the collaborators' grid.</summary>
<Collection("i15 janelas")>
Public Class InfragisticsTests

    <Fact>
    Public Sub ColabGrid_ShowsTheCollaborators_WithPhotosFiltersAndSelection()
        ' Deleting the three fixed IDs first lets the test run again on the same database, because
        ' the insert below reuses those keys.
        Executa("delete from Colab where ID between 9171 and 9173")
        Dim foto As Byte()
        ' A 16x16 PNG made in memory gives real image bytes for Ana's FotoThumb, so the photo cell
        ' can later be compared byte for byte.
        Using bmp As New Bitmap(16, 16), ms As New MemoryStream
            bmp.Save(ms, Imaging.ImageFormat.Png)
            foto = ms.ToArray()
        End Using
        ' The three rows cover each case asserted below: Ana is active with an e-mail and a photo,
        ' Rui is inactive with neither, and Ines is active with an e-mail but no photo. @p0 is
        ' bound to foto.
        Executa("insert into Colab (ID, Nome, Activo, Email, FotoThumb) values (9171, 'Ana Sousa', 1, 'ana@x.pt', @p0), (9172, 'Rui Paz', 0, NULL, NULL), (9173, 'Ines Dias', 1, 'ines@x.pt', NULL)", foto)
        Using f As New Form, g As New ColabGrid
            f.Controls.Add(g)
            f.Show()
            g.StConnection = Conexao
            g.MostraEmailColaborador = True
            ' FotoThumb is renamed Foto in the query, and the cells are read by that alias, so the
            ' grid's column keys follow the query's column names.
            g.stSQL = "SELECT ID, Nome, FotoThumb Foto, Activo, Email FROM Colab WHERE ID BETWEEN 9171 AND 9173"
            g.Inicia()
            g.ShowAllColabs()
            Dim linhas As New List(Of UltraGridRow)
            ' Each visited row is collected. The callback returns True every time, and the
            ' three-name assertion below expects all three rows.
            g.GoThroughGrid(Function(r)
                                linhas.Add(r)
                                Return True
                            End Function)
            ' Shown by name.
            Assert.Equal({"Ana Sousa - <ana@x.pt>", "Ines Dias - <ines@x.pt>", "Rui Paz"}, linhas.Select(Function(r) CStr(r.Cells("Nome").Value)))
            ' Ana comes first in name order, and her photo comes back unchanged.
            Assert.Equal(foto, DirectCast(linhas(0).Cells("Foto").Value, Byte()))
            ' Rui is third by name and has a NULL FotoThumb, yet his cell still holds a non-empty
            ' byte array, so the grid fills a missing photo with bytes of its own.
            Assert.NotEmpty(DirectCast(linhas(2).Cells("Foto").Value, Byte()))
            ' Activo 1/0 is read back as Boolean in name order: Ana and Ines are active, Rui is
            ' not.
            Assert.Equal({True, True, False}, linhas.Select(Function(r) CBool(r.Cells("Activo").Value)))

            ' Index 2 is the third row in display order (Ana, Ines, Rui), so the selected row is
            ' Rui's and CurrentRow gives ID 9172; the index counts from zero.
            g.SeleccionaLinha(2)
            Assert.Equal(9172L, CLng(g.CurrentRow().Cells("ID").Value))

            ' GridFiltering returns True once the expression is applied to the rows.
            Assert.True(g.GridFiltering("Activo = true"))
            ' The list is emptied so the second walk counts only the rows left after filtering.
            linhas.Clear()
            g.GoThroughGrid(Function(r)
                                linhas.Add(r)
                                Return True
                            End Function)
            ' Two rows remain, Ana and Ines; Rui is filtered out.
            Assert.Equal(2, linhas.Count)
        End Using
    End Sub

    <Fact>
    Public Sub myIGGrid_OpensTheUsersSavedLayout_AndATypedKeyReplacesTheCell()
        ' A new temp folder on each run keeps files from earlier runs from being read. The path
        ' ends in "/" because the later paths are built by appending to it.
        Dim pasta = Path.Combine(Path.GetTempPath(), "igg" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(pasta & "Utilizadores/ana")
        ' The file path is Utilizadores/<user>/<form>_<grid Name>.xml, and "grelha" matches the
        ' grid's Name set below. The file hides Email, sets Nome to 180 wide and turns row
        ' filtering on.
        File.WriteAllText(pasta & "Utilizadores/ana/FrmColab_grelha.xml", "<Layout><Override AllowRowFiltering=""True""/><Band><Column Key=""Email"" Hidden=""True""/><Column Key=""Nome"" Width=""180""/></Band></Layout>")
        Dim dados As New DataTable
        dados.Columns.Add("Nome")
        dados.Columns.Add("Email")
        dados.Rows.Add("Ana", "ana@x.pt")
        ' The second grid, u, on the same data is used only for the RTF editor check at the end.
        Using f As New Form, g As New myIGGrid With {.Name = "grelha", .Alterar = True, .ControlTeclas = True, .Context_Menu = True}, u As New ComponentesVisuais.MyUltraGrid With {.DataSource = dados}
            f.Controls.AddRange({g, u})
            g.DataSource = dados
            f.Show()
            ' The layout saved for the user, form and grid is applied, with the filter row's provider; with no file the layout stays.
            Assert.True(g.AbreConfiguracao(pasta, "ana", "FrmColab", True))
            ' Email hidden and Nome at 180 come straight from the file's Column entries.
            Assert.True(g.DisplayLayout.Bands(0).Columns("Email").Hidden)
            Assert.Equal(180, g.DisplayLayout.Bands(0).Columns("Nome").Width)
            ' With AllowRowFiltering on in the file's Override, the grid ends up with the
            ' UltraGridFilterUIProvider as its filter UI.
            Assert.IsType(Of Infragistics.Win.SupportDialogs.FilterUIProvider.UltraGridFilterUIProvider)(g.DisplayLayout.Override.FilterUIProvider)
            Assert.Equal(Cursors.Help, g.Cursor)
            ' "rui" has no folder, so there is no file to read. The call still returns True, and
            ' ana's layout stays in place, as the next assertion shows.
            Assert.True(g.AbreConfiguracao(pasta, "rui", "FrmColab", True))
            Assert.True(g.DisplayLayout.Bands(0).Columns("Email").Hidden)

            ' With key control, a key typed on a cell not in edit mode replaces its value.
            Dim vista = g.Controls.OfType(Of DataGridView).Single()
            ' The grid holds a DataGridView whose columns carry their UltraGridColumn in Tag. The
            ' current cell is found through that Tag, so it lands on Nome whatever the column
            ' order.
            vista.CurrentCell = vista.Rows(0).Cells(vista.Columns.Cast(Of DataGridViewColumn).Single(Function(c) c.Tag Is g.DisplayLayout.Bands(0).Columns("Nome")).Index)
            ' OnKeyPress is invoked by name through Chama16 with "Z". With ControlTeclas on and
            ' the cell not in edit mode, the key replaces the cell's value.
            Chama16(g, "OnKeyPress", New KeyPressEventArgs("Z"c))
            ' Leaving edit mode commits the typed value to the bound DataTable, which is what the
            ' next assertion reads.
            g.PerformAction(UltraGridAction.ExitEditMode)
            ' "Ana" became "Z", so the key replaced the text rather than appending to it.
            Assert.Equal("Z", dados.Rows(0)("Nome"))

            ' MyAtivaRTFColuna puts a RichTextEditor on the second grid's Nome column as that
            ' column's Editor.
            u.MyAtivaRTFColuna(u.DisplayLayout.Bands(0).Columns("Nome"))
            Assert.IsType(Of Lanletia.QuavaTia.Controls.RichTextEditorCommon.EmbeddableEditors.RichTextEditor)(u.DisplayLayout.Bands(0).Columns("Nome").Editor)
        End Using
    End Sub

    <Fact>
    Public Sub IGFields_SearchAndConsultModes_TakeTheSharedColours()
        ' The colours are Shared on AMS_MyBaseControls, so they apply to every such control. Three
        ' distinct colours let each mode be told apart by BackColor.
        AMS_MyBaseControls.CorPesquisa = Color.LightYellow
        AMS_MyBaseControls.CorConsulta = Color.Gainsboro
        AMS_MyBaseControls.CorNormal = Color.White
        Using f As New Form, t As New myIGTextbox, c As New myIGCombobox
            f.Controls.AddRange({t, c})
            f.Show()
            ' Consult mode makes the textbox read-only and paints it with CorConsulta.
            t.EmConsulta = True
            Assert.True(t.ReadOnly)
            Assert.Equal(Color.Gainsboro, t.BackColor)
            ' Search lifts the length limit, and leaving it gives the limit back.
            t.MaxLength = 10
            ' Search mode clears ReadOnly even though consult mode was set just before, and paints
            ' the box with CorPesquisa.
            t.EmPesquisa = True
            Assert.False(t.ReadOnly)
            Assert.Equal(Color.LightYellow, t.BackColor)
            ' Leaving search paints CorNormal, not CorConsulta, even though EmConsulta was set
            ' earlier.
            t.EmPesquisa = False
            Assert.Equal(Color.White, t.BackColor)
            ' The limit of 10 set before search is back once search ends.
            Assert.Equal(10, t.MaxLength)
            ' On the combobox the search colour goes to Appearance.BackColor rather than
            ' BackColor.
            c.EmPesquisa = True
            Assert.Equal(Color.LightYellow, c.Appearance.BackColor)
        End Using
    End Sub

End Class
