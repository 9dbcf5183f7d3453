''' <summary>Rules that part 004's own code carries: text replace, SQL parameters, field translations, grid layouts.</summary>
Public Class RuleTests

    <Fact>
    Public Sub MyReplace_ReplacesEachWholeMatchOnce()
        ' Matches are taken from left to right without overlap: 'aaaa' holds two non-overlapping
        ' 'aa', giving 'bb'.
        Assert.Equal("bb", FindAndReplaceForm.MyReplace("aaaa", "aa", "b", StringComparison.Ordinal))
        ' With OrdinalIgnoreCase every casing of 'ab' matches, so all three are replaced.
        Assert.Equal("x-x-x", FindAndReplaceForm.MyReplace("ab-AB-Ab", "ab", "x", StringComparison.OrdinalIgnoreCase))
        ' Under Ordinal the lowercase 'ab' is left alone, and the inserted 'ABAB' is not searched
        ' again, so only one replacement is made.
        Assert.Equal("ab-ABAB", FindAndReplaceForm.MyReplace("ab-AB", "AB", "ABAB", StringComparison.Ordinal))
        ' An empty search text returns the input unchanged.
        Assert.Equal("texto", FindAndReplaceForm.MyReplace("texto", "", "z", StringComparison.Ordinal))
    End Sub

    <Fact>
    Public Sub GetParametrosSql_NamesEachUndeclaredVariableOnce()
        ' @total is declared in the script, so it is not a parameter. @Id and @id differ only in
        ' case and are named once, with the first spelling kept. The dot in @cliente.nome becomes
        ' an underscore.
        Dim sql = "declare @total as int" & Environment.NewLine & "select @total = count(*) from Colab where ID = @Id or Nome like @cliente.nome or ID = @id"
        ' The parameters come as (name, type, value) triplets.
        Dim parametros = ExtensibilitySQL.GetParametrosSql(sql, False)
        ' Each parameter is given the type VarChar and an empty value.
        Assert.Equal(New Object() {"@Id", SqlDbType.VarChar, "", "@cliente_nome", SqlDbType.VarChar, ""}, parametros)
    End Sub

    <Fact>
    Public Sub TranslatedField_StoredPerLanguage_ChangedAndDropped()
        ' Removes this module's translations left by earlier runs, so that the reads below see
        ' only rows written by this test.
        Executa("delete from AMS_Descricao_Lingua where Modulo='T13Modulo'")
        ' Only en-GB gets a row in WLanguages; es-ES has none, which is why its description reads
        ' empty below.
        Executa("if not exists (select 1 from WLanguages where Code='en-GB') insert into WLanguages (ID, Descr, Code) values (9131, 'English', 'en-GB')")
        Dim campo As New TranslationBLL.TranslateField With {.ID = "7", .Modulo = "T13Modulo", .Atributo = "Descricao"}
        campo.Translations.Add(New TranslationBLL.TranslatedValues With {.LanguageCode = "en-GB", .Text = "Blue"})
        campo.Translations.Add(New TranslationBLL.TranslatedValues With {.LanguageCode = "es-ES", .Text = "Azul"})
        Assert.False(TranslationBLL.SetTranslateField(Conexao, campo).HasErrors)

        Dim lido = TranslationBLL.GetTranslatedField(Conexao, "7", "T13Modulo", "Descricao")
        Assert.Equal("7", lido.ID)
        ' LanguageDescr comes from the language table: English for en-GB and empty for es-ES. The
        ' strings are sorted, so the order of the read is not relied on.
        Assert.Equal({"en-GB:Blue:English", "es-ES:Azul:"}, lido.Translations.Select(Function(t) $"{t.LanguageCode}:{t.Text}:{t.LanguageDescr}").OrderBy(Function(s) s))
        Assert.Contains(TranslationBLL.GetLanguages(Conexao), Function(l) l.LanguageCode = "en-GB" AndAlso l.LanguageDescr = "English")

        lido.Translations.RemoveAll(Function(t) t.LanguageCode = "es-ES")
        lido.Translations(0).Text = "Navy"
        ' Saving the read object replaces the stored set: the removed es-ES row is not kept, and
        ' en-GB carries the new text.
        Assert.False(TranslationBLL.SetTranslateField(Conexao, lido).HasErrors)
        Assert.Equal({"en-GB:Navy"}, TranslationBLL.GetTranslatedField(Conexao, "7", "T13Modulo", "Descricao").Translations.Select(Function(t) $"{t.LanguageCode}:{t.Text}"))

        ' Saved under a record Id given apart from the field's, then read with AMS_Linguas as the language table (the
        ' constructor sets it for every later call, so WLanguages is set back).
        Assert.False(TranslationBLL.SetTranslateField(Conexao, lido, "8").HasErrors)
        ' In AMS_Linguas the language code is held in Iniciais, and that is what the en-GB
        ' translation is matched against.
        Executa("if not exists (select 1 from AMS_Linguas where CodLingua='2' or Iniciais='en-GB') insert into AMS_Linguas (CodLingua, Descricao, Iniciais) values ('2', 'English', 'en-GB')")
        Dim tabelaLinguas As New TranslationBLL("AMS_Linguas")
        Try
            Assert.Equal({"en-GB:Navy:English"}, TranslationBLL.GetTranslatedField(Conexao, "8", "T13Modulo", "Descricao").Translations.Select(Function(t) $"{t.LanguageCode}:{t.Text}:{t.LanguageDescr}"))
        Finally
            ' Restoring WLanguages in Finally keeps the later calls right even when the assertion
            ' above fails.
            tabelaLinguas = New TranslationBLL("WLanguages")
        End Try
        ' With no field, the record's translations stay when the question is answered No, and go when it is answered Yes.
        Assert.Single(Responde(Sub() Assert.False(TranslationBLL.SetTranslateField(Conexao, Nothing, "8", "T13Modulo", "Descricao").HasErrors), DialogResult.No))
        Assert.NotEmpty(TranslationBLL.GetTranslatedField(Conexao, "8", "T13Modulo", "Descricao").Translations)
        Assert.Single(Responde(Sub() Assert.False(TranslationBLL.SetTranslateField(Conexao, Nothing, "8", "T13Modulo", "Descricao").HasErrors), DialogResult.Yes))
        Assert.Empty(TranslationBLL.GetTranslatedField(Conexao, "8", "T13Modulo", "Descricao").Translations)
    End Sub

    <Fact>
    Public Sub GridLayout_SavedOverwrittenReadAndCleared()
        ' The layout is cleared first, so the Null read below holds even after an earlier run that
        ' failed.
        DropDownLayoutManager.Limpar_Layout(Conexao, 1301, "T13Menu", "grelha")
        Assert.Null(DropDownLayoutManager.GetXML(Conexao, "T13Menu", 1301, "grelha"))

        ' The first save writes both a grid blob and XML; the second save, for the same menu, key
        ' and name, passes no XML.
        DropDownLayoutManager.Gravar_Layout(Conexao, "T13Menu", 1301, "grelha", New Byte() {1, 2}, "<a/>")
        DropDownLayoutManager.Gravar_Layout(Conexao, "T13Menu", 1301, "grelha", New Byte() {3})
        Dim linha = DropDownLayoutManager.GetXML(Conexao, "T13Menu", 1301, "grelha")
        ' The second save overwrote the row instead of adding one: XML is now empty text rather
        ' than '<a/>', and the grid blob is the newer one.
        Assert.Equal("", linha("XML"))
        Assert.Equal(New Byte() {3}, DropDownLayoutManager.GetXMLGrid(Conexao, "T13Menu", 1301, "grelha"))
        ' A different numeric key (1302) finds no row, so rows are told apart by that key.
        Assert.Null(DropDownLayoutManager.GetXML(Conexao, "T13Menu", 1302, "grelha"))

        DropDownLayoutManager.Limpar_Layout(Conexao, 1301, "T13Menu", "grelha")
        ' After clearing, the grid blob read returns Nothing as well.
        Assert.Null(DropDownLayoutManager.GetXMLGrid(Conexao, "T13Menu", 1301, "grelha"))
        Assert.NotEmpty(DropDownLayoutManager.GetResourceMsg(DropDownLayoutManager.enumMsgType.SaveLayout))
    End Sub

End Class
