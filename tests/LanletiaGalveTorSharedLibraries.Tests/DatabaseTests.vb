' The SQL Server stand-in keeps a rolled-back transaction's rows when another session wrote after it, so the
' database tests run one at a time.
<Collection("BaseDados")>
Public Class DatabaseTests

    Private Shared Function ParametroTemplate(templateId As Integer) As Object()
        Dim parametros As Object() = Nothing
        DBHelper.LimpaParametros(parametros)
        DBHelper.AdicionaParametros(parametros, "@TemplateId", SqlDbType.Int, templateId)
        Return parametros
    End Function

    ''' <summary>
    ''' Inserts one language row with the fixed subject 'Assunto' and text 'Texto'. When a
    ''' transaction is given, the insert runs inside it and stays only if that transaction commits.
    ''' Otherwise it runs through the connection string Ligacao on its own.
    ''' </summary>
    Private Shared Sub InsereLingua(templateId As Integer, codigo As String, Optional transacao As SqlTransaction = Nothing)
        Dim parametros = ParametroTemplate(templateId)
        DBHelper.AdicionaParametros(parametros, "@LanguageCode", SqlDbType.VarChar, codigo)
        Const sql = "insert into WNotifTemplateLanguages (TemplateId, LanguageCode, Subject, Template, UtCriacao, DataCriacao, UtAlt, DataAlt) values (@TemplateId, @LanguageCode, 'Assunto', 'Texto', 1, getdate(), 1, getdate())"
        If transacao Is Nothing Then
            DBHelper.ExecuteUpdate(Ligacao, sql, parametros)
        Else
            DBHelper.ExecuteUpdate(transacao, sql, parametros)
        End If
    End Sub

    ''' <summary>
    ''' Reads a template's rows back as 'code:subject' strings sorted by LanguageCode. For example,
    ''' rows pt and en, both with subject Assunto, give {"en:Assunto", "pt:Assunto"}. The tests
    ''' compare whole arrays in order, so the order by clause matters.
    ''' </summary>
    Private Shared Function Linguas(templateId As Integer) As String()
        Dim ds = DBHelper.ExecuteDataSet(Ligacao, "select LanguageCode, Subject from WNotifTemplateLanguages where TemplateId = @TemplateId order by LanguageCode", ParametroTemplate(templateId))
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) $"{r("LanguageCode")}:{r("Subject")}").ToArray()
    End Function

    <Fact>
    Public Sub Reads_ReturnTheRowsThatTheParametersSelect()
        Dim templateId = NumeroUnico()
        InsereLingua(templateId, "en")
        InsereLingua(templateId, "pt")
        ' The row under templateId + 1 must be filtered out by the @TemplateId parameter, so both
        ' the read and the count see only the two rows of templateId.
        InsereLingua(templateId + 1, "pt")

        Assert.Equal({"en:Assunto", "pt:Assunto"}, Linguas(templateId))
        Assert.Equal(2, CInt(DBHelper.ExecuteScalar(Ligacao, "select count(*) from WNotifTemplateLanguages where TemplateId = @TemplateId", ParametroTemplate(templateId))))

        ' This one array, now also holding @LanguageCode = 'pt', serves two queries. Equality
        ' picks the single pt row, and inequality in the reader leaves only 'en'.
        Dim parametros = ParametroTemplate(templateId)
        DBHelper.AdicionaParametros(parametros, "@LanguageCode", SqlDbType.VarChar, "pt")
        Dim ds As New DataSet
        ' The test expects the rows in a table named by the last argument, which is how the
        ' assertion finds them.
        DBHelper.FillDataSet(Ligacao, "select * from WNotifTemplateLanguages where TemplateId = @TemplateId and LanguageCode = @LanguageCode", parametros, ds, "Linguas")
        Assert.Equal(templateId, CInt(ds.Tables("Linguas").Rows.Cast(Of DataRow).Single()("TemplateId")))

        Dim codigos As New List(Of String)
        Using leitor = DBHelper.ExecuteReader(Ligacao, "select LanguageCode from WNotifTemplateLanguages where TemplateId = @TemplateId and LanguageCode <> @LanguageCode", parametros)
            While leitor.Read()
                codigos.Add(leitor.GetString(0))
            End While
        End Using
        Assert.Equal({"en"}, codigos.ToArray())

        ' Closing a reader read in a transaction leaves the transaction's connection open for its commit.
        Dim transacao = DBHelper.CreateTransactedConnection(Ligacao)
        ' The reader's Using ends before Commit, because SqlClient refuses to commit while a data
        ' reader is still open on the connection. The outer Using then closes the transaction's
        ' connection after the commit.
        Using ligacaoDaTransacao = transacao.Connection
            Using leitor = DBHelper.ExecuteReader(transacao, "select LanguageCode from WNotifTemplateLanguages where TemplateId = @TemplateId", ParametroTemplate(templateId))
                Assert.True(leitor.Read())
            End Using
            transacao.Commit()
        End Using
    End Sub

    <Fact>
    Public Sub Writes_InsertAndGetIDReturnsTheNewRow_AndANewConnectionReadsItBack()
        ' The GUID makes this row's subject unique, so the final read can only match the row
        ' inserted here.
        Dim assunto = "Assunto " & Guid.NewGuid().ToString("N")
        Dim parametros As Object() = Nothing
        DBHelper.LimpaParametros(parametros)
        DBHelper.AdicionaParametros(parametros, "@Assunto", SqlDbType.VarChar, assunto)
        ' InsertAndGetID is expected to return the new row's ID. The update then targets that ID,
        ' and its count of exactly 1 shows the ID names a real row.
        Dim id = DBHelper.InsertAndGetID(Ligacao, "insert into WNotif (Assunto, Mensagem, DataEnt, DataEnv, DataProc, ErrorMsg, ErrorCount, Enviado, AccountID, Tipo) values (@Assunto, '', getdate(), getdate(), getdate(), '', 0, 1, 0, 3)", parametros)

        ' The array is cleared and refilled, so the update and the later select share @ID and
        ' @ErrorMsg. The select just leaves @ErrorMsg unused.
        DBHelper.LimpaParametros(parametros)
        DBHelper.AdicionaParametros(parametros, "@ID", SqlDbType.Int, id)
        DBHelper.AdicionaParametros(parametros, "@ErrorMsg", SqlDbType.VarChar, "alterado")
        Assert.Equal(1, DBHelper.ExecuteUpdate(Ligacao, "update WNotif set ErrorMsg = @ErrorMsg where ID = @ID", parametros))

        Dim ds As New DataSet
        DBHelper.FillDataSet(Ligacao, "select Assunto, ErrorMsg from WNotif where ID = @ID", parametros, ds, "WNotif")
        Dim linha = ds.Tables("WNotif").Rows.Cast(Of DataRow).Single()
        Assert.Equal({assunto, "alterado"}, {CStr(linha("Assunto")), CStr(linha("ErrorMsg"))})
    End Sub

    <Fact>
    Public Sub DataAdapter_UpdatesARowAndInsertsARow()
        Dim templateId = NumeroUnico()
        InsereLingua(templateId, "pt")
        Dim ds As New DataSet
        Dim da As SqlDataAdapter = Nothing
        ' The adapter is set up for the same table name the fill then uses, and da.Update later
        ' writes that table's changes through it.
        DBHelper.SetDataAdapter(Ligacao, da, ds, "WNotifTemplateLanguages")
        DBHelper.FillDataSet(Ligacao, "select * from WNotifTemplateLanguages where TemplateId = @TemplateId", ParametroTemplate(templateId), ds, "WNotifTemplateLanguages")

        Dim tabela = ds.Tables("WNotifTemplateLanguages")
        ' One row is changed and one is added, so Update must issue one UPDATE and one INSERT.
        tabela.Rows(0)("Subject") = "Assunto alterado"
        Dim nova = tabela.NewRow()
        ' CObj on the first tuple's value makes the array's second element type Object, so the
        ' strings, integers and dates that follow all fit.
        For Each valor In {("TemplateId", CObj(templateId)), ("LanguageCode", "en"), ("Subject", "Subject"), ("Template", "Text"), ("UtCriacao", 2), ("DataCriacao", Date.Now), ("UtAlt", 2), ("DataAlt", Date.Now)}
            nova(valor.Item1) = valor.Item2
        Next
        tabela.Rows.Add(nova)

        ' The adapter's commands are moved onto the transaction. No Using owns the transaction's
        ' connection, so it is closed by hand after the commit.
        Dim transacao = DBHelper.CreateTransactedConnection(Ligacao)
        Dim ligacaoAdapter = transacao.Connection
        DBHelper.SetDataAdapterTransaction(da, transacao)
        da.Update(ds)
        transacao.Commit()
        ligacaoAdapter.Close()

        ' Sorted by code, the added en row comes before the updated pt row.
        Assert.Equal({"en:Subject", "pt:Assunto alterado"}, Linguas(templateId))
    End Sub

    <Fact>
    Public Sub DataAdapter_RefusesToOverwriteARowChangedMeanwhile()
        Dim templateId = NumeroUnico()
        InsereLingua(templateId, "pt")
        Dim ds As New DataSet
        Dim da As SqlDataAdapter = Nothing
        DBHelper.SetDataAdapter(Ligacao, da, ds, "WNotifTemplateLanguages")
        DBHelper.FillDataSet(Ligacao, "select * from WNotifTemplateLanguages where TemplateId = @TemplateId", ParametroTemplate(templateId), ds, "WNotifTemplateLanguages")

        ' This update comes from another session after the fill, so the row no longer matches the
        ' original values the adapter holds. The test expects the adapter's update to find no row
        ' and throw DBConcurrencyException.
        DBHelper.ExecuteUpdate(Ligacao, "update WNotifTemplateLanguages set Subject = 'Outro', UtAlt = 9 where TemplateId = @TemplateId", ParametroTemplate(templateId))
        ds.Tables("WNotifTemplateLanguages").Rows(0)("Subject") = "Meu"

        Dim transacao = DBHelper.CreateTransactedConnection(Ligacao)
        Dim ligacaoAdapter = transacao.Connection
        DBHelper.SetDataAdapterTransaction(da, transacao)
        Assert.Throws(Of DBConcurrencyException)(Sub() da.Update(ds))
        ' Rolling back after the failure leaves the other session's 'Outro' as the stored subject.
        transacao.Rollback()
        ligacaoAdapter.Close()

        Assert.Equal({"pt:Outro"}, Linguas(templateId))
    End Sub

    <Fact>
    Public Sub ContextoBaseDados_GravaCommits_AndReverteRollsBack()
        Dim templateId = NumeroUnico()
        ' Grava commits the pt insert made in the first context. Reverte undoes the en insert made
        ' in the second, so only pt is read back.
        Dim gravado As New ContextoBaseDados(Ligacao)
        InsereLingua(templateId, "pt", gravado.TransacaoSql)
        gravado.Grava()

        Dim revertido As New ContextoBaseDados(Ligacao)
        InsereLingua(templateId, "en", revertido.TransacaoSql)
        revertido.Reverte()

        Assert.Equal({"pt:Assunto"}, Linguas(templateId))
        ' revertido is disposed only after the read, once its transaction has already been
        ' reverted.
        revertido.Dispose()
    End Sub

    <Fact>
    Public Sub GetDataHoraAtual_ReturnsTheServersClock()
        Using ligacaoDireta As New SqlConnection(Ligacao)
            ligacaoDireta.Open()
            ' The server clock is read first on the same connection. GetDataHoraAtual, reading
            ' within a transaction, must then give a time from one second before to five seconds
            ' after that first reading.
            Dim doServidor = CDate(New SqlCommand("select getdate()", ligacaoDireta).ExecuteScalar())
            Dim transacao = ligacaoDireta.BeginTransaction()

            Dim lida = BUtils.GetDataHoraAtual(transacao)

            transacao.Rollback()
            Assert.InRange(lida, doServidor.AddSeconds(-1), doServidor.AddSeconds(5))
        End Using
    End Sub

    <Fact>
    Public Sub FailingStatement_ReachesTheCallerWithTheServersMessage()
        ' RAISERROR with severity 16 reaches the caller as a SqlException. BError files the error
        ' raised with state 1 as a validation message carrying the server's text. It files the one
        ' raised with state 2 as a SQLException error and not as a validation error.
        Dim validacao = Assert.Throws(Of SqlException)(Sub() DBHelper.ExecuteUpdate(Ligacao, "RAISERROR('O campo Nome é obrigatório.', 16, 1)"))
        Dim erro As New BError(validacao)
        Assert.Equal({"O campo Nome é obrigatório."}, erro.GetErrorsAsList(BError.enumErrorType.Validate).ToArray())

        Dim falha As New BError(Assert.Throws(Of SqlException)(Sub() DBHelper.ExecuteUpdate(Ligacao, "RAISERROR('Falha na base de dados.', 16, 2)")))
        Assert.False(falha.HasErrors(BError.enumErrorType.Validate))
        Assert.True(falha.HasErrors(BError.enumErrorType.SQLException))
    End Sub

End Class
