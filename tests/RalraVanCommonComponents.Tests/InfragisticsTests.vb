Imports Infragistics.Win.UltraWinGrid

''' <summary>Infragistics-based controls: the collaborators' grid.</summary>
<Collection("i15 janelas")>
Public Class InfragisticsTests

    <Fact>
    Public Sub ColabGrid_ShowsTheCollaborators_WithPhotosFiltersAndSelection()
        Executa("delete from Colab where ID between 9171 and 9173")
        Dim foto As Byte()
        Using bmp As New Bitmap(16, 16), ms As New MemoryStream
            bmp.Save(ms, Imaging.ImageFormat.Png)
            foto = ms.ToArray()
        End Using
        Executa("insert into Colab (ID, Nome, Activo, Email, FotoThumb) values (9171, 'Ana Sousa', 1, 'ana@x.pt', @p0), (9172, 'Rui Paz', 0, NULL, NULL), (9173, 'Ines Dias', 1, 'ines@x.pt', NULL)", foto)
        Using f As New Form, g As New ColabGrid
            f.Controls.Add(g)
            f.Show()
            g.StConnection = Conexao
            g.MostraEmailColaborador = True
            g.stSQL = "SELECT ID, Nome, FotoThumb Foto, Activo, Email FROM Colab WHERE ID BETWEEN 9171 AND 9173"
            g.Inicia()
            g.ShowAllColabs()
            Dim linhas As New List(Of UltraGridRow)
            g.GoThroughGrid(Function(r)
                                linhas.Add(r)
                                Return True
                            End Function)
            ' Shown by name.
            Assert.Equal({"Ana Sousa - <ana@x.pt>", "Ines Dias - <ines@x.pt>", "Rui Paz"}, linhas.Select(Function(r) CStr(r.Cells("Nome").Value)))
            Assert.Equal(foto, DirectCast(linhas(0).Cells("Foto").Value, Byte()))
            Assert.NotEmpty(DirectCast(linhas(2).Cells("Foto").Value, Byte()))
            Assert.Equal({True, True, False}, linhas.Select(Function(r) CBool(r.Cells("Activo").Value)))

            g.SeleccionaLinha(2)
            Assert.Equal(9172L, CLng(g.CurrentRow().Cells("ID").Value))

            Assert.True(g.GridFiltering("Activo = true"))
            linhas.Clear()
            g.GoThroughGrid(Function(r)
                                linhas.Add(r)
                                Return True
                            End Function)
            Assert.Equal(2, linhas.Count)
        End Using
    End Sub

    <Fact>
    Public Sub IGFields_SearchAndConsultModes_TakeTheSharedColours()
        AMS_MyBaseControls.CorPesquisa = Color.LightYellow
        AMS_MyBaseControls.CorConsulta = Color.Gainsboro
        AMS_MyBaseControls.CorNormal = Color.White
        Using f As New Form, t As New myIGTextbox, c As New myIGCombobox
            f.Controls.AddRange({t, c})
            f.Show()
            t.EmConsulta = True
            Assert.True(t.ReadOnly)
            Assert.Equal(Color.Gainsboro, t.BackColor)
            t.EmPesquisa = True
            Assert.False(t.ReadOnly)
            Assert.Equal(Color.LightYellow, t.BackColor)
            t.EmPesquisa = False
            Assert.Equal(Color.White, t.BackColor)
            c.EmPesquisa = True
            Assert.Equal(Color.LightYellow, c.Appearance.BackColor)
        End Using
    End Sub

End Class
