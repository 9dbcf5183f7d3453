''' <summary>Part 004's audit dialogs on 003's audit log.</summary>
Public Class AuditTests

    ''' <summary>
    ''' The Registo element and its NodeKey produce the diff form's label, which
    ''' DiffForm_ShowsEachTablesValuesBeforeAndAfter expects as "Registo | 16102".
    ''' </summary>
    Private Const Consulta As String = "select '<Sector><Registo><NodeKey>' + cast(@Id as varchar(10)) + '</NodeKey><Descr>' + @Descr + '</Descr></Registo></Sector>'"

    ''' <summary>A Sector row changed from 'Antes' to 'Depois' once for each reason given, audited as 003 does it.</summary>
    Private Shared Function Alterado(id As Integer, ParamArray motivos() As String) As (Config As AuditLog.Configuration, Chaves As List(Of AuditLog.Configuration.Key))
        ' AskMandatory and DetailedChanges are set so each audit stores a reason and the row's
        ' values before and after, which the grid assertions read.
        Dim config As New AuditLog.Configuration With {.ModuleName = "T16Audit", .ModuleEntry = "Sector", .Description = "Sectores", .TableName = "Sector",
            .Query = Consulta, .ReasonInput = AuditLog.Configuration.enumReasonInput.AskMandatory, .DetailedChanges = True}
        Assert.True(AuditLog.SetConfiguration(Conexao, 1, config).HasNoErrors)
        ' The configuration is read back after saving, so the tests work with the stored
        ' configuration rather than the local object.
        config = AuditLog.GetConfiguration(Conexao, 1, "T16Audit", "Sector")
        ' Earlier audit rows for this key are removed, so counts stay exact on reruns: two rows
        ' for two reasons, and Single() in the diff test. The key text has the form "[Id:16101]",
        ' which the history form also shows.
        Executa("delete from AuditLog where Keys=@p0", $"[Id:{id}]")
        Dim chaves As New List(Of AuditLog.Configuration.Key) From {New AuditLog.Configuration.Key("Id", id, GetType(Integer))}
        For Each motivo In motivos
            ' Each pass resets the row to 'Antes', so every audited change is Antes to Depois,
            ' even on the second pass.
            Executa("delete from Sector where Id=@p0; insert into Sector (Id, Descr) values (@p0, 'Antes')", id)
            Using cn As New SqlConnection(Conexao)
                cn.Open()
                Dim tran = cn.BeginTransaction()
                Dim servico As New AuditLogServico(tran, 1, chaves, config)
                ' The pre-audit runs inside the transaction before the update, so it captures the
                ' 'Antes' state.
                servico.SetPreAuditoria(AuditLog.Audit.enumOperation.Change)
                Using cmd As New SqlCommand("update Sector set Descr='Depois' where Id=@Id", cn, tran)
                    cmd.Parameters.AddWithValue("@Id", id)
                    cmd.ExecuteNonQuery()
                End Using
                ' The post-audit runs after the update in the same transaction and stores the
                ' reason as a manual audit.
                Assert.True(servico.SetPosAuditoria(New AuditoriaDetalhe(motivo, AuditLog.Audit.enumMode.Manual)).HasNoErrors)
                ' Without this commit, the update and its audit rows would be discarded when the
                ' connection is disposed.
                tran.Commit()
            End Using
        Next
        Return (config, chaves)
    End Function

    <Fact>
    Public Sub HistoryForm_ShowsTheRecordsChangeWithItsReasonAndValues()
        ' Changed twice: the newest change, listed first and selected, shows its details.
        Dim alteracao = Alterado(16101, "Primeira revisão", "Correção do nome")
        Using form As New AuditHistoryForm With {.StConnection = Conexao, .CurrentUser = 1}
            Mostra16(form)
            form.LoadAuditLogs(alteracao.Config, alteracao.Chaves)
            Dim historico = Membro16(form, "AuditHistory1")
            Assert.Equal("Correção do nome", Membro16(historico, "txtReason").EditValue)
            Assert.Equal("[Id:16101]", Membro16(historico, "txtKeys").Text)
            Assert.Equal(2, Membro16(historico, "grdAuditsView").RowCount)
            ' The change per table: one grid with the row before and the row after.
            Dim grelha = DirectCast(Membro16(historico, "txtFlowLayout"), Control).Controls(0).Controls.OfType(Of MyDXGrid).Single()
            Dim tabela = DirectCast(grelha.DataSource, DataTable)
            ' The rows are sorted by Descr, so the check does not depend on the order of the
            ' before and after rows.
            Assert.Equal({"Antes", "Depois"}, tabela.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Descr"))).OrderBy(Function(x) x))

            ' Filters: the search button (shown on request) reloads through the form with the reason typed.
            form.AllowSearch = True
            historico.ShowSearchButton = True
            ' "outro motivo" appears in neither reason, so the search finds no rows.
            Membro16(historico, "txtReasonFilter").EditValue = "outro motivo"
            Membro16(historico, "btnPesquisar").PerformClick()
            Assert.Equal(0, Membro16(historico, "grdAuditsView").RowCount)
            ' "nome" appears in "Correção do nome" but not in "Primeira revisão", so exactly one
            ' row remains.
            Membro16(historico, "txtReasonFilter").EditValue = "nome"
            Membro16(historico, "btnPesquisar").PerformClick()
            Assert.Equal(1, Membro16(historico, "grdAuditsView").RowCount)
        End Using
    End Sub

    <Fact>
    Public Sub DiffForm_ShowsEachTablesValuesBeforeAndAfter()
        Dim alteracao = Alterado(16102, "Revisão")
        ' Single() holds because Alterado cleared older rows for this key and made one change.
        Dim audit = AuditLog.GetAudits(Conexao, 1, New AuditLog.Audit.Filter With {.ModuleName = "T16Audit", .Keys = alteracao.Chaves}).Single()
        Using form As New AuditDiffForm()
            Mostra16(form)
            form.Audit = audit
            Dim controlos = DirectCast(Membro16(form, "txtFlowLayout"), Control).Controls
            Assert.Equal("Registo | 16102", controlos.OfType(Of DevExpress.XtraEditors.LabelControl).Single().Text)
            Dim tabela = DirectCast(controlos.OfType(Of MyDXGrid).Single().DataSource, DataTable)
            Assert.Equal({"Antes", "Depois"}, tabela.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Descr"))).OrderBy(Function(x) x))
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurationForm_EditsSavedAndReadBackThrough003()
        Dim config = Alterado(16103, "x").Config
        Using form As New AuditConfigurationForm With {.Configuration = config}
            ' The save is cancelled whenever SetConfiguration reports errors, so an OK result
            ' means the edit was stored.
            AddHandler form.SaveEvent, Sub(o, e) e.Cancel = AuditLog.SetConfiguration(Conexao, 1, form.Configuration).HasErrors
            Mostra16(form)
            Assert.Equal("Sectores", Membro16(form, "txtDescription").EditValue)
            Membro16(form, "txtDescription").EditValue = "Sectores da empresa"
            ' The reason-input editor holds the enum as an Integer.
            Membro16(form, "txtReasonInput").EditValue = CInt(AuditLog.Configuration.enumReasonInput.NotAsk)
            Membro16(form, "btnSave").PerformClick()
            Assert.Equal(DialogResult.OK, form.DialogResult)
        End Using
        ' Reading the configuration from the database, not from the form, proves the changes were
        ' persisted.
        Dim lida = AuditLog.GetConfiguration(Conexao, 1, "T16Audit", "Sector")
        Assert.Equal("Sectores da empresa", lida.Description)
        Assert.Equal(AuditLog.Configuration.enumReasonInput.NotAsk, lida.ReasonInput)
    End Sub

    <Fact>
    Public Sub MandatoryReason_RefusedWhileEmpty()
        Dim audit As New AuditLog.Audit()
        Using form As New AuditReasonForm With {.Configuration = New AuditLog.Configuration With {.ReasonInput = AuditLog.Configuration.enumReasonInput.AskMandatory}, .Audit = audit}
            Mostra16(form)
            Dim gravar = DirectCast(Membro16(form, "btnSave"), Control)
            Assert.False(gravar.Enabled)
            ' With an empty mandatory reason, Escape does not close the dialog: DialogResult stays
            ' None.
            Chama16(form, "OnKeyUp", New KeyEventArgs(Keys.Escape))
            Assert.Equal(DialogResult.None, form.DialogResult)
            Membro16(form, "txtReason").EditValue = "Pedido do cliente"
            ' Typing in the editor writes straight into the Audit object's Reason.
            Assert.Equal("Pedido do cliente", audit.Reason)
            Assert.True(gravar.Enabled)
        End Using
        ' When the reason is optional, Save is enabled even while the reason is empty.
        Using form As New AuditReasonForm With {.Configuration = New AuditLog.Configuration With {.ReasonInput = AuditLog.Configuration.enumReasonInput.AskNotMandatory}, .Audit = New AuditLog.Audit()}
            Mostra16(form)
            Assert.True(DirectCast(Membro16(form, "btnSave"), Control).Enabled)
        End Using

        Using form As New Forms.ReasonForm With {.Title = "Motivo"}
            Mostra16(form)
            Dim botoes = DirectCast(Membro16(form, "txtOkCancelOperation"), OkCancelOperation)
            ' The ReasonForm buttons stay disabled until a reason is typed. After Save, the typed
            ' text is returned through Reason.
            Assert.False(botoes.Enabled)
            Membro16(form, "txtReason").EditValue = "Anulado"
            Assert.True(botoes.Enabled)
            botoes.ButtonSave.PerformClick()
            Assert.Equal(DialogResult.OK, form.DialogResult)
            Assert.Equal("Anulado", form.Reason)
        End Using
    End Sub

End Class
