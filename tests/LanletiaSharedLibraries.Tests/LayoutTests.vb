''' <summary>Screen layouts of part 003 (LayoutManager), through the SQL Server stand-in.</summary>
Public Class LayoutTests

    ''' <summary>
    ''' Saves a layout for the given user under the test module and property, then returns the same
    ''' object. The later assertions compare against its Id, so SetLayout is expected to fill that
    ''' Id in.
    ''' </summary>
    Private Shared Function Grava(utilizador As Integer, descricao As String, Optional paraTodos As Boolean = False) As LayoutManager.Layout
        Dim layout As New LayoutManager.Layout With {.Description = descricao, .ModuleName = "T6Layout", .Property = "grelha", .Value = "<xml/>",
            .BinaryValue = New Byte() {1, 2, 3}, .VisibleForAll = paraTodos}
        Assert.True(LayoutManager.SetLayout(Conexao, utilizador, layout).HasNoErrors)
        Return layout
    End Function

    <Fact>
    Public Sub Layouts_SavedListedMadeDefaultAndDeleted()
        ' Clears rows left by earlier runs. The link rows go first because they point at the
        ' layouts through LayoutId.
        Executa("delete from DL_LayoutUsers where LayoutId in (select Id from DL_Layouts where ModuleName='T6Layout'); delete from DL_Layouts where ModuleName='T6Layout'")
        Dim proprio = Grava(6201, "Meu")
        Dim partilhado = Grava(6202, "Para todos", paraTodos:=True)
        ' A private layout of user 6202, which user 6201 must not see in the list below.
        Grava(6202, "Só do outro")
        Dim filtro As New LayoutManager.Layout.Filter With {.ModuleName = "T6Layout", .Property = "grelha"}

        Dim visiveis = LayoutManager.GetLayouts(Conexao, 6201, filtro)
        ' User 6201 sees their own layout and the one shared with all, but not the other user's
        ' private one. Both sides are sorted because list order is not under test here.
        Assert.Equal({partilhado.Id, proprio.Id}.OrderBy(Function(i) i), visiveis.Select(Function(l) l.Id).OrderBy(Function(i) i))
        Assert.Equal(New Byte() {1, 2, 3}, visiveis.Single(Function(l) l.Id = proprio.Id).BinaryValue)

        ' A layout read from the list carries no print options; saving it again keeps the stored ones.
        proprio.ValorBinarioOpcoesImpressao = New Byte() {9}
        Assert.True(LayoutManager.SetLayout(Conexao, 6201, proprio).HasNoErrors)
        Assert.True(LayoutManager.SetLayout(Conexao, 6201, visiveis.Single(Function(l) l.Id = proprio.Id)).HasNoErrors)
        Assert.Equal(New Byte() {9}, LayoutManager.GetValorBinarioOpcoesImpressaoLayouts(Conexao, 6201, New LayoutManager.Layout.Filter With {.Id = proprio.Id}))

        ' Marking the layout as the default for 6201 puts it at the head of the list, which the
        ' next read checks.
        Assert.True(LayoutManager.DefinirLayoutPrefedinido(Conexao, 6201, proprio.Id, True).HasNoErrors)
        Dim primeiro = LayoutManager.GetLayouts(Conexao, 6201, filtro).First()
        Assert.Equal(proprio.Id, primeiro.Id)
        Assert.True(primeiro.DefaultParaUtilizador(6201))

        ' After the owner deletes it, only the shared layout is left visible.
        Assert.True(LayoutManager.DeleteLayout(Conexao, 6201, primeiro).HasNoErrors)
        Assert.Equal({partilhado.Id}, LayoutManager.GetLayouts(Conexao, 6201, filtro).Select(Function(l) l.Id))
    End Sub

    <Fact>
    Public Sub DeleteLayout_OfAnotherUser_IsRefused()
        Dim alheio = Grava(6203, "Alheio")
        ' A delete by another user comes back as a warning, and the layout can still be read by
        ' its owner.
        Assert.Contains("outro utilizador", LayoutManager.DeleteLayout(Conexao, 6204, alheio).GetErrorsAsString(BError.enumErrorType.Warning))
        Assert.NotNull(LayoutManager.GetLayout(Conexao, 6203, alheio.Id))
    End Sub

End Class
