''' <summary>Part 003's smaller jobs: users list, CRUD rules, event aggregator, HTTP client and the uncertainty rules.</summary>
Public Class HelperTests

    <Fact>
    Public Sub Users_GetUsers_ReadsTheAuditUsers()
        Executa("delete from AuditLogUsers where Id=901; insert into AuditLogUsers (Id, Name) values (901, 'Auditora')")
        ' GetUsers reads its users from AuditLogUsers.
        Assert.Contains(Users.GetUsers(Conexao, New Users.User.Filter), Function(u) u.ID = 901 AndAlso u.Name = "Auditora")
    End Sub

    <Fact>
    Public Sub Users_GetUsers_AUserWithoutName_FailsAsBErrorException()
        Executa("delete from AuditLogUsers where Id=902; insert into AuditLogUsers (Id, Name) values (902, NULL)")
        ' Any user with no name makes every GetUsers call throw. The Finally removes the row, so
        ' the listing in other tests is not broken by it.
        Try
            Assert.Throws(Of Exceptions.BErrorException)(Function() Users.GetUsers(Conexao, New Users.User.Filter))
        Finally
            Executa("delete from AuditLogUsers where Id=902")
        End Try
    End Sub

    ''' <summary>
    ''' A record that allows every operation, so none of them is refused on that ground.
    ''' </summary>
    Public Class Ensaio
        Implements IUpdatable
        Public Property Codigo As Integer
        Public Property Descricao As String
        Public ReadOnly Property AllowNew As Boolean = True Implements IUpdatable.AllowNew
        Public ReadOnly Property AllowRemove As Boolean = True Implements IUpdatable.AllowRemove
        Public ReadOnly Property AllowUpdate As Boolean = True Implements IUpdatable.AllowUpdate
    End Class

    Public Class FiltroEnsaio
        Implements IFiltro
        Public Property CarregaDetalhes As Boolean Implements IFiltro.CarregaDetalhes
        Public Property CarregaTodosOsCampos As Boolean Implements IFiltro.CarregaTodosOsCampos
        Public Property Cultura As String Implements IFiltro.Cultura
    End Class

    ''' <summary>Rules over a list standing for the table.</summary>
    Public Class RegrasEnsaio
        Inherits RegrasBase(Of Ensaio, FiltroEnsaio, Integer)

        ''' <summary>
        ''' The list plays the table. The loaders return copies (Copia), so edits to RegistoAtual
        ''' reach the list only through GravaRegisto.
        ''' </summary>
        Public ReadOnly Tabela As New List(Of Ensaio)

        Public Sub New()
            MyBase.New("", 1, 1, 1, 1, New FiltroEnsaio())
        End Sub

        Private Function Copia(codigo As Integer) As Ensaio
            Return Tabela.Where(Function(e) e.Codigo = codigo).Select(Function(e) New Ensaio With {.Codigo = e.Codigo, .Descricao = e.Descricao}).FirstOrDefault()
        End Function

        Protected Overrides Function CarregaRegistoAtual(chave As Integer) As Ensaio
            Return Copia(chave)
        End Function

        Protected Overrides Function AtualizaRegistoAtual() As Ensaio
            Return Copia(RegistoAtual.Codigo)
        End Function

        Protected Overrides Function CarregaRegistos(filtro As FiltroEnsaio) As List(Of Ensaio)
            Return Tabela.OrderBy(Function(e) e.Codigo).Select(Function(e) Copia(e.Codigo)).ToList()
        End Function

        Protected Overrides Function NovoRegisto() As Ensaio
            ' The next code is the highest existing code plus one. On an empty list DefaultIfEmpty
            ' gives 0, so the first code is 1, and codes 1 and 2 lead to 3.
            Return New Ensaio With {.Codigo = Tabela.Select(Function(e) e.Codigo).DefaultIfEmpty().Max() + 1}
        End Function

        Protected Overrides Function GravaRegisto() As BError
            ' Saving removes the old row with the same code and adds the current object in its
            ' place.
            Tabela.RemoveAll(Function(e) e.Codigo = RegistoAtual.Codigo)
            Tabela.Add(RegistoAtual)
            Return New BError
        End Function

        Protected Overrides Function ApagaRegisto() As BError
            Tabela.RemoveAll(Function(e) e.Codigo = RegistoAtual.Codigo)
            Return New BError
        End Function
    End Class

    <Fact>
    Public Sub RegrasBase_CreatesEditsAndDeletesRecords()
        Dim regras As New RegrasEnsaio()
        ' The three records get codes 1, 2 and 3.
        For Each descricao In {"pH", "Cloro", "Turvação"}
            regras.ExecutaOperacao(EnumOperacao.Novo, 0)
            Assert.Equal(enumModo.Novo, regras.ModoAtual)
            regras.RegistoAtual.Descricao = descricao
            Assert.True(regras.ExecutaOperacao(EnumOperacao.Gravar, 0).HasNoErrors)
        Next
        Assert.Equal(enumModo.Consultar, regras.ModoAtual)

        regras.ExecutaOperacao(EnumOperacao.Pesquisar, 0)
        ' A new search starts again from its first record.
        regras.MudaPosicao(EnumPosicao.Ultimo)
        ' The second search starts again from the first record, so Seguinte lands on code 2 and
        ' not past the last.
        regras.ExecutaOperacao(EnumOperacao.Pesquisar, 0)
        regras.MudaPosicao(EnumPosicao.Seguinte)
        Assert.Equal(2, regras.RegistoAtual.Codigo)
        regras.ExecutaOperacao(EnumOperacao.Alterar, 2)
        Assert.Equal(enumModo.Alterar, regras.ModoAtual)
        regras.RegistoAtual.Descricao = "Cloro livre"
        regras.ExecutaOperacao(EnumOperacao.Gravar, 2)
        Assert.Equal("Cloro livre", regras.Tabela.Single(Function(e) e.Codigo = 2).Descricao)

        ' Absolute position 1 is the second record (code 2), which the next step deletes, leaving
        ' codes 1 and 3.
        regras.MudaPosicao(EnumPosicao.Absoluta, 1)
        Assert.True(regras.ExecutaOperacao(EnumOperacao.Apagar, 0).HasNoErrors)
        Assert.Equal({1, 3}, regras.Tabela.Select(Function(e) e.Codigo))
        ' After the delete, the current record moves to the next remaining record, code 3.
        Assert.Equal(3, regras.RegistoAtual.Codigo)
        Assert.Equal(enumModo.Consultar, regras.ModoAtual)
    End Sub

    <Fact>
    Public Sub RegrasBase_QuickSearchOfAMissingKey_WarnsAndClearsTheRecord()
        Dim regras As New RegrasEnsaio()
        regras.Tabela.Add(New Ensaio With {.Codigo = 1, .Descricao = "pH"})
        regras.ExecutaOperacao(EnumOperacao.PesquisaRapida, 1)
        Assert.Equal(enumModo.Consultar, regras.ModoAtual)

        ' A key with no record gives a warning and clears the mode, the current record and the
        ' list.
        Dim resultado = regras.ExecutaOperacao(EnumOperacao.PesquisaRapida, 9)

        Assert.Equal("Registo não encontrado.", resultado.GetErrorsAsString(BError.enumErrorType.Warning))
        Assert.Equal(enumModo.Nulo, regras.ModoAtual)
        Assert.Null(regras.RegistoAtual)
        Assert.Empty(regras.Registos)
    End Sub

    Public Class AmostraRecebida
        Inherits EventArgs
        Public Property Codigo As Integer
    End Class

    <Fact>
    Public Sub EventAggregator_PublishReachesEachSubscriberOfThatType()
        Dim recebidos As New List(Of String)
        ' Both handlers of AmostraRecebida and one of another type are registered on the shared
        ' instance.
        EventAggregatorController.Instance.Register(Of AmostraRecebida)(Sub(s, e) recebidos.Add($"a:{s}:{e.Codigo}"))
        EventAggregatorController.Instance.Register(Of AmostraRecebida)(Sub(s, e) recebidos.Add($"b:{s}:{e.Codigo}"))
        EventAggregatorController.Instance.Register(Of ProgressEventArgs)(Sub(s, e) recebidos.Add("progresso"))

        EventAggregatorController.Instance.Publish("balcão", New AmostraRecebida With {.Codigo = 17})

        ' Only the AmostraRecebida handlers run, in registration order, each given the sender and
        ' the code.
        Assert.Equal({"a:balcão:17", "b:balcão:17"}, recebidos)
    End Sub

    Public Class Amostra
        Public Property Codigo As Integer
        Public Property Descricao As String
    End Class

    <Fact>
    Public Sub HttpClientWrapper_Get_ReadsTheJsonIntoData()
        Dim pedidos As New List(Of String)
        ' Each request's path and query are recorded, so the test can check the URL the wrapper
        ' built.
        Using servidor As New HttpStandIn(Function(uri)
                                              pedidos.Add(uri.PathAndQuery)
                                              Return "{""Codigo"":7,""Descricao"":""Água da rede""}"
                                          End Function)
            ' The base address ends in "/api/" and the path is relative, so they combine to
            ' /api/amostras/7.
            Dim resposta = New HttpClientWrapper(Of Amostra)($"http://127.0.0.1:{servidor.Porta}/api/", "Bearer t0k3n").Get("amostras/7")

            Assert.Equal(HttpStatusCode.OK, resposta.StatusCode)
            Assert.False(resposta.Errors.HasErrors)
            Assert.Equal("Água da rede", resposta.Data.Descricao)
            Assert.Equal({"/api/amostras/7"}, pedidos)
        End Using
    End Sub

    <Fact>
    Public Sub HttpClientWrapper_DeleteOfAMissingRecord_GivesTheStatusAndBodyAsError()
        Using servidor As New HttpStandIn(Function(uri) "{""erro"":""inexistente""}") With {.Estado = HttpStatusCode.NotFound}
            Dim resposta = New HttpClientWrapper(Of Amostra)($"http://127.0.0.1:{servidor.Porta}/api/", "Bearer t0k3n").Delete("amostras/8")

            Assert.Equal(HttpStatusCode.NotFound, resposta.StatusCode)
            Assert.True(resposta.Errors.HasErrors)
            ' For an error, Errors holds the status name followed directly by the response body.
            Assert.Equal("NotFound{""erro"":""inexistente""}", resposta.Errors.Errors)
        End Using
        ' An error body that is not JSON is given as text with the status.
        Using servidor As New HttpStandIn(Function(uri) "Erro interno") With {.Estado = HttpStatusCode.InternalServerError}
            Dim resposta = New HttpClientWrapper(Of Amostra)($"http://127.0.0.1:{servidor.Porta}/api/", "Bearer t0k3n").Get("amostras/9")
            Assert.Equal("InternalServerErrorErro interno", resposta.Errors.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub UncertaintyDecisionRules_EachListedRuleMapsToTheEnumOfItsNumber()
        Dim regras = UncertaintyDecisionRulesService.GetUncertaintyDecisionRules()
        ' The list holds four rules with distinct descriptions.
        Assert.Equal(4, regras.Select(Function(r) r.Description).Distinct().Count())
        For Each regra In regras
            ' Each listed Identifier, converted to the enum and back to Integer, gives the same
            ' number.
            Assert.Equal(regra.Identifier, CInt(UncertaintyDecisionRulesService.GetUncertaintyDecisionRule(regra.Identifier)))
        Next
    End Sub

End Class
