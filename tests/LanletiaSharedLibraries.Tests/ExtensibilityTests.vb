''' <summary>Additional fields (Extensibility) of part 003, through the SQL Server stand-in (rows written by each test).</summary>
Public Class ExtensibilityTests

    ''' <summary>An attribute of the type (its one-letter code) in the module, as GetAttribute reads it.</summary>
    Private Shared Function Atributo(id As Integer, tipo As String, descricao As String, modulo As String, Optional obrigatorio As String = "N", Optional sqlValida As String = Nothing, Optional surveyId As Integer? = Nothing) As Extensibility.Attribute
        ' Deletes the values, history and module links before the attribute itself, so a rerun
        ' with the same id starts empty.
        Executa("delete from DL_Extensibility_Fields where AttributeId=@p0; delete from DL_Extensibility_FieldsHistory where AttributeId=@p0; delete from AMS_AtributosModulo where CodAtributo=@p0; delete from AMS_Atributos where CodAtributo=@p0", id)
        ' Links the attribute to the module with Fixo 0, Ordem 1 and Ln 1. Optional arguments left
        ' as Nothing reach the table as NULL, because Executa turns them into DBNull.
        Executa("insert into AMS_Atributos (CodAtributo, Descricao, TipoAtributo, Obrigatorio, SQLValida, SurveyID) values (@p0, @p1, @p2, @p3, @p4, @p5); insert into AMS_AtributosModulo (CodAtributo, CodModulo, Fixo, Ordem, Ln) values (@p0, @p6, 0, 1, 1)",
                id, descricao, tipo, obrigatorio, sqlValida, surveyId, modulo)
        ' Reads the attribute back through the library, so the tests use it as the library sees
        ' it.
        Return Extensibility.GetAttribute(Conexao, id)
    End Function

    ''' <summary>The messages of the result and the exceptions behind them.</summary>
    Private Shared Function Erros(resultado As BError) As String
        ' Puts each exception on its own line after the messages, for assertion failure text.
        Return resultado.GetErrorsAsString() & String.Concat(resultado.Excecoes.Select(Function(e) vbLf & e.ToString()))
    End Function

    Private Shared Sub SemErros(resultado As BError)
        Assert.False(resultado.HasErrors(), Erros(resultado))
    End Sub

    ''' <summary>
    ''' Sets only the text value. The image gallery test sets ValorObj on the returned object
    ''' itself.
    ''' </summary>
    Private Shared Function Valor(atributo As Extensibility.Attribute, texto As String) As Extensibility.AttributeValue
        Return New Extensibility.AttributeValue(atributo) With {.Valor = texto}
    End Function

    <Fact>
    Public Sub SetAttributeAndGroup_AreReadBackWithDescriptionsTypesAndModules()
        ' Registers T_DEF as an active module type, which the list attribute below also uses as
        ' its item source.
        Executa("delete from AMS_AtribTiposModulos where Modulo='T_DEF'; insert into AMS_AtribTiposModulos (Modulo, Ativo, [Description]) values ('T_DEF', 1, 'Teste')")
        Configura("CentralConfiguracoes", "SincronizaComIDsBase", "N")
        ' Group members are deleted before their groups, and module links before attributes, so
        ' runs do not pile up rows.
        Executa("delete from AMS_AtributosGrupo where IDGrupo in (select IDGrupo from AMS_GruposAtributos where TipoGrupo='T_DEF'); delete from AMS_GruposAtributos where TipoGrupo='T_DEF'")
        Executa("delete from AMS_AtributosModulo where CodModulo='T_DEF'; delete from AMS_Atributos where Descricao='t_def cor'")
        ' A List attribute takes its items from SQL. The SQLValueMember and SQLDisplayMember
        ' columns both appear in that query.
        Dim novo As New Extensibility.Attribute With {.Descricao = "t_def cor", .Type = Extensibility.Attribute.enumType.List, .SQL = "select Modulo, [Description] from AMS_AtribTiposModulos",
            .SQLValueMember = "Modulo", .SQLDisplayMember = "Description", .Mandatory = True}
        novo.Modules.Add(New Extensibility.Attribute.Module With {.CodModulo = "T_DEF", .Order = 3})
        Dim gravado = Extensibility.SetAttribute(Conexao, 1, 1, novo)
        SemErros(gravado)

        Dim lido = Extensibility.GetAttributes(Conexao, New Extensibility.Attribute.Filter With {.ModuleName = "T_DEF"}).Single()
        ' For a List attribute the stored TipoAtributo is "S". The description, type and Mandatory
        ' flag come back as saved.
        Assert.Equal(("t_def cor", "S", Extensibility.Attribute.enumType.List, True), (lido.Descricao, lido.TipoAtributo, lido.Type, lido.Mandatory))
        Assert.Equal(("T_DEF", CType(3, Integer?)), (lido.Modules.Single().CodModulo, lido.Modules.Single().Order))
        ' Stores an English translation keyed by the attribute id as text, which the Cultura "en"
        ' read returns instead of the saved description.
        Executa("delete from AMS_Descricao_Lingua where CodRegisto=@p0; insert into AMS_Descricao_Lingua (CodRegisto, Atributo, Modulo, CodLingua, DescricaoTxt) values (@p0, 'Descricao', 'ManuAtributos', 'en', 't_def colour')", CStr(lido.Id))
        Assert.Equal("t_def colour", Extensibility.GetAttributes(Conexao, New Extensibility.Attribute.Filter With {.ModuleName = "T_DEF", .Cultura = "en"}).Single().Descricao)
        ' A range from Id-1 to Id+1 must still return this one attribute.
        Assert.Equal(lido.Id, Extensibility.GetAttributes(Conexao, New Extensibility.Attribute.Filter With {.ModuleName = "T_DEF", .FromId = lido.Id - 1, .ToId = lido.Id + 1}).Single().Id)

        Dim grupo As New Extensibility.Group With {.Descricao = "t_def grupo", .TipoGrupo = "T_DEF"}
        grupo.Attributes.Add(New Extensibility.Group.Attribute With {.CodAtributo = lido.Id, .Descricao = lido.Descricao, .ValorDefault = "T_DEF"})
        SemErros(Extensibility.SetGroup(Conexao, 1, 1, grupo))
        Dim lidoGrupo = Extensibility.GetGroups(Conexao, New Extensibility.Group.Filter With {.ModuleName = "T_DEF"}).Single()
        Assert.Equal(("t_def grupo", "T_DEF", lido.Id, "T_DEF"), (lidoGrupo.Descricao, lidoGrupo.TipoGrupo, lidoGrupo.Attributes.Single().CodAtributo, lidoGrupo.Attributes.Single().ValorDefault))
        ' A range starting at the group's own id finds the group, so the lower bound is inclusive.
        Assert.Equal(lidoGrupo.IDGrupo, Extensibility.GetGroups(Conexao, New Extensibility.Group.Filter With {.ModuleName = "T_DEF", .FromId = lidoGrupo.IDGrupo, .ToId = lidoGrupo.IDGrupo + 1}).Single().IDGrupo)
    End Sub

    <Fact>
    Public Sub SetAttributesValues_ChangedValueIsSaved_AndBothValuesAreInItsHistory()
        Const utilizador = 97100
        ' The user row gives the history entries a user name to show.
        Executa("delete from Utilizadores where ID=@p0; insert into Utilizadores (ID, [Login], Nome) values (@p0, 't_ext_hist', 't_ext_hist')", utilizador)
        Dim cor = Atributo(97101, "T", "Cor", "T_HIST")
        SemErros(Extensibility.SetAttributesValues(Conexao, utilizador, "T_HIST", "K1", {Valor(cor, "azul")}.ToList()))
        ' The second save for the same module and key replaces 'azul' with 'verde'.
        Dim gravado = Extensibility.SetAttributesValues(Conexao, utilizador, "T_HIST", "K1", {Valor(cor, "verde")}.ToList())
        SemErros(gravado)

        Assert.Equal(("verde", "K1"), Extensibility.GetAttributesValues(Conexao, "T_HIST", "K1").Select(Function(v) (v.Valor, v.Key)).Single())
        ' GetOnlyAttributesValues is expected to return the description with no value.
        Assert.Equal(("Cor", Nothing), Extensibility.GetOnlyAttributesValues(Conexao, "T_HIST", "K1").Select(Function(v) (v.Descricao, v.Valor)).Single())
        Dim historico = Extensibility.GetAttributes(Conexao, New Extensibility.Attribute.Filter With {.Id = 97101, .ModuleName = "T_HIST", .KeyValue = "K1", .LoadHistory = True}).Single().AttributeHistory
        ' The history keeps both saved values, in save order.
        Assert.Equal({"azul", "verde"}, historico.Select(Function(h) h.Value))
        Assert.All(historico, Sub(h)
                                  Assert.Equal("t_ext_hist", h.UserName)
                                  ' Each entry is stamped at save time, checked here as within
                                  ' five minutes of now.
                                  Assert.True(Math.Abs((h.Date - Now).TotalMinutes) < 5)
                              End Sub)
    End Sub

    <Fact>
    Public Sub SetAttributesValues_RefusesAnEmptyMandatoryValue_AndShowsTheValidationSqlError()
        ' "S" marks the attribute as mandatory.
        Dim obrigatorio = Atributo(97201, "T", "Lote", "T_VAL", "S")
        ' The validation SQL raises an error when the value starts with x, so "x1" fails and "a1"
        ' passes.
        Dim validado = Atributo(97202, "T", "Codigo", "T_VAL", sqlValida:="if '[@valor]' like 'x%' raiserror('Codigo invalido', 16, 1)")

        Dim vazio = Extensibility.SetAttributesValues(Conexao, 1, "T_VAL", "K1", {Valor(obrigatorio, ""), Valor(validado, "a1")}.ToList())
        ' An empty mandatory value is refused with this exact message, naming the attribute's
        ' description.
        Assert.Equal("O atributo Lote é obrigatório.", vazio.GetErrorsAsString().Trim())

        Dim invalido = Extensibility.SetAttributesValues(Conexao, 1, "T_VAL", "K1", {Valor(obrigatorio, "L1"), Valor(validado, "x1")}.ToList())
        Assert.Contains("codigo invalido", invalido.GetErrorsAsString())
        ' Neither refused save wrote anything, not even the value that was valid.
        Assert.Equal(0, CInt(Executa("select count(1) from DL_Extensibility_Fields where Module='T_VAL'")))

        SemErros(Extensibility.SetAttributesValues(Conexao, 1, "T_VAL", "K1", {Valor(obrigatorio, "L1"), Valor(validado, "a1")}.ToList()))
        ' One row per attribute once both values pass.
        Assert.Equal(2, CInt(Executa("select count(1) from DL_Extensibility_Fields where Module='T_VAL'")))
    End Sub

    <Fact>
    Public Sub SqlAttribute_QueryRunsWithItsParameters_AndItsColumnsAreChecked()
        Executa("delete from AMS_AtribTiposModulos where Modulo in ('T_SQL', 'T_SQL2', 'T_SQX'); insert into AMS_AtribTiposModulos (Modulo, Ativo, [Description]) values ('T_SQL', 1, 'Um'), ('T_SQL2', 1, 'Dois'), ('T_SQX', 1, 'Outro')")
        ' The query takes a @Prefixo parameter, which VerificaSQL and Items must both be able to
        ' supply or run.
        Const consulta = "select Modulo, [Description] from AMS_AtribTiposModulos where Modulo like @Prefixo order by Modulo"
        Assert.True(Extensibility.VerificaSQL(Conexao, consulta, "Modulo", "Description"))
        ' The check fails because the query has no Nome column.
        Assert.False(Extensibility.VerificaSQL(Conexao, consulta, "Modulo", "Nome"))

        Dim lista = Atributo(97301, "S", "Modulos", "T_SQL")
        ' The SQL is written straight to the table and the attribute is read again, so the object
        ' carries it.
        Executa("update AMS_Atributos set [SQL]=@p0 where CodAtributo=97301", consulta)
        lista = Extensibility.GetAttribute(Conexao, 97301)
        ' Prefixo 'T_SQL%' matches T_SQL and T_SQL2 but not T_SQX. Ordering by Modulo gives the
        ' descriptions Um, then Dois.
        Dim itens = lista.Items(New List(Of Extensibility.ItemFilter) From {New Extensibility.ItemFilter With {.Name = "Prefixo", .Type = SqlDbType.VarChar, .Value = "T_SQL%"}})
        Assert.Equal({"Um", "Dois"}, itens.AsEnumerable().Select(Function(r) CStr(r(lista.SQLDisplayMember))))
    End Sub

    <Fact>
    Public Sub DeleteAttribute_RefusedWhileAValueUsesIt()
        Dim usado = Atributo(97401, "T", "Usado", "T_DEL")
        SemErros(Extensibility.SetAttributesValues(Conexao, 1, "T_DEL", "K1", {Valor(usado, "v")}.ToList()))

        ' While a value for it exists, deleting the attribute is refused as a warning, and its row
        ' stays.
        Dim recusado = Extensibility.DeleteAttribute(Conexao, 1, 1, 97401)
        Assert.True("Não é possível apagar o atributo, porque está a ser usado." = recusado.GetErrorsAsString(BError.enumErrorType.Warning).Trim(), Erros(recusado))
        Assert.Equal(1, CInt(Executa("select count(1) from AMS_Atributos where CodAtributo=97401")))

        ' Deleting the key's values first lets the attribute be deleted.
        SemErros(Extensibility.DeleteAttributesValues(Conexao, "T_DEL", "K1"))
        SemErros(Extensibility.DeleteAttribute(Conexao, 1, 1, 97401))
        Assert.Equal(0, CInt(Executa("select count(1) from AMS_Atributos where CodAtributo=97401")))
    End Sub

    <Fact>
    Public Sub ImageGallery_ImagesAreSavedUnderTheAttributeKey_AndDeletedWhenTheGalleryIsEmptied()
        Dim galeria = Atributo(97501, "P", "Fotos", "T_GAL")
        Dim fotos = New List(Of Interfaces.Multimedia.IMultimedia) From {New Controladores.Multimedia With {.Nome = "frente", .Photo = {1, 2, 3}}}
        Executa("delete from AMS_Multimedia where [Key]='97501-T_GAL-K1'")

        ' The text value is left empty. The images travel in ValorObj.
        Dim imagens = Valor(galeria, Nothing)
        imagens.ValorObj = fotos
        SemErros(Extensibility.SetAttributesValues(Conexao, 1, "T_GAL", "K1", {imagens}.ToList()))
        ' The field keeps only a key built as attribute id, module and record key: 97501, T_GAL
        ' and K1 give 97501-T_GAL-K1.
        Assert.Equal("97501-T_GAL-K1", CStr(Executa("select Value from DL_Extensibility_Fields where AttributeId=97501")))
        ' The image bytes are stored under that key, with the image's name.
        Assert.Equal({1, 2, 3}, CType(Executa("select Photo from AMS_Multimedia where ModuloID=20074 and [Key]='97501-T_GAL-K1' and Nome='frente'"), Byte()).Select(Function(b) CInt(b)))

        imagens.ValorObj = Nothing
        ' Saving with no images empties the gallery and deletes its stored images.
        SemErros(Extensibility.SetAttributesValues(Conexao, 1, "T_GAL", "K1", {imagens}.ToList()))
        Assert.Equal(0, CInt(Executa("select count(1) from AMS_Multimedia where [Key]='97501-T_GAL-K1'")))
    End Sub

    <Fact>
    Public Sub SurveyAttribute_WithoutTheSurveyAssembly_TheSaveIsRefusedAndNothingIsWritten()
        ' An "I" attribute is tied to survey 5.
        Dim inquerito = Atributo(97601, "I", "Satisfacao", "T_INQ", surveyId:=5)
        Dim texto = Atributo(97602, "T", "Nota", "T_INQ")

        Dim gravado = Extensibility.SetAttributesValues(Conexao, 1, "T_INQ", "K1", {Valor(texto, "n"), Valor(inquerito, Nothing)}.ToList())

        ' The error names the assembly the survey attribute needs.
        Assert.Contains("Lanletia.GalveTor.QMS.Modules", Erros(gravado))
        ' The text value in the same save is not written either: the whole save is refused.
        Assert.Equal(0, CInt(Executa("select count(1) from DL_Extensibility_Fields where Module='T_INQ'")))
    End Sub

End Class
