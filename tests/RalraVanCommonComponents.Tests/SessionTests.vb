''' <summary>Session jobs of part 004 after sign-in: admin PIN, credentials again, about boxes, messages and the small services.</summary>
Public Class SessionTests

    ''' <summary>
    ''' Builds a user, leaves exactly one Empresa row and sets the Global AppKey row, then opens a
    ''' GalveTor profile and signs in with the password the user was created with. The assertion
    ''' fails the test at once if SetLogin reports errors, so every caller receives a profile that
    ''' has already signed in.
    ''' </summary>
    Private Shared Function Entra(login As String) As IProfile
        NovoUtilizador(login, "Segredo#14")
        ' The delete runs before the insert so that rows left by earlier tests cannot add a second
        ' Empresa row.
        Executa("delete from Empresa; insert into Empresa (EmpresaID, NomeComercial, Versao) values (1, 'Lanletia', '2024.1')")
        Configura("Global", "AppKey", "4")
        Dim perfil = Authentication.ProfilerLogin.GetProfile(New Authentication.GalveTor.ProfileDatabase(IProfile.enumApplicationType.GalveTor, "Lanletia", Conexao))
        Assert.True(perfil.SetLogin(login, "Segredo#14").HasNoErrors)
        Return perfil
    End Function

    <Fact>
    Public Sub AdministrationCheck_AWrongOrEmptyPinIsRefusedAndAskedAgain_CancelGivesNoPermission()
        ' The owner form is shown before the check runs, so the PIN prompt and its message boxes
        ' have a visible parent.
        Using dono As New Form()
            dono.Show()
            ' Trace of the answers: the first prompt gets "1234" and OK, and a "Senha errada." box
            ' follows. The second prompt gets an empty PIN and OK, and a second error box follows.
            ' At the third prompt the queue is empty, so it is cancelled. This gives three
            ' prompts, two error boxes and a False result.
            Dim pins As New Queue(Of String)({"1234", ""})
            Dim botoes As New List(Of Integer)
            ' The flag starts True, so the assertion below can only pass if CheckPermission itself
            ' returned False.
            Dim permissao As Boolean = True
            Dim dialogos = Responde(Sub() permissao = New AdministrationCheck(dono).CheckPermission(),
                                    Function(f)
                                        ' Error boxes are answered with OK before the button
                                        ' count, so botoes holds one entry per PIN prompt only.
                                        If TypeOf f Is DevExpress.XtraEditors.XtraMessageBoxForm Then Return DialogResult.OK
                                        botoes.Add(Todos(f).OfType(Of Button).Count())
                                        If pins.Count = 0 Then Return DialogResult.Cancel
                                        ' The PIN is put into the prompt's txtPin editor before OK
                                        ' is returned, so the check reads it as if it had been
                                        ' typed.
                                        Campo(Of DevExpress.XtraEditors.TextEdit)(f, "txtPin").EditValue = pins.Dequeue()
                                        Return DialogResult.OK
                                    End Function)
            Assert.False(permissao)
            ' Asked three times, each time with its OK and Cancel buttons once.
            Assert.Equal({2, 2, 2}, botoes)
            Assert.Equal(2, dialogos.Where(Function(d) d.Contains("Senha errada.")).Count())
            Assert.DoesNotContain(dialogos, Function(d) d.Contains("Senha correta."))
        End Using
    End Sub

    <Fact>
    Public Sub PedeLogin_AsksForThePasswordOfTheSignedInUser()
        Dim perfil = Entra("t14_pede")
        Using dono As New Form()
            dono.Show()
            ' With apenasPassword set, the dialog fills the user field from the profile and locks
            ' it, and only the password is asked for.
            Dim pedido As New PedeLogin(dono, perfil) With {.apenasPassword = True}
            Dim utilizador As String = Nothing, bloqueado As Boolean
            Dim resultado = DialogResult.None
            Responde(Sub() resultado = pedido.ShowDialog(),
                     Function(f)
                         ' The values are read inside the answer function because that is the only
                         ' point at which the dialog is open.
                         utilizador = CStr(pedido.editUtilizador.EditValue)
                         bloqueado = Not pedido.editUtilizador.Enabled
                         pedido.editPassword.Text = "Segredo#14"
                         Return DialogResult.OK
                     End Function)
            Assert.Equal(DialogResult.OK, resultado)
            Assert.Equal("t14_pede", utilizador)
            Assert.True(bloqueado)
            ' The password typed into the dialog must also pass the profile's own check, not just
            ' close the dialog with OK.
            Assert.True(perfil.VerificaLoginLanletia(pedido.editPassword.Text).HasNoErrors)
        End Using
    End Sub

    <Fact>
    Public Sub AboutBoxes_ShowTheDatabasesClientNameAndVersion()
        Dim perfil = Entra("t14_acerca")
        Assert.Equal(IProfile.enumApplicationType.GalveTor, perfil.Database.ApplicationType)
        Using acerca As New frmAcerca(perfil), evreDex As New frmAcercaEvreDex(perfil)
            acerca.Show()
            evreDex.Show()
            ' Both about boxes are held to the same two labels, so the client name and version
            ' come from the profile rather than from either form.
            For Each janela As Form In {acerca, evreDex}
                Assert.Equal("GalveTor® Powered by Lanletia® - Lanletia", Campo(Of Control)(janela, "lblNomeClienteVal").Text)
                Assert.Equal(perfil.Database.Application.DataBaseVersion, Campo(Of Control)(janela, "lblVersionNr").Text)
            Next
            ' The version label must not be empty, so the equality above cannot pass when both
            ' sides are blank.
            Assert.NotEqual("", Campo(Of Control)(acerca, "lblVersionNr").Text)
        End Using
    End Sub

    <Fact>
    Public Sub MessageController_InformationQuestionAndErrorWithDetails_AndDesktopAlerts()
        Try
            ' MessageBox mode with no parent makes every message a modal box that Responde can
            ' answer.
            MessageController.Initialize("Exemplo", MessageController.enumMessageMode.MessageBox, Nothing)
            Dim informacao = Responde(Sub() Assert.Equal(DialogResult.OK, MessageController.Instance.ShowMessage("Registo gravado.", MessageController.enumIcon.Information)), DialogResult.OK)
            ' The box text is the caption padded to 40 characters, then ": " and the message.
            ' "Exemplo" has 7 characters, so 33 spaces come before the colon.
            Assert.Equal("Exemplo".PadRight(40) & ": Registo gravado.", Assert.Single(informacao))

            Dim resposta = DialogResult.None
            ' A question box hands the button that was pressed back to the caller, here No.
            Dim pergunta = Responde(Sub() resposta = MessageController.Instance.ShowMessage("Apagar o registo?", MessageController.enumIcon.Question), DialogResult.No)
            Assert.Equal(DialogResult.No, resposta)
            Assert.Contains("Apagar o registo?", Assert.Single(pergunta))

            ' A system error comes with its details behind the Details button.
            Dim erro As New BError()
            erro.SetError("Falha no disco", BError.enumErrorType.System)
            Dim detalhes As String = Nothing
            Dim erros = Responde(Sub() MessageController.Instance.ShowMessage(erro),
                                 Function(f)
                                     ' The Details button is the only SimpleButton without a
                                     ' DialogResult, so clicking it leaves the box open.
                                     Dim botao = Todos(f).OfType(Of DevExpress.XtraEditors.SimpleButton)().Single(Function(b) b.DialogResult = DialogResult.None)
                                     Dim memo = Todos(f).OfType(Of DevExpress.XtraEditors.MemoEdit)().Single()
                                     ' The details memo sits in a hidden container until Details
                                     ' is clicked.
                                     Assert.False(memo.Parent.Visible)
                                     botao.PerformClick()
                                     Assert.True(memo.Parent.Visible)
                                     detalhes = memo.Text
                                     Return DialogResult.OK
                                 End Function)
            Assert.Contains("Lamentamos, mas ocorreu uma situação inesperada", Assert.Single(erros))
            Assert.Contains("Ocorreu um erro interno.", detalhes) ' outside a debugger BError gives system errors as this text

            Using principal As New Form()
                principal.Show()
                ' Desktop mode with a parent form turns messages into alerts, and ShowMessage
                ' returns OK without waiting for an answer.
                MessageController.Initialize("Exemplo", MessageController.enumMessageMode.Desktop, principal)
                ' A snapshot of the open forms lets the alert be found as the single new form.
                Dim antes = Application.OpenForms.Cast(Of Form)().ToList()
                Assert.Equal(DialogResult.OK, MessageController.Instance.ShowMessage("Exportação concluída.", MessageController.enumIcon.Success))
                Dim alerta = Application.OpenForms.Cast(Of Form)().Except(antes).Single()
                Assert.Contains("Exportação concluída.", String.Join(" ", Todos(alerta).Select(Function(c) c.Text)))
                ' The alert's icon is looked up through SyncImageWrapper, at the 32x32 size the path names.
                Assert.Equal(New Drawing.Size(32, 32), DirectCast(alerta, DevExpress.XtraBars.Alerter.AlertForm).Info.Image.Size)
                ' The alert is closed while its parent still exists.
                alerta.Close()
            End Using
        Finally
            ' Messages are put back into MessageBox mode with no caption or parent, so later tests
            ' do not inherit desktop alerts tied to a disposed form.
            MessageController.Initialize(Nothing, MessageController.enumMessageMode.MessageBox, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub OverlayAndWaitForm_ShowAndClose()
        Using janela As New Form()
            janela.Show()
            Dim antes = Application.OpenForms.Cast(Of Form)().ToList()
            Overlay.OverlayFormController.Instance.ShowOverlay(janela, "A processar")
            ' Showing the overlay opens exactly one new form.
            Assert.Single(Application.OpenForms.Cast(Of Form)().Except(antes))
            Overlay.OverlayFormController.Instance.CloseOverlay()
            ' After CloseOverlay, no new form may still be visible. The check does not require
            ' that the form is gone.
            Assert.Empty(Application.OpenForms.Cast(Of Form)().Except(antes).Where(Function(f) f.Visible))

            WaitFormController.Instance.ShowWaitForm("Por favor aguarde", "A gravar...")
            Dim espera = Application.OpenForms.Cast(Of Form)().Except(antes).Single()
            ' The wait form's controls hold the description ("A gravar...") first and the caption
            ' second.
            Assert.Equal({"A gravar...", "Por favor aguarde"}, espera.Controls.Cast(Of Control)().Select(Function(c) c.Text))
            WaitFormController.Instance.CloseWaitForm()
            ' CloseWaitForm disposes the form; hiding it would not be enough.
            Assert.True(espera.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub ClipboardController_KeepsOneValuePerType()
        ClipboardController.SetClipboard("primeiro")
        ' A second value of the same type replaces the first, because each type has a single slot.
        ClipboardController.SetClipboard("segundo")
        ' An Integer goes into its own slot and leaves the String slot untouched.
        ClipboardController.SetClipboard(14)
        Assert.Equal("segundo", ClipboardController.GetClipboard(GetType(String)))
        Assert.Equal(14, ClipboardController.GetClipboard(GetType(Integer)))
        ClipboardController.ClearClipboard(GetType(String))
        Assert.False(CBool(ClipboardController.HasClipboard(GetType(String))))
        ' Once its type has been cleared, GetClipboard returns Nothing.
        Assert.Null(ClipboardController.GetClipboard(GetType(String)))
        ' Clearing String does not clear the Integer slot.
        Assert.True(CBool(ClipboardController.HasClipboard(GetType(Integer))))
    End Sub

    <Fact>
    Public Sub IconManager_TakesTheIconBesideTheProgram_ElseTheBuiltInOne()
        ' The folder of icons is looked for beside the assembly that defines IconManager.
        Dim pasta = Path.Combine(Path.GetDirectoryName(GetType(IconManager).Assembly.Location), "Icons")
        ' This first call runs before the folder exists, so it must fall back to the built-in
        ' icon.
        Dim embutido = IconManager.GetIcon(IconManager.enumIcons.DocAdd)
        Assert.NotNull(embutido)
        Directory.CreateDirectory(pasta)
        Try
            ' The 21x13 size differs from the built-in icon's, so the size alone shows which
            ' source was used.
            Using icone As New Bitmap(21, 13)
                icone.Save(Path.Combine(pasta, "DocAdd.png"), Imaging.ImageFormat.Png)
            End Using
            Using proprio = IconManager.GetIcon(IconManager.enumIcons.DocAdd)
                Assert.Equal(New Size(21, 13), proprio.Size)
            End Using
        Finally
            ' The recursive delete also removes the PNG, so later lookups fall back to the
            ' built-in icon again.
            Directory.Delete(pasta, True)
        End Try
    End Sub

End Class
