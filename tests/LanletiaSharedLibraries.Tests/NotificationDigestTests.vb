''' <summary>Notification digest of part 003 (Notifications.ProcessNotifications: Notif -> WNotif, then sent as 007 sends), through the SQL Server stand-in.</summary>
Public Class NotificationDigestTests

    ''' <summary>The three templates, the sending account, and an employee with a daily digest (6601, two pending notes, one with a file) and one with instant mail (6602).</summary>
    Private Shared Sub Prepara(porta As Integer, Optional ativo As Boolean = True)
        ' Selects the configuration name that ProcessNotifications is later called with in both
        ' tests.
        DbConfig("T6Digest")
        ' The three settings name the outer notice, the per-note line and the digest body. They
        ' match template rows 8701, 8702 and 8703 inserted below.
        Configura("Global", "NotificationTemplateId", "8701")
        Configura("Global", "NotificationItemTemplateId", "8702")
        Configura("Global", "NotificationTemplateTemplateId", "8703")
        ' The account sends to the local host on the caller's port, so mail from the send step
        ' reaches the SMTP listener opened by the test.
        Executa("delete from WNotifAccount where ID=8701; insert into WNotifAccount (ID, Descr, SMTPFrom, SMTPHost, SMTPPort, SMTPUserName, SMTPPassword, IsDefault, EmailType) values (8701, 'Resumos', 'resumos@lanletia.test', '127.0.0.1', @p0, 'resumos', '', 0, 1)", porta)
        ' Only template 8701 takes its Active flag from the argument. The second test turns it off
        ' to check that nothing gets processed.
        Executa("delete from WNotifTemplates where Id between 8701 and 8703;
                 insert into WNotifTemplates (Id, Description, Template, Active, Subject, Type, Tipo, ContaEnvioDefault) values (8701, 'Aviso', '<p>§Message§</p>', @p0, 'Aviso: §Subject§', 'T6Aviso', 1, 8701);
                 insert into WNotifTemplates (Id, Description, Template, Active, Subject, Type, Tipo) values (8702, 'Item', '<li>§Module§: §Subject§ - §Message§</li>', 1, 'Item', 'T6Item', 1);
                 insert into WNotifTemplates (Id, Description, Template, Active, Subject, Type, Tipo) values (8703, 'Resumo', '<p>Olá §Employee§</p><ul>§Notifications§</ul>', 1, 'Resumo', 'T6Resumo', 1)", ativo)
        ' Employee 6601 has period 1 and a next-alert date in the past, so its two notes are due
        ' for a digest. Employee 6602 has period 0, so its note goes out as a mail of its own.
        ' Module 66 supplies the description put in place of §Module§.
        Executa("delete from Notif where NotifId between 6601 and 6603; delete from NotifAttach where Attach=6601; delete from Colab where ID in (6601, 6602); delete from ModConfig where ModuloID=66;
                 insert into ModConfig (ModuloID, NomeModulo, Descr) values (66, 'T6Qualidade', 'Qualidade');
                 insert into Colab (ID, Nome, NomeAbrev, Email, Activo, DefaultEmail, PeriodAlertasNotif, DataProxAlertasNotif) values (6601, 'Ana Maria', 'Ana', 'ana.resumo@lanletia.test', 1, 1, 1, dateadd(day, -1, getdate()));
                 insert into Colab (ID, Nome, Email, Activo, DefaultEmail, PeriodAlertasNotif) values (6602, 'Rui', 'rui.aviso@lanletia.test', 1, 1, 0);
                 insert into NotifAttach (Attach, DescrDoc, Doc) values (6601, 'relatorio.txt', 0x4F4B);
                 insert into Notif (NotifId, ColabId, NotifEmail, ProcessadoEmail, RegistoID, ModuloID, Assunto, Msg, Attach) values (6601, 6601, 1, 0, '17', 66, 'Auditoria marcada', 'Dia 3', 6601);
                 insert into Notif (NotifId, ColabId, NotifEmail, ProcessadoEmail, RegistoID, ModuloID, Assunto, Msg) values (6602, 6601, 1, 0, '18', 66, 'Relatório aprovado', 'Versão 2');
                 insert into Notif (NotifId, ColabId, NotifEmail, ProcessadoEmail, RegistoID, ModuloID, Assunto, Msg) values (6603, 6602, 1, 0, '19', 66, 'Amostra recebida', 'Lote 9')")
    End Sub

    <Fact>
    Public Sub PendingNotes_BecomeADigestAndAnInstantMail_ThenAreSent()
        Using smtp As New SmtpStandIn()
            Prepara(smtp.Porta)

            ' Turns the three pending Notif rows into WNotif messages: one digest for employee
            ' 6601 and one single mail for 6602.
            Call New Notifications().ProcessNotifications("T6Digest")

            ' Every processed note is flagged. The next digest date of 6601 moves one day ahead,
            ' to tomorrow at midnight.
            Assert.Equal(0, CInt(Executa("select count(1) from Notif where NotifId between 6601 and 6603 and ProcessadoEmail=0")))
            Assert.Equal(Date.Today.AddDays(1), CDate(Executa("select DataProxAlertasNotif from Colab where ID=6601")))
            ' The newest WNotif addressed to the digest employee is the digest. Its body has to
            ' hold the short name from the body template and one item line per note.
            Dim resumo = CInt(Executa("select max(NotifID) from WNotifDest where Email='ana.resumo@lanletia.test'"))
            Dim mensagem = CStr(Executa("select Mensagem from WNotif where ID=@p0", resumo))
            Assert.Contains("Olá Ana", mensagem)
            Assert.Contains("<li>Qualidade: Auditoria marcada - Dia 3</li>", mensagem)
            Assert.Contains("<li>Qualidade: Relatório aprovado - Versão 2</li>", mensagem)
            ' The file of note 6601 is carried over to the digest under its document name.
            Assert.Equal("relatorio.txt", CStr(Executa("select AttachName from WNotifAttach where NotifID=@p0", resumo)))

            ' Sending pushes the queued WNotif rows through the SMTP account. The listener then
            ' receives the digest with its file and the single mail with its message text.
            Call New BNotif().SendSynchronous(Conexao)
            Dim enviadas = smtp.Mensagens
            Assert.Contains(enviadas, Function(m) m.Contains("ana.resumo@lanletia.test") AndAlso m.Contains("relatorio.txt"))
            Assert.Contains(enviadas, Function(m) m.Contains("rui.aviso@lanletia.test") AndAlso m.Contains("Lote 9"))
        End Using
    End Sub

    <Fact>
    Public Sub InactiveNotificationTemplate_LeavesTheNotesPending()
        ' No SMTP listener is opened here because the test only checks what happens in the tables.
        ' With the notice template inactive, all three notes have to stay unprocessed.
        Prepara(25, ativo:=False)

        Call New Notifications().ProcessNotifications("T6Digest")

        Assert.Equal(3, CInt(Executa("select count(1) from Notif where NotifId between 6601 and 6603 and ProcessadoEmail=0")))
    End Sub

End Class
