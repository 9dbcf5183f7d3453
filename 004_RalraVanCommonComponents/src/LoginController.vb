Imports System.Data.SqlClient
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Authentication
Imports Lanletia.Shared.Libraries.Configurations
Imports Lanletia.Shared.Libraries.Models
Imports RalraVan.CommonComponents.Authentication
Imports DevExpress.Utils.Design.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports Infragistics.Win.UltraWinExplorerBar

''' <summary>
''' Drives a login form: it lists the databases whose connection was tested, fills the credential
''' fields from command-line arguments and from the chosen database's profile, and authenticates
''' through that profile. Load picks a database, loads its profile and may log in on its own.
''' RefreshDatabaseInformation reloads the profile when the picker changes and rebuilds the screen.
''' Login and LoginExterno authenticate, and a successful attempt closes the form with OK.
''' SelectedDatabase and Profile are shared state that both login paths read, so a profile must be
''' loaded before either runs. Label texts are captured at construction so TranslateComponents can
''' restore them and translate them again for SelectedLanguage.
''' </summary>
Public Class LoginController
    ''' <summary>
    ''' Raised with True and a message before authenticating and with False afterwards, so the host
    ''' can show and hide a wait screen.
    ''' </summary>
    Public Delegate Sub PleaseWaitScreenEventHandler(Show As Boolean, msg As String)
    Public Event PleaseWaitScreenEvent As PleaseWaitScreenEventHandler
    ''' <summary>
    ''' Keyed by control name, holds the untranslated designer texts captured in the constructor.
    ''' TranslateComponents resets the labels from it before translating, so switching language
    ''' starts from the native text and not from an earlier translation.
    ''' </summary>
    Public NativeTermsDictionary As New Dictionary(Of String, String)
    ''' <summary>
    ''' Source terms (label texts plus messages used elsewhere) handed to
    ''' DictionaryController.Initialize as the set of strings to translate.
    ''' </summary>
    Private NativeTermsList As New List(Of String)
    Friend databases As LoginDatabases
    Private txtUsername As TextEdit
    Private txtPassword As TextEdit
    Private cmbDatabases As LookUpEdit
    Private btnLogin As SimpleButton
    Private applicationId As IProfile.enumApplicationID = 0

    ''' <summary>
    ''' Filled by Load from the arguments or the profile, then overwritten with the values that
    ''' worked after a successful login.
    ''' </summary>
    Private username As String = ""
    Private password As String = ""
    Private params() As String = Nothing

    Private form As Form
    Private lblAssemblyVersion As DevExpress.XtraEditors.LabelControl
    Private lblPlaceholderUtilizador As DevExpress.XtraEditors.LabelControl
    Private lblPlaceholderPassword As DevExpress.XtraEditors.LabelControl
    Private lblNomeCliente As DevExpress.XtraEditors.LabelControl
    Private lblPartnershipCert As DevExpress.XtraEditors.LabelControl
    Private lblASOFT As DevExpress.XtraEditors.LabelControl
    Private lblNomeClienteVal As DevExpress.XtraEditors.LabelControl
    Private lblVersionNr As DevExpress.XtraEditors.LabelControl

    Public SelectedDatabase As ProfileDatabase = Nothing
    Public Profile As IProfile = Nothing
    Public SelectedLanguage As String
    ''' <summary>
    ''' Counts every call to Login, successful or not. Login closes the form with Cancel when the
    ''' count equals the database's NrTentativas.
    ''' </summary>
    Public LoginAtempts As Integer = 0

    Public Sub New(form As Form,
                   txtUsername As TextEdit,
                   txtPassword As TextEdit,
                   cmbDatabases As LookUpEdit,
                   lblPlaceholderUtilizador As LabelControl,
                   lblPlaceholderPassword As LabelControl,
                   lblAssemblyVersion As LabelControl,
                   lblNomeCliente As LabelControl,
                   lblPartnershipCert As LabelControl,
                   lblASOFT As LabelControl,
                   lblNomeClienteVal As LabelControl,
                   lblVersionNr As LabelControl,
                   databases As LoginDatabases,
                   params() As String,
                   applicationId As IProfile.enumApplicationID,
                   btnLogin As SimpleButton)
        Me.form = form
        Me.txtUsername = txtUsername
        Me.txtPassword = txtPassword
        Me.cmbDatabases = cmbDatabases
        Me.lblPlaceholderUtilizador = lblPlaceholderUtilizador
        Me.lblPlaceholderPassword = lblPlaceholderPassword
        Me.lblAssemblyVersion = lblAssemblyVersion
        Me.lblNomeCliente = lblNomeCliente
        Me.lblPartnershipCert = lblPartnershipCert
        Me.lblASOFT = lblASOFT
        Me.lblNomeClienteVal = lblNomeClienteVal
        Me.lblVersionNr = lblVersionNr
        Me.btnLogin = btnLogin
        Me.databases = databases
        Me.params = params
        Me.applicationId = applicationId

        form.Text = "Lanletia"
        form.KeyPreview = True
        ' Display and value are both Descricao, so EditValue holds the description string that
        ' getDB later matches.
        cmbDatabases.Properties.DisplayMember = "Descricao"
        cmbDatabases.Properties.ValueMember = "Descricao"
        ' Only databases with a tested connection are offered, and the drop-down is sized to show
        ' them all without scrolling.
        cmbDatabases.Properties.DataSource = databases.Where(Function(d) d.TestedConnection).ToList
        cmbDatabases.Properties.DropDownRows = databases.Where(Function(d) d.TestedConnection).Count

        Dim inputArgs = New InputArgs(params)
        ' Example: with a database argument of "Prod" this picks the first tested entry described
        ' "Prod". With no database argument it picks the first tested entry. If nothing matches it
        ' is Nothing.
        SelectedDatabase = databases.Where(Function(w) w.TestedConnection AndAlso (w.Descricao = inputArgs.Database OrElse String.IsNullOrEmpty(inputArgs.Database))).FirstOrDefault

        ' Snapshot taken before any translation, so these are the native texts.
        NativeTermsDictionary.Add("lblPlaceholderUtilizador", lblPlaceholderUtilizador.Text)
        NativeTermsDictionary.Add("lblPlaceholderPassword", lblPlaceholderPassword.Text)
        NativeTermsDictionary.Add("lblAssemblyVersion", lblAssemblyVersion.Text)
        NativeTermsDictionary.Add("lblNomeCliente", lblNomeCliente.Text)
        NativeTermsDictionary.Add("lblPartnershipCert", lblPartnershipCert.Text)
        NativeTermsDictionary.Add("lblASOFT", lblASOFT.Text)
        NativeTermsDictionary.Add("cboDatabases", cmbDatabases.ToolTip)
        NativeTermsDictionary.Add("lblTwoFactorAuth", "Foi enviado um código de validação para o email {0}. Por favor verifique a sua inbox.")

        NativeTermsDictionary.Add("btnAutenticacaoExterna", "Autenticação Externa")
        NativeTermsDictionary.Add("btnAutenticacaoExternaAAD", "Entrar com conta Azure")

        NativeTermsList.Add(lblPlaceholderUtilizador.Text)
        NativeTermsList.Add(lblPlaceholderPassword.Text)
        ' Trailing colons and spaces are stripped so the term matches the dictionary entry. For
        ' example "Versão :" becomes "Versão".
        NativeTermsList.Add(lblAssemblyVersion.Text.TrimEnd(":"c).Trim)
        NativeTermsList.Add(lblNomeCliente.Text.TrimEnd(":"c).Trim)
        NativeTermsList.Add(lblPartnershipCert.Text)
        NativeTermsList.Add(lblASOFT.Text)
        NativeTermsList.Add(cmbDatabases.ToolTip)
        NativeTermsList.Add(My.Resources.Errors.Login_AuthenticationFailed_Msg)
        NativeTermsList.Add(My.Resources.Errors.NúmeroDeParâmetrosErradosParaAutenticaçãoE)
        NativeTermsList.Add("Foi enviado um código de validação para o email {0}. Por favor verifique a sua inbox.")
        NativeTermsList.Add("Aplicação fechada por falta de licenças!")
        NativeTermsList.Add("Insira uma licença para a aplicação")
        NativeTermsList.Add("Insira uma licença para aceder à aplicação.")
        NativeTermsList.Add("Licença com formato inválido.")
        NativeTermsList.Add("Licença com dados inválidos.")
        NativeTermsList.Add("Não existem chaves disponíveis! Totais: {0} Usadas: {1}")
        NativeTermsList.Add("O administrador desligou-o do sistema.")
        NativeTermsList.Add("Autenticação Externa")
        NativeTermsList.Add("Entrar com conta Azure")
        NativeTermsList.Add("Atualizar versão Crystal Report")

        ' The two link labels open pages in the default browser when clicked.
        AddHandler lblPartnershipCert.Click, AddressOf lblPartnershipCert_Click
        AddHandler lblASOFT.Click, AddressOf lblASOFT_Click

        AddHandler txtPassword.Enter, AddressOf txtPassword_Enter
        AddHandler txtUsername.GotFocus, AddressOf txtUsername_GotFocus

        ' Bold on hover marks the link labels as clickable.
        lblASOFT.AppearanceHovered.Font = New Font(lblASOFT.Font, FontStyle.Bold)
        lblPartnershipCert.AppearanceHovered.Font = New Font(lblPartnershipCert.Font, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Selects the database, loads its profile, fills the fields, and attempts an automatic login
    ''' when the arguments and authentication type allow it.
    ''' </summary>
    Public Sub Load()
        Try
            Dim loginAuto As Boolean = False
            Dim authType As IProfile.enumAuthenticationType = 0

            Dim inputArgs = New InputArgs(Me.params)

            ' Same selection rule as the constructor, repeated here so the profile loaded below
            ' matches the arguments.
            SelectedDatabase = databases.Where(Function(w) w.TestedConnection AndAlso (w.Descricao = inputArgs.Database OrElse String.IsNullOrEmpty(inputArgs.Database))).FirstOrDefault
            If SelectedDatabase IsNot Nothing Then
                ReloadProfile(SelectedDatabase)
                ' If no profile could be loaded, the fields stay empty and no automatic login is
                ' tried.
                If Profile IsNot Nothing Then
                    authType = Profile.AuthenticationType
                    Select Case authType
                        ' For these types, credentials come only from the arguments and may be
                        ' empty.
                        Case IProfile.enumAuthenticationType.PedeLogin, IProfile.enumAuthenticationType.AutenticacaoAzureAD, IProfile.enumAuthenticationType.AutenticacaoOkta
                            username = inputArgs.UserName
                            password = inputArgs.Password

                        ' For these types, the profile's user name is the default, and an argument
                        ' user name replaces it together with the argument password.
                        Case IProfile.enumAuthenticationType.Database, IProfile.enumAuthenticationType.InfereLogin, IProfile.enumAuthenticationType.Database, IProfile.enumAuthenticationType.InfereLogin
                            username = Profile.UserName
                            If Not String.IsNullOrEmpty(inputArgs.UserName) Then
                                username = inputArgs.UserName
                                password = inputArgs.Password
                            End If
                    End Select

                    txtUsername.Text = username
                    txtPassword.Text = password
                    cmbDatabases.EditValue = SelectedDatabase.Descricao
                    ' Automatic login needs a non-empty user name, and either god mode or an
                    ' authentication type other than Database. For example, a Database profile
                    ' without god mode always waits for the user.
                    If (inputArgs IsNot Nothing AndAlso inputArgs.GodMode) OrElse
                        Not (authType = IProfile.enumAuthenticationType.Database OrElse authType = IProfile.enumAuthenticationType.Database) Then
                        loginAuto = Not String.IsNullOrEmpty(txtUsername.Text)
                    End If
                End If
            Else
                ' No tested database matched, so the picker is cleared and loginAuto stays False.
                cmbDatabases.EditValue = String.Empty
            End If
            ' The terms are evaluated left to right with short-circuiting, so Login still runs
            ' when ApenasPreencheLogin is set. In that case the form only stays open afterwards.
            If loginAuto AndAlso SelectedDatabase.TestedConnection AndAlso Login(inputArgs.GodMode, inputArgs.NaoValidaLicenca) AndAlso Not inputArgs.ApenasPreencheLogin Then
                form.DialogResult = System.Windows.Forms.DialogResult.OK
                form.Close()
            End If
        Catch ex As Exception
            ' Any failure is logged and the form stays open for manual login.
            BError.LogSystemError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Authenticates the typed credentials against the loaded Profile and handles two-factor
    ''' confirmation. On failure it shows the errors, counts the attempt and clears the password.
    ''' Returns True only when the profile ends up authenticated.
    ''' </summary>
    Public Function Login(godMode As Boolean, naoValidaLicenca As Boolean) As Boolean
        ' Tracks whether the wait screen is still shown, so the exception path hides it exactly
        ' once at the end.
        Dim showingPleaseWaitScreen As Boolean = True
        Try
            RaiseEvent PleaseWaitScreenEvent(True, My.Resources.Errors.Login_Authentication)

            LoginAtempts += 1
            ' Needs Profile loaded. If it is Nothing this throws, the exception is logged below,
            ' and the method returns False.
            cmbDatabases.EditValue = Profile.Database.Descricao

            Dim loginError As New BError
            ' God mode passes only the user name and the licence-check flag; the password is not
            ' used.
            If godMode Then
                loginError = Profile.SetLoginGodMode(txtUsername.Text, naoValidaLicenca)
            Else
                loginError = Profile.SetLogin(txtUsername.Text, txtPassword.Text)
            End If

            ' Credentials can be valid while full authentication still awaits a second factor.
            If Profile.IsCredentialsAuthenticated Then
                If Profile.IsAuthenticated Then
                    username = txtUsername.Text
                    password = txtPassword.Text
                    RaiseEvent PleaseWaitScreenEvent(False, Nothing)

                    showingPleaseWaitScreen = False
                    Return True
                ElseIf Profile.RequiresTwoFactorAuthentication Then
                    'Autenticação 2-fatores
                    If Profile.NotifyTwoFactorAuthentication() AndAlso ValidTwoFactorAuthentication() Then
                        ' Reached only after the code was sent and the dialog returned OK. Marking
                        ' the machine lets the profile treat it as known.
                        Profile.SetMachineAsTrustWorthy()
                        username = txtUsername.Text
                        password = txtPassword.Text
                        RaiseEvent PleaseWaitScreenEvent(False, Nothing)
                        Return True
                    End If
                End If
            End If

            ' The wait screen is hidden before any message box so the message is not hidden behind
            ' it.
            RaiseEvent PleaseWaitScreenEvent(False, Nothing)
            showingPleaseWaitScreen = False

            If loginError.HasErrors Then
                MessageController.Instance.ShowMessage(loginError.GetErrorsAsString, MessageController.enumIcon.Error)
            End If
            ' Example: with NrTentativas 3, the third failed call closes the form with Cancel. A
            ' count that never equals NrTentativas never closes it.
            If LoginAtempts = SelectedDatabase.NrTentativas Then
                form.DialogResult = System.Windows.Forms.DialogResult.Cancel
                form.Close()
            End If

            ' The password is cleared after each failed attempt so the user retypes it.
            txtPassword.Text = String.Empty

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try
        ' Covers the exception path, where the screen was not hidden yet.
        If showingPleaseWaitScreen Then RaiseEvent PleaseWaitScreenEvent(False, Nothing)
        Return False
    End Function

    ''' <summary>
    ''' Shows the two-factor dialog modally and gives it this controller. Only an OK result counts
    ''' as validated.
    ''' </summary>
    Private Function ValidTwoFactorAuthentication() As Boolean
        Dim frm As New frmTwoFactorAuthentication(Me)
        Return frm.ShowDialog = System.Windows.Forms.DialogResult.OK
    End Function

    Private Sub ReloadProfile(db As ProfileDatabase)
        ' Cleared first so that, if GetProfile throws, Profile is Nothing and not the previous
        ' database's profile.
        Profile = Nothing
        Profile = ProfilerLogin.GetProfile(db)
    End Sub

    Private Sub lblPartnershipCert_Click(sender As Object, e As EventArgs)
        System.Diagnostics.Process.Start("https://partners.example/companies/1000000001")
    End Sub

    Private Sub lblASOFT_Click(sender As Object, e As EventArgs)
        System.Diagnostics.Process.Start("https://www.assoft.org/pt/artigos/38/diretorio-de-associados-e-utentes/")
    End Sub

    ''' <summary>
    ''' Finds the entry whose Descricao equals the key. When none matches it falls back to the first
    ''' entry of the full list, tested or not.
    ''' </summary>
    Private Function getDB(key As String) As ProfileDatabase
        For Each db As ProfileDatabase In databases
            If db.Descricao = key Then Return db
        Next
        Return databases(0)
    End Function

    ''' <summary>
    ''' Order matters: the profile must be reloaded before ConfiguraEcraLogin, which reads
    ''' Profile.AuthenticationType.
    ''' </summary>
    Public Sub RefreshDatabaseInformation()
        SelectedDatabase = getDB(cmbDatabases.EditValue)
        ReloadProfile(SelectedDatabase)
        lblNomeClienteVal.Text = SelectedDatabase.NomeCliente
        lblVersionNr.Text = SelectedDatabase.Application.DataBaseVersion

        ConfiguraEcraLogin()
    End Sub

    ''' <summary>
    ''' Selecting the whole password lets typing replace it at once.
    ''' </summary>
    Private Sub txtPassword_Enter(sender As Object, e As EventArgs)
        txtPassword.SelectAll()
    End Sub

    ''' <summary>
    ''' Selection happens only when there is text to select.
    ''' </summary>
    Private Sub txtUsername_GotFocus(sender As Object, e As EventArgs)
        If txtUsername.Text <> "" Then
            txtUsername.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing without a selected database, because the dictionary is initialised from its
    ''' connection string.
    ''' </summary>
    Public Sub TranslateComponents()
        If SelectedDatabase Is Nothing Then
            Return
        End If

        ' Restore the native texts so the translation below always starts from the source terms.
        lblPlaceholderUtilizador.Text = NativeTermsDictionary("lblPlaceholderUtilizador")
        lblPlaceholderPassword.Text = NativeTermsDictionary("lblPlaceholderPassword")
        lblAssemblyVersion.Text = NativeTermsDictionary("lblAssemblyVersion")
        lblNomeCliente.Text = NativeTermsDictionary("lblNomeCliente")
        lblPartnershipCert.Text = NativeTermsDictionary("lblPartnershipCert")
        lblASOFT.Text = NativeTermsDictionary("lblASOFT")

        ' The external login buttons exist only for some profiles, so each lookup is guarded.
        If form.Controls.ContainsKey("btnAutenticacaoExterna") Then
            Dim btn As Control = form.Controls.Find("btnAutenticacaoExterna", False).FirstOrDefault
            If btn IsNot Nothing Then btn.Text = NativeTermsDictionary("btnAutenticacaoExterna")
        End If

        If form.Controls.ContainsKey("editBotaoAutenticacaoExterna") Then
            Dim btn As Control = form.Controls.Find("editBotaoAutenticacaoExterna", False).FirstOrDefault
            If btn IsNot Nothing Then btn.Text = NativeTermsDictionary("btnAutenticacaoExternaAAD")
        End If

        ' Re-initialised on each call with the current database and SelectedLanguage, so a change
        ' of either takes effect.
        DictionaryController.Initialize(SelectedDatabase.ConnectionString, 0, 0, Nothing, SelectedLanguage, NativeTermsList)
        DictionaryController.Instance.TranslateControl(lblPlaceholderUtilizador)
        DictionaryController.Instance.TranslateControl(lblPlaceholderPassword)
        DictionaryController.Instance.TranslateControl(lblAssemblyVersion)
        DictionaryController.Instance.TranslateControl(lblNomeCliente)
        DictionaryController.Instance.TranslateControl(lblPartnershipCert)
        DictionaryController.Instance.TranslateControl(lblASOFT)
        If form.Controls.ContainsKey("btnAutenticacaoExterna") Then
            DictionaryController.Instance.TranslateControl(form.Controls.Find("btnAutenticacaoExterna", False).FirstOrDefault)
        End If
        If form.Controls.ContainsKey("editBotaoAutenticacaoExterna") Then
            DictionaryController.Instance.TranslateControl(form.Controls.Find("editBotaoAutenticacaoExterna", False).FirstOrDefault)
        End If

        ' Set after translation, so the empty-field prompts show the translated placeholder text.
        txtUsername.Properties.NullValuePrompt = lblPlaceholderUtilizador.Text
        txtPassword.Properties.NullValuePrompt = lblPlaceholderPassword.Text
    End Sub

    ''' <summary>
    ''' Logs out by starting a fresh instance of the executable and killing the current process.
    ''' Kill ends it at once, so no closing events run.
    ''' </summary>
    Public Shared Sub ExecutaLogout()
        System.Diagnostics.Process.Start(System.Windows.Forms.Application.ExecutablePath)
        System.Diagnostics.Process.GetCurrentProcess().Kill()
    End Sub

    ''' <summary>
    ''' Signs in through Okta using settings stored in the selected database, then logs into the
    ''' profile with the identity it returns. Returns True only when the profile is authenticated.
    ''' </summary>
    Friend Async Function LoginExterno() As Task(Of Boolean)
        Dim showingPleaseWaitScreen As Boolean = True
        Try
            RaiseEvent PleaseWaitScreenEvent(True, My.Resources.Errors.Login_Authentication)
            cmbDatabases.EditValue = Profile.Database.Descricao

            ' Reads the five provider settings stored under the AutenticacaoOkta module of the
            ' selected database.
            Dim listaValoresChaves = Configurations.GetValoresChaves(SelectedDatabase.ConnectionString,
                                                                        New List(Of ParModuloChave) From {
                                                                            New ParModuloChave With {.Modulo = "AutenticacaoOkta", .Chave = "Authority"},
                                                                            New ParModuloChave With {.Modulo = "AutenticacaoOkta", .Chave = "ClientId"},
                                                                            New ParModuloChave With {.Modulo = "AutenticacaoOkta", .Chave = "Scope"},
                                                                            New ParModuloChave With {.Modulo = "AutenticacaoOkta", .Chave = "RedirectUri"},
                                                                            New ParModuloChave With {.Modulo = "AutenticacaoOkta", .Chave = "ClientSecret"}
                                                                            }, 0)

            Dim configError As New BError
            ' If any setting is empty, no sign-in is attempted and the method returns False.
            If listaValoresChaves.Any(Function(c) String.IsNullOrEmpty(c.Valor)) Then
                configError.SetError("Existem configurações de autenticação Okta por preencher.")
            End If

            If configError.HasNoErrors Then
                Dim okta As New Lanletia.QuavaTia.AutenticacaoExterna.AutenticacaoOktaServico(
                    listaValoresChaves.FirstOrDefault(Function(c) c.Chave = "Authority")?.Valor,
                    listaValoresChaves.FirstOrDefault(Function(c) c.Chave = "ClientId")?.Valor,
                    listaValoresChaves.FirstOrDefault(Function(c) c.Chave = "Scope")?.Valor,
                    listaValoresChaves.FirstOrDefault(Function(c) c.Chave = "RedirectUri")?.Valor,
                    listaValoresChaves.FirstOrDefault(Function(c) c.Chave = "ClientSecret")?.Valor
                    )

                ' Awaited, so the UI thread stays free while the external sign-in runs.
                Dim result As BError = Await okta.AutenticaOktaAsync
                If result.HasNoErrors Then
                    Dim usernameAzureAD As String = result.GetID
                    ' The provider's ID becomes the user name, and the profile's special password
                    ' constant stands in for a typed password.
                    Dim bErrorLogin As BError = Profile.SetLogin(usernameAzureAD, Global.Lanletia.Shared.Libraries.Authentication.Profile.SpecialPass)

                    If bErrorLogin.HasErrors Then
                        MessageController.Instance.ShowMessage(bErrorLogin.GetErrorsAsString, MessageController.enumIcon.Error)
                    End If

                    If Profile.IsAuthenticated Then
                        username = usernameAzureAD
                        ' No password is kept, because the user never typed one.
                        password = String.Empty

                        RaiseEvent PleaseWaitScreenEvent(False, Nothing)
                        showingPleaseWaitScreen = False
                        Return True
                    End If
                Else
                    MessageController.Instance.ShowMessage(result.GetErrorsAsString, MessageController.enumIcon.Error)
                End If
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try
        If showingPleaseWaitScreen Then RaiseEvent PleaseWaitScreenEvent(False, Nothing)
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds the login screen for the current Profile and SelectedDatabase. Layout is suspended
    ''' so the control changes are applied in one pass.
    ''' </summary>
    Private Sub ConfiguraEcraLogin()
        form.SuspendLayout()

        ' The external login button is added or removed only on the form named frmLogin.
        If form.Name = "frmLogin" Then
            If Profile.AuthenticationType = IProfile.enumAuthenticationType.AutenticacaoAzureAD Then
                Dim btnLoginExterno As New DevExpress.XtraEditors.SimpleButton With {
                    .Text = NativeTermsDictionary("btnAutenticacaoExterna")
                }

                btnLoginExterno.Size = New System.Drawing.Size(150, 27)
                btnLoginExterno.Name = "btnAutenticacaoExterna"
                btnLoginExterno.Location = New System.Drawing.Point(245, 94)

                ' On a successful external login, the handler closes the form with OK, as Load
                ' does after an automatic login.
                AddHandler btnLoginExterno.Click, Async Sub(ss As Object, ee As EventArgs)
                                                      Dim sucesso As Boolean = Await LoginExterno()
                                                      If sucesso Then
                                                          form.DialogResult = DialogResult.OK
                                                          form.Close()
                                                      End If
                                                  End Sub

                ' Acrescenta o botão de login externo.
                form.Controls.Add(btnLoginExterno)
            Else
                ' Other authentication types get no external button, so any button left from an
                ' earlier database is removed.
                form.Controls.RemoveByKey("btnAutenticacaoExterna")
            End If
        End If


        ' Fields are hidden only when the database asks for it and no user name has been filled
        ' in. A prefilled user name keeps them visible.
        If SelectedDatabase.EscondeCamposLogin AndAlso String.IsNullOrEmpty(txtUsername.Text) Then
            txtUsername.Visible = False
            txtPassword.Visible = False
            btnLogin.Visible = False
            ' The background matches the layout without fields, except for EvreDex databases,
            ' which keep theirs.
            If SelectedDatabase.ApplicationType <> IProfile.enumApplicationType.EvreDex AndAlso form.Name = "frmLogin" Then form.BackgroundImage = My.Resources.Login_SemCampos
        Else
            txtUsername.Visible = True
            txtPassword.Visible = True
            btnLogin.Visible = True
            If SelectedDatabase.ApplicationType <> IProfile.enumApplicationType.EvreDex AndAlso form.Name = "frmLogin" Then form.BackgroundImage = My.Resources.Login_ComCampos
        End If

        ' Applies all the visibility and control changes made above in one layout pass.
        form.ResumeLayout()
    End Sub
End Class
