' One database test at a time (see DatabaseTests).
<Collection("BaseDados")>
Public Class NotificationTests

    ''' <summary>The object whose properties fill the §tags§ of a template.</summary>
    Public Class Encomenda
        ''' <summary>
        ''' The notification finds its template through this property of its replacement object; the
        ''' first test sets it to the saved template's Id.
        ''' </summary>
        Public Property TemplateID As Integer?
        Public Property Nome As String
        Public Property Numero As Integer
    End Class

    ''' <summary>
    ''' Saves a sending account with a unique description, pointing at host and port. For the SMS
    ''' test, DefaultBCCs carries the provider's request paths. Any error from saving fails the test
    ''' with the system errors' text. The ID read afterwards is expected to have been filled by
    ''' SetAccount.
    ''' </summary>
    Private Shared Function NovaConta(host As String, porta As Integer, remetente As String, Optional urls As String = "") As Integer
        Dim conta As New Notifications.Account With {.Descr = "Conta " & Guid.NewGuid().ToString("N"), .SMTPFrom = remetente, .SMTPHost = host,
                                                      .SMTPPort = porta, .SMTPUserName = "notificacoes", .DefaultBCCs = urls}
        Dim resultado = Notifications.SetAccount(Ligacao, conta)
        Assert.False(resultado.HasErrors(), String.Join(" ", resultado.GetErrorsAsList(BError.enumErrorType.System)))
        Return conta.ID
    End Function

    ''' <summary>
    ''' Reads the Enviado flag of a queued notification, which a successful send is expected to set.
    ''' </summary>
    Private Shared Function Enviado(notifId As Integer) As Boolean
        Dim parametros As Object() = Nothing
        DBHelper.LimpaParametros(parametros)
        DBHelper.AdicionaParametros(parametros, "@ID", SqlDbType.Int, notifId)
        Return CBool(DBHelper.ExecuteScalar(Ligacao, "select Enviado from WNotif where ID = @ID", parametros))
    End Function

    <Fact>
    Public Sub TemplateNotification_IsFilledQueuedAndSentByEmail()
        Using smtp As New SmtpStandIn()
            Dim contaId = NovaConta("127.0.0.1", smtp.Porta, "notificacoes@example.test")
            Dim modelo As New Notifications.Template With {.Description = "Encomenda pronta", .Type = "Encomenda" & Guid.NewGuid().ToString("N")}
            ' §Nada§ names no property of Encomenda, and the expected body shows that such a tag
            ' is replaced by nothing.
            modelo.Subject = "Encomenda §Numero§"
            modelo.Template = "<p>Caro §Nome§, a encomenda §Numero§ esta pronta.§Nada§</p>"
            Assert.False(Notifications.SetTemplate(Ligacao, 1, modelo).HasErrors())

            Dim notificacao As New Notifications.Notification With {
                .Account = contaId,
                .ReplacementObject = New Encomenda With {.TemplateID = modelo.Id, .Nome = "Ana", .Numero = 4711}}
            notificacao.Destinataries.Add(New Notifications.Notification.Destinatary With {.Email = "cliente@example.test", .Type = Notifications.Notification.Destinatary.enumType.TO})
            Dim notifId = Notifications.SetNotification(Ligacao, notificacao)
            Assert.True(notifId > 0)

            ' SendSynchronous works through the queue on this connection. Exactly one message must
            ' reach the SMTP server, with its subject, addressee and body filled from the object.
            Assert.False(New BNotif().SendSynchronous(Ligacao).HasErrors())

            Dim mensagem = Assert.Single(smtp.Mensagens)
            Assert.Contains("Subject: Encomenda 4711", mensagem)
            Assert.Contains("cliente@example.test", mensagem)
            Assert.Contains("<p>Caro Ana, a encomenda 4711 esta pronta.</p>", mensagem)
            Assert.True(Enviado(notifId))
        End Using
    End Sub

    <Fact>
    Public Sub QueuedTextNotification_IsSentBySmsToEachAddressee()
        ' The handler records the query of each /send request. Every other path, the credits
        ' check, answers with the remaining credit count, which drops by one per send: from 10 to
        ' 9 after the first, for example.
        Dim pedidos As New List(Of Specialized.NameValueCollection)
        Dim creditos = 10
        Dim proxyAnterior = WebRequest.DefaultWebProxy
        Using sms As New HttpStandIn(Function(pedido)
                                         If pedido.AbsolutePath = "/send" Then
                                             pedidos.Add(Web.HttpUtility.ParseQueryString(pedido.Query))
                                             creditos -= 1
                                             Return "200-OK"
                                         End If
                                         Return $"200-OK ({creditos},00)"
                                     End Function)
            Try
                ' The provider's address is the account's SMTPHost; the stand-in answers for it as the proxy.
                WebRequest.DefaultWebProxy = New WebProxy($"http://127.0.0.1:{sms.Porta}")
                ' DefaultBCCs holds two path templates split by '#': the send path, with user,
                ' password, telefone and mensagem, and the credits path. The assertions below
                ' expect the account's user name 'notificacoes' to fill user.
                Dim contaId = NovaConta("http://sms.4movel.test", 1, "912000000", "/send?user=&password=&telefone=&mensagem=#/credits?user=&password=")

                ' The empty number in the middle must produce no request. Only the two non-empty
                ' numbers are sent, in list order.
                Dim destinatarios As New List(Of BNotif.NotifDest) From {
                    New BNotif.NotifDest(0, "912345678", BNotif.NotifDest.enumTpDest.TO),
                    New BNotif.NotifDest(0, "", BNotif.NotifDest.enumTpDest.TO),
                    New BNotif.NotifDest(0, "913000000", BNotif.NotifDest.enumTpDest.TO)}
                Dim notifId As Integer
                Using contexto As New ContextoBaseDados(Ligacao)
                    ' The text holds '#', '&' and '%', which must survive being put into the
                    ' query: parsed back, mensagem must be unchanged.
                    notifId = New BNotif(contaId).InserirNotificacao(contexto.TransacaoSql, "SMS", "Codigo #4711 & 100%", Date.Now.AddMinutes(-1), destinatarios,
                                                                     New List(Of BNotif.NotifAttach), BNotif.enumTipoMensagem.Texto, Nothing, Nothing)
                    contexto.Grava()
                End Using

                Assert.False(New BNotif().SendSynchronous(Ligacao).HasErrors())

                Assert.Equal({"912345678:Codigo #4711 & 100%", "913000000:Codigo #4711 & 100%"}, pedidos.Select(Function(p) $"{p("telefone")}:{p("mensagem")}").ToArray())
                Assert.Equal({"notificacoes"}, pedidos.Select(Function(p) p("user")).Distinct().ToArray())
                Assert.True(Enviado(notifId))
            Finally
                ' Restores the process-wide default proxy even when an assertion fails, so later
                ' web requests do not go to this closed listener.
                WebRequest.DefaultWebProxy = proxyAnterior
            End Try
        End Using
    End Sub

End Class
