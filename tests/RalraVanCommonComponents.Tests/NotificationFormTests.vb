''' <summary>Part 004's notification dialogs on 007's notifications.</summary>
Public Class NotificationFormTests

    ''' <summary>An e-mail account on the SMTP listener and a template of a new type, in Portuguese (default) and English.</summary>
    Private Shared Function NovoModelo(porta As Integer) As Lanletia.GalveTor.Shared.Libraries.Notifications.Template
        Executa("if not exists (select 1 from WLanguages where Code='en-GB') insert into WLanguages (ID, Descr, Code) values (9131, 'English', 'en-GB')")
        Dim conta As New Lanletia.GalveTor.Shared.Libraries.Notifications.Account With {.Descr = "T16 " & Guid.NewGuid().ToString("N"), .SMTPFrom = "lanletia@example.test", .SMTPHost = "127.0.0.1", .SMTPPort = porta, .SMTPUserName = "lanletia"}
        Assert.False(Lanletia.GalveTor.Shared.Libraries.Notifications.SetAccount(Conexao, conta).HasErrors())
        Dim modelo As New Lanletia.GalveTor.Shared.Libraries.Notifications.Template With {.Description = "Encomenda pronta", .Type = "T16" & Guid.NewGuid().ToString("N"), .ContaEnvioDefault = conta.ID,
                                                       .Subject = "Encomenda pronta", .Template = "<p>A encomenda esta pronta.</p>"}
        modelo.Languages.Add(New Lanletia.GalveTor.Shared.Libraries.Notifications.Template.Language With {.LanguageCode = "en-GB", .Subject = "Order ready", .Template = "<p>Your order is ready.</p>"})
        Assert.False(Lanletia.GalveTor.Shared.Libraries.Notifications.SetTemplate(Conexao, 1, modelo).HasErrors())
        Return modelo
    End Function

    <Fact>
    Public Sub NotificationForm_ComposesFromTheTemplateInTheLanguage_AndTheMailIsSent()
        Using smtp As New SmtpStandIn()
            Dim modelo = NovoModelo(smtp.Porta)
            Using form As New NotificationForm With {.ConnectionString = Conexao, .TemplateType = modelo.Type, .LanguageCode = "en-GB", .Notification = New Lanletia.GalveTor.Shared.Libraries.Notifications.Notification()}
                Mostra16(form)
                Assert.Equal("Order ready", Membro16(form, "txtSubject").EditValue)
                Membro16(form, "txtTo").EditValue = "cliente@example.test"
                Membro16(form, "txtCC").EditValue = "gestor@example.test"
                Dim mensagens = Respondendo16(Sub() Membro16(form, "btnSave").PerformClick())
                Assert.Equal(DialogResult.OK, form.DialogResult)
                Assert.True(form.NotificationId > 0, String.Join(" ", mensagens))
                Assert.False(New BNotif().SendSynchronous(Conexao).HasErrors())
                Dim mail = Assert.Single(smtp.Mensagens, Function(m) m.Contains("Order ready"))
                Assert.Contains("Your order is ready.", mail)
                Assert.Contains("cliente@example.test", mail)
                Assert.Contains("gestor@example.test", mail)
            End Using
        End Using
    End Sub

End Class
