''' <summary>Sign-in jobs of part 004 (frmLogin, LoginController, LoginRegras, two-factor, Okta and Azure AD), as a host runs them.</summary>
Public Class SignInTests

    ''' <summary>
    ''' Wrong passwords and empty user names or passwords are all refused with this same message.
    ''' </summary>
    Private Const Invalidos As String = "Nome de utilizador ou palavra-passe inválidos."

    Private Shared Function Base() As Authentication.GalveTor.ProfileDatabase
        ' The Global EscondeCamposLogin row is reset to 0 before each database object is built, so
        ' every test starts from the same value.
        Configura("Global", "EscondeCamposLogin", "0")
        Return New Authentication.GalveTor.ProfileDatabase(IProfile.enumApplicationType.GalveTor, "Lanletia", Conexao)
    End Function

    Private Shared Sub Escreve(frm As Form, utilizador As String, password As String)
        ' Setting Text runs the editors' change handling, which the check of btnOK's Enabled state
        ' depends on.
        Campo(Of DevExpress.XtraEditors.TextEdit)(frm, "txtUsername").Text = utilizador
        Campo(Of DevExpress.XtraEditors.TextEdit)(frm, "txtPassword").Text = password
    End Sub

    <Fact>
    Public Sub frmLogin_ArgumentsFillTheForm_OkSignsInAndTheProfileReachesTheHost()
        Dim id = NovoUtilizador("t14_login", "Segredo#14")
        ' The -u: and -p: arguments fill the user and password fields when the form is built.
        Using frm As New frmLogin(IProfile.enumApplicationID.GalveTor, New LoginDatabases From {Base()}, {"-u:t14_login", "-p:Segredo#14"})
            frm.Show()
            Assert.Equal({"t14_login", "Segredo#14"}, {Campo(Of DevExpress.XtraEditors.TextEdit)(frm, "txtUsername").Text, Campo(Of DevExpress.XtraEditors.TextEdit)(frm, "txtPassword").Text})
            ' With a single database in the list, it is the one selected.
            Assert.Equal("Lanletia", frm.LoginController.SelectedDatabase.Descricao)

            ' PerformClick runs the same handler as a mouse click, so the sign-in happens
            ' synchronously.
            Campo(Of DevExpress.XtraEditors.SimpleButton)(frm, "btnOK").PerformClick()

            Assert.Equal(DialogResult.OK, frm.DialogResult)
            Assert.True(frm.LoginController.Profile.IsAuthenticated)
            Assert.Equal(id, frm.LoginController.Profile.UserId)
        End Using
    End Sub

    <Fact>
    Public Sub frmLogin_WrongPasswordRefusedWithTheMessage_FormClosesWithCancelAfterNrTentativas()
        NovoUtilizador("t14_errada", "Segredo#14")
        Dim base = SignInTests.Base()
        Using frm As New frmLogin(IProfile.enumApplicationID.GalveTor, New LoginDatabases From {base})
            frm.Show()
            ' Typing a user and then clearing both fields triggers the change handling, which
            ' leaves OK disabled while the user name is empty.
            Escreve(frm, "x", "")
            Escreve(frm, "", "")
            Assert.False(Campo(Of DevExpress.XtraEditors.SimpleButton)(frm, "btnOK").Enabled)

            Dim mensagens As New List(Of String)
            ' Each attempt gives one refusal, and the message count below is 3, so NrTentativas is
            ' 3 here. Attempts 1 and 2 clear the password and keep the form open. Attempt 3 closes
            ' the form with Cancel.
            For tentativa = 1 To base.NrTentativas
                Assert.True(frm.Visible)
                Escreve(frm, "t14_errada", "Errada#" & tentativa)
                mensagens.AddRange(Responde(Sub() Campo(Of DevExpress.XtraEditors.SimpleButton)(frm, "btnOK").PerformClick(), DialogResult.OK))
                ' The password field is cleared after each refused attempt except the last, when
                ' the form has already closed.
                If tentativa < base.NrTentativas Then Assert.Equal("", Campo(Of DevExpress.XtraEditors.TextEdit)(frm, "txtPassword").Text)
            Next

            Assert.Equal(3, mensagens.Count)
            Assert.All(mensagens, Sub(m) Assert.Contains(Invalidos, m))
            Assert.Equal(DialogResult.Cancel, frm.DialogResult)
            Assert.False(frm.Visible)
            Assert.False(frm.LoginController.Profile.IsAuthenticated)
        End Using
    End Sub

    <Fact>
    Public Sub LoginRegras_EmptyUserOrPasswordRefused_AttemptsCountedUntilTheFormClosesWithCancel()
        NovoUtilizador("t14_regras", "Segredo#14")
        Dim base = SignInTests.Base()
        Using frm As New Form()
            frm.Show()
            ' LoginRegras is given a plain form as its owner. On the final failed attempt it sets
            ' that form's DialogResult to Cancel and hides it.
            Dim regras As New LoginRegras(frm, IProfile.enumApplicationID.GalveTor, base)
            Dim mensagens = Responde(Sub()
                                         ' An empty user and an empty password are each refused
                                         ' with the same message, and both count as attempts.
                                         Assert.False(regras.Login("", "Segredo#14", base))
                                         Assert.False(regras.Login("t14_regras", "", base))
                                     End Sub, DialogResult.OK)
            Assert.Equal(2, mensagens.Count)
            Assert.All(mensagens, Sub(m) Assert.Contains(Invalidos, m))
            Assert.Equal(2, regras.TentativasLogin)
            Assert.True(frm.Visible)

            ' The third attempt brings TentativasLogin up to NrTentativas, which closes the owner.
            Responde(Sub() Assert.False(regras.Login("t14_regras", "x", base)), DialogResult.OK)
            Assert.Equal(base.NrTentativas, regras.TentativasLogin)
            Assert.Equal(DialogResult.Cancel, frm.DialogResult)
            Assert.False(frm.Visible)
        End Using
        ' A new LoginRegras starts its own attempt count, and with no owner it has no form to
        ' close.
        Dim outra As New LoginRegras(Nothing, IProfile.enumApplicationID.GalveTor, base)
        Assert.True(outra.Login("t14_regras", "Segredo#14", base))
        Assert.True(outra.Profile.IsAuthenticated)
    End Sub

    <Fact>
    Public Sub frmLogin_ShowsTheCompanyLogo_TheCrystalReportsLinkWhenAbsent_AndTranslatesOnALanguageChoice()
        Dim logo As Byte()
        Using imagem As New Bitmap(40, 20), ms As New MemoryStream()
            imagem.Save(ms, Imaging.ImageFormat.Png)
            logo = ms.ToArray()
        End Using
        ' The logo is stored as bytes through the @p0 parameter in the single Company row.
        Executa("delete from Company; insert into Company (ID, LogoCaixaLogin) values (1, @p0)", logo)
        Try
            Using frm As New frmLogin(IProfile.enumApplicationID.GalveTor, New LoginDatabases From {Base()})
                Dim rotulo = Campo(Of DevExpress.XtraEditors.LabelControl)(frm, "lblPlaceholderUtilizador")
                ' The translations are keyed by the label's text as the form was built. The rows
                ' are inserted before Show, and their IDs are deleted first so reruns do not
                ' duplicate them.
                Executa("delete from Dictionaries where ID between 1401 and 1402; insert into Dictionaries (ID, [Key], Value, CodeLang) values (1401, @p0, 'User name', 'en-US'), (1402, @p0, 'Usuario', 'es-ES')", rotulo.Text)
                frm.Show()
                Dim picLogo = Campo(Of PictureBox)(frm, "picCustomerLogo")
                Assert.True(picLogo.Visible)
                Assert.NotNull(picLogo.Image)
                ' Crystal Reports is not detected on this machine, so the download label has to be
                ' visible.
                Assert.False(LoginRegras.VerificaVersaoCrystalReport())
                Assert.True(Campo(Of DevExpress.XtraEditors.LabelControl)(frm, "labelDownloadCrystal").Visible)

                ' Each nav bar link is a Button whose Tag holds its NavBarItemLink. NavBarItem7 is
                ' the one that selects en-US.
                Dim ingles = Todos(Campo(Of Control)(frm, "NavBarControl1")).OfType(Of Button)().First(Function(b) CType(b.Tag, DevExpress.XtraNavBar.NavBarItemLink).Item.Name = "NavBarItem7")
                ingles.PerformClick()
                Assert.Equal("en-US", frm.LoginController.SelectedLanguage)
                Assert.Equal("User name", rotulo.Text)
                ' The language change also translates the user field's placeholder prompt, not
                ' just the label.
                Assert.Equal("User name", Campo(Of DevExpress.XtraEditors.TextEdit)(frm, "txtUsername").Properties.NullValuePrompt)
            End Using
        Finally
            ' The Company table is emptied so later tests do not show this logo.
            Executa("delete from Company")
        End Try
    End Sub

    <Fact>
    Public Sub GodMode_NoConditionsOrTypedValueOpenIt_OnlyTheProcessRestartArgumentSignsIn()
        Dim id = NovoUtilizador("t14_deus", "Segredo#14")
        ' This database does not meet the conditions for opening that mode by hand.
        Assert.False(LoginRegras.VerificaCondicoesGodMode(Conexao))
        ' None of these -gm values matches, so each form stays open and no one is signed in.
        For Each tentativa In {"-gm:_false", "-gm:Segredo#14_false", "-gm:" & ChrW(1) & "_false"}
            Using frm As New frmLogin(IProfile.enumApplicationID.GalveTor, New LoginDatabases From {Base()}, {"-u:t14_deus", tentativa})
                frm.Show()
                Assert.True(frm.Visible, tentativa)
                Assert.False(frm.LoginController.Profile.IsAuthenticated, tentativa)
            End Using
        Next

        ' The restart MessageController offers passes the process's own master value (never shown or stored).
        Using frm As New frmLogin(IProfile.enumApplicationID.GalveTor, New LoginDatabases From {Base()}, {"-u:t14_deus", "-gm:" & Authentication.Profile.SpecialPass & "_false", "-d:Lanletia"})
            frm.Show()
            ' The sign-in completes while the form is shown, without clicking OK.
            Assert.Equal(DialogResult.OK, frm.DialogResult)
            Assert.Equal(id, frm.LoginController.Profile.UserId)
            Assert.True(frm.LoginController.Profile.IsEscapeUser)
            Assert.False(frm.LoginController.Profile.NaoValidaLicenca)
        End Using
    End Sub

    <Fact>
    Public Sub VerificaIP_MatchesThisMachinesAddressesAgainstTheCompanyRanges()
        ' VerificaIP(ip, range) is private and shared, so it is reached through reflection.
        Dim naGama = GetType(LoginRegras).GetMethod("VerificaIP", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim verifica = Function(ip As String, gama As String) CBool(naGama.Invoke(Nothing, {ip, gama}))
        Assert.True(verifica("192.168.99.7", "192.168.99.0/24"))
        ' A /24 compares only the first three octets. The host part 200 against 66 does not
        ' matter, while 98 against 99 in the third octet fails.
        Assert.True(verifica("192.168.1.200", "192.168.1.66/24"))
        Assert.True(verifica("100.102.250.3", "100.102.0.0/16"))
        Assert.False(verifica("192.168.98.7", "192.168.99.0/24"))
        ' A /16 compares the first two octets, so 103 against 102 fails.
        Assert.False(verifica("100.103.0.1", "100.102.0.0/16"))

        Dim enderecos = Net.Dns.GetHostEntry(Net.Dns.GetHostName()).AddressList.Select(Function(a) a.ToString())
        Dim local = LoginRegras.VerificarIpsLocais()
        ' VerificarIpsLocais returns either an empty string or one of this machine's addresses.
        Assert.True(local = "" OrElse enderecos.Contains(local))
        ' The parameterless VerificaIP is True exactly when a local address matched.
        Assert.Equal(local <> "", LoginRegras.VerificaIP())
    End Sub

    <Fact>
    Public Sub News_TheUnreachableAddressFails_AndSignInStillWorks()
        NovoUtilizador("t14_noticias", "Segredo#14")
        Dim base = SignInTests.Base()
        Dim regras As New LoginRegras(Nothing, IProfile.enumApplicationID.GalveTor, base)
        Dim proxyAnterior = Net.WebRequest.DefaultWebProxy
        ' Binding to port 0 takes a free port. Stopping the listener then leaves that port closed,
        ' so connections through the proxy are refused.
        Dim fechada As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        fechada.Start()
        Dim porta = CType(fechada.LocalEndpoint, Net.IPEndPoint).Port
        fechada.Stop()
        Try
            ' The code names the news address; this machine's proxy (a closed local port) is the only way out.
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", porta)
            ' Wait wraps the task's failure in an AggregateException, so ThrowsAny is used rather
            ' than an exact type.
            Dim erro = Assert.ThrowsAny(Of Exception)(Sub() regras.GetNoticias("pt-PT").Wait(TimeSpan.FromSeconds(30)))
        Finally
            ' The process-wide proxy is restored even when the assertion fails.
            Net.WebRequest.DefaultWebProxy = proxyAnterior
        End Try
        ' The failed news fetch leaves the four cultures and the sign-in working.
        Assert.Equal(4, regras.CarregaCulturas().Count)
        Assert.True(regras.Login("t14_noticias", "Segredo#14", base))
    End Sub

    <Fact>
    Public Sub TwoFactor_TheCodeMailedToTheUserCompletesTheSignIn_AndTheMachineIsTrusted()
        Dim id = NovoUtilizador("t14_2fa", "Segredo#14", "t14_2fa@lanletia.test", doisFatores:=True)
        ' §Codigo§ in the template is where the six-digit code is written into the mailed message.
        Template("TwoFactorAuthentication", 8914, "Código: §Codigo§.")
        Dim base = SignInTests.Base()
        Dim regras As New LoginRegras(Nothing, IProfile.enumApplicationID.GalveTor, base)
        Dim erroMostrado As String = Nothing
        Dim resposta = Function(f As Form) As DialogResult
                           ' The newest notification sent to the user's address holds the code
                           ' just issued.
                           Dim mensagem = CStr(Executa("select top 1 w.Mensagem from WNotif w join WNotifDest d on d.NotifID=w.ID where d.Email='t14_2fa@lanletia.test' order by w.ID desc"))
                           Dim codigo = Text.RegularExpressions.Regex.Match(mensagem, "\d{6}").Value
                           Dim caixa = f.Controls.OfType(Of TextBox)().Single()
                           Dim ok = f.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().Single(Function(b) b.Text = "OK")
                           ' The wrong code is chosen so it can never equal the real one: if the
                           ' real code is 000000, 000001 is typed instead.
                           caixa.Text = If(codigo = "000000", "000001", "000000")
                           ok.PerformClick()
                           erroMostrado = String.Join(" ", f.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                           ' A wrong code shows an error in the dialog's labels and keeps the
                           ' dialog open.
                           Assert.Equal(DialogResult.None, f.DialogResult)
                           caixa.Text = codigo
                           ok.PerformClick()
                           Return f.DialogResult
                       End Function
        Dim dialogos = Responde(Sub() Assert.True(regras.Login("t14_2fa", "Segredo#14", base)), resposta)

        Assert.Contains("t14_2fa@lanletia.test", Assert.Single(dialogos))
        Assert.Contains("Código inválido.", erroMostrado)
        Assert.True(regras.Profile.IsAuthenticated)
        ' One Utilizador2FAMaq row for the user marks this machine as trusted.
        Assert.Equal(1, CInt(Executa("select count(1) from Utilizador2FAMaq where UserID=@p0", id)))
    End Sub

    <Fact>
    Public Sub Okta_SignsInThroughTheProvidersPage_ConfiguredByItsRows()
        Dim id = NovoUtilizador("t14_okta", "Segredo#14", modo:=5)
        Dim base = SignInTests.Base()
        Dim diretorio = Path.GetTempFileName()
        ' Each tab-separated line of the LANLETIA_DIRECTORY file is read as an account that the
        ' provider's page accepts.
        File.WriteAllText(diretorio, "LANLETIA" & vbTab & "t14_okta" & vbTab & "Okta#14" & vbTab & "Okta" & vbTab & "t14_okta@lanletia.test" & vbLf)
        Environment.SetEnvironmentVariable("LANLETIA_DIRECTORY", diretorio)
        Try
            For Each chave In {"Authority", "ClientId", "Scope", "RedirectUri", "ClientSecret"}
                ' ClientSecret starts empty so the first attempt is refused for missing
                ' configuration.
                Configura("AutenticacaoOkta", chave, If(chave = "ClientSecret", "", "okta-" & chave))
            Next
            Dim regras As New LoginRegras(Nothing, IProfile.enumApplicationID.GalveTor, base)
            Dim espera As New List(Of Boolean)
            ' The handler records every show (True) and hide (False) of the please-wait screen.
            AddHandler regras.PleaseWaitScreenEvent, Sub(mostra, mensagem) espera.Add(mostra)
            Dim semConfiguracao = Responde(Sub() Assert.False(regras.LoginExterno(base).Result), DialogResult.OK)
            Assert.Contains("Existem configurações de autenticação Okta por preencher.", Assert.Single(semConfiguracao))
            ' The please-wait screen shown at the start is hidden again.
            Assert.Equal({True, False}, espera)

            Configura("AutenticacaoOkta", "ClientSecret", "okta-ClientSecret")
            ' With the secret filled in, the provider's page is answered through its first two
            ' text boxes, the user and then the password.
            Dim paginas = Responde(Sub() Assert.True(regras.LoginExterno(base).Result),
                                   Function(f)
                                       Dim caixas = f.Controls.OfType(Of TextBox)().ToList()
                                       caixas(0).Text = "t14_okta"
                                       caixas(1).Text = "Okta#14"
                                       Return DialogResult.OK
                                   End Function)
            ' The page title is "Okta - " followed by the Authority value.
            Assert.StartsWith("Okta - okta-Authority", Assert.Single(paginas))
            Assert.True(regras.Profile.IsAuthenticated)
            Assert.Equal(id, regras.Profile.UserId)
        Finally
            Environment.SetEnvironmentVariable("LANLETIA_DIRECTORY", Nothing)
            File.Delete(diretorio)
        End Try
    End Sub

    <Fact>
    Public Sub AzureAD_SignsInTheUserWhoseEmailTheAccountGives_AndRefusesAnotherSessionsUser()
        Dim id = NovoUtilizador("t14_aad", "Segredo#14", "t14_aad@lanletia.test", modo:=6)
        Dim base = SignInTests.Base()
        Dim diretorio = Path.GetTempFileName()
        File.WriteAllText(diretorio, "LANLETIA" & vbTab & "t14_aad" & vbTab & "Azure#14" & vbTab & "Ana Azure" & vbTab & "t14_aad@lanletia.test" & vbLf)
        Environment.SetEnvironmentVariable("LANLETIA_DIRECTORY", diretorio)
        Configura("AutenticacaoAzureAD", "ClientId", "cliente-14")
        Configura("AutenticacaoAzureAD", "TenantId", "inquilino-14")
        Dim entra = Function(f As Form) As DialogResult
                        Dim caixas = f.Controls.OfType(Of TextBox)().ToList()
                        caixas(0).Text = "t14_aad@lanletia.test"
                        caixas(1).Text = "Azure#14"
                        Return DialogResult.OK
                    End Function
        Try
            Dim regras As New LoginRegras(Nothing, IProfile.enumApplicationID.GalveTor, base)
            ' "outro" is given as the session's user. Only the Azure AD page gets the account;
            ' every other box is answered with OK.
            Dim outra = Responde(Sub() Assert.False(regras.LoginAzureAD(base, "outro").Result),
                                 Function(f) If(f.Text.StartsWith("Azure AD"), entra(f), DialogResult.OK))
            ' The account's email belongs to t14_aad, not to the session's user, so the sign-in is
            ' refused with this as the last message.
            Assert.Contains("O utilizador que introduziu não é o da sessão iniciada.", outra.Last())
            Assert.False(regras.Profile.IsAuthenticated)

            ' With an empty session user there is nothing to match, so the account's user is
            ' signed in.
            Dim paginas = Responde(Sub() Assert.True(regras.LoginAzureAD(base, "").Result), entra)
            ' The page title carries the TenantId value after "Azure AD - ".
            Assert.StartsWith("Azure AD - inquilino-14", Assert.Single(paginas))
            Assert.True(regras.Profile.IsAuthenticated)
            Assert.Equal(id, regras.Profile.UserId)
        Finally
            Environment.SetEnvironmentVariable("LANLETIA_DIRECTORY", Nothing)
            File.Delete(diretorio)
        End Try
    End Sub

End Class
