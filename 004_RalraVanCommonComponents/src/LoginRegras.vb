Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries.Authentication
Imports System.IO
Imports System.Reflection
Imports System.Drawing
Imports Lanletia.Shared.Libraries.Helpers
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks
Imports Lanletia.Shared.Libraries.Configurations
Imports Lanletia.QuavaTia.AutenticacaoExterna
Imports RalraVan.CommonComponents.Authentication
Imports Newtonsoft.Json
''' <summary>
''' Drives the login screen: password, forced ("god mode"), Okta and Azure AD sign-in against an
''' IProfile that comes from ProfilerLogin for the chosen database, plus helpers the form uses for
''' texts, logo, cultures, news and local-network checks. The form builds one instance and keeps it,
''' since TentativasLogin and Profile carry state from one attempt to the next, and AtualizaProfile
''' must be called when the user picks another database. Each sign-in method raises
''' PleaseWaitScreenEvent with True at the start and with False on every exit, shows failures
''' through MessageController, and logs unexpected exceptions through BError.LogSystemError rather
''' than throwing them.
''' </summary>
Public Class LoginRegras

    ''' <summary>
    ''' The form that Login closes with DialogResult.Cancel once the attempt limit of the selected
    ''' database is reached.
    ''' </summary>
    Public FormularioAssociado As System.Windows.Forms.Form = Nothing
    ''' <summary>
    ''' Counts Login calls made on this instance, across databases; it goes up before any check and
    ''' nothing here sets it back to zero.
    ''' </summary>
    Public TentativasLogin As Integer = 0
    Public AplicacaoId As IProfile.enumApplicationID
    ''' <summary>
    ''' Filled once by ConfiguraDicionario from the constructor; because Dictionary.Add throws on a
    ''' key it already holds, a second ConfiguraDicionario call on the same dictionary fails at its
    ''' first Add.
    ''' </summary>
    Private _ListaTermosDicionario As New Dictionary(Of String, String)
    Property ListaTermosDicionario As Dictionary(Of String, String)
        Get
            Return _ListaTermosDicionario
        End Get
        Set(value As Dictionary(Of String, String))
            _ListaTermosDicionario = value
        End Set
    End Property

    ''' <summary>
    ''' Terms with no keys, kept in insertion order; unlike the dictionary, repeated
    ''' ConfiguraDicionario calls only append duplicates.
    ''' </summary>
    Public ListaTermos As New List(Of String)
    ''' <summary>
    ''' Holds the login state that the sign-in methods read back (IsCredentialsAuthenticated,
    ''' IsAuthenticated); AtualizaProfile swaps it for the profile of another database.
    ''' </summary>
    Private _Profile As IProfile
    Public Property Profile As IProfile
        Get
            Return _Profile
        End Get
        Set(value As IProfile)
            _Profile = value
        End Set
    End Property

    ''' <summary>
    ''' Called with True and a message to show the wait screen, and with False and Nothing to hide
    ''' it.
    ''' </summary>
    Public Delegate Sub PleaseWaitScreenEventHandler(ByVal mostra As Boolean, ByVal mensagem As String)

    Public Event PleaseWaitScreenEvent As PleaseWaitScreenEventHandler

    ''' <summary>
    ''' The profile is built from the database given here, so a later database choice needs
    ''' AtualizaProfile before Login.
    ''' </summary>
    Public Sub New(formularioAssociado As System.Windows.Forms.Form, aplicacaoId As IProfile.enumApplicationID, basesDeDadosLogin As IProfileDatabase)
        Me.FormularioAssociado = formularioAssociado
        Me.AplicacaoId = aplicacaoId
        Me.Profile = ProfilerLogin.GetProfile(basesDeDadosLogin)
        ConfiguraDicionario()
    End Sub

#Region "Login e respectivas validações"
    Public Function Login(ByVal nomeUtilizador As String, ByVal palavraPasse As String, ByVal baseDeDadosSelecionada As IProfileDatabase) As Boolean
        ' Shortcut for the usual password login, with both god mode and the licence skip turned
        ' off.
        Return Login(nomeUtilizador, palavraPasse, baseDeDadosSelecionada, False, False)
    End Function

    Public Function Login(ByVal nomeUtilizador As String, ByVal palavraPasse As String, ByVal baseDeDadosSelecionada As IProfileDatabase, godMode As Boolean, naoValidaLicenca As Boolean) As Boolean
        ' Tracks whether the wait screen is still up, so that after a caught exception the final
        ' check hides it exactly once.
        Dim mostrandoEcraEspera As Boolean = True
        Dim erro As BError = Nothing
        Try
            ' Raised before anything else, so the 2FA dialog further down opens while the wait
            ' screen is still showing.
            RaiseEvent PleaseWaitScreenEvent(True, My.Resources.Errors.Login_Authentication)

            Me.TentativasLogin += 1

            erro = New BError()

            If (godMode) Then
                ' In god mode the password is not passed at all; the profile is set from the user
                ' name and the naoValidaLicenca flag alone.
                erro = Me.Profile.SetLoginGodMode(nomeUtilizador, naoValidaLicenca)

            Else
                erro = Me.Profile.SetLogin(nomeUtilizador, palavraPasse)
            End If

            ' Credentials passing is not the same as a finished sign-in: when IsAuthenticated is
            ' still false, the only other way to succeed is the second-factor branch below.
            If Me.Profile.IsCredentialsAuthenticated Then

                If (Me.Profile.IsAuthenticated) Then
                    RaiseEvent PleaseWaitScreenEvent(False, Nothing)
                    mostrandoEcraEspera = False
                    Return True
                Else
                    ' AndAlso short-circuits in order: the code is only sent when 2FA is required,
                    ' and the dialog only opens when sending succeeded; the machine is marked
                    ' trustworthy only after the dialog returns OK.
                    If Me.Profile.RequiresTwoFactorAuthentication AndAlso Me.Profile.NotifyTwoFactorAuthentication() AndAlso ValidaAutenticacao2Fatores() Then
                        Me.Profile.SetMachineAsTrustWorthy()

                        RaiseEvent PleaseWaitScreenEvent(False, Nothing)
                        Return True
                    End If
                End If

            End If

            ' Reached by every failure that does not throw: wrong credentials, a declined or
            ' failed second factor, or 2FA not required while the profile stays unauthenticated.
            RaiseEvent PleaseWaitScreenEvent(False, Nothing)
            mostrandoEcraEspera = False

            ' Only Validate-type errors from the SetLogin or SetLoginGodMode result are shown.
            MessageController.Instance.ShowMessage(erro.GetErrorsAsString(BError.enumErrorType.Validate), MessageController.enumIcon.Error)

            'Se exceder o número de tentativas definidas para a Base de Dados Selecionada, a aplicação FECHA
            If (Me.TentativasLogin = baseDeDadosSelecionada.NrTentativas) Then
                ' Compared with =, so with NrTentativas 3 the third failed call closes the form,
                ' given the counter started at zero for this instance.
                Me.FormularioAssociado.DialogResult = DialogResult.Cancel
                Me.FormularioAssociado.Close()
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        ' True here only when an exception skipped the hide at the normal failure path.
        If (mostrandoEcraEspera) Then
            RaiseEvent PleaseWaitScreenEvent(False, Nothing)
        End If

        Return False
    End Function

    Public Sub ConfiguraDicionario()

        ' The trailing colon and space belong to the display text; the ListaTermos entry below
        ' strips them.
        Dim versao As String = "Versão: "
        Dim nomeCliente As String = "Licenciado a"
        Dim certificadoDaParceria As String = "Microsoft Certified Partner Nº 3151288"
        Dim aSoft As String = "Assoft Nº 933/D/03"
        Dim autenticacao2Fatores As String = "Foi enviado um código de validação para o email {0}. Por favor verifique a sua inbox."
        Dim autenticacaoExterna As String = "Autenticação Externa"
        Dim atualizarVersaoCrystal As String = "Atualizar versão Crystal Report"
        Dim bemVindo As String = "Bem-vindo de volta!"
        Dim ou As String = "ou"
        Dim saberMais As String = "Saber mais"
        Dim assistenciaTecnica As String = "Assistência Técnica"
        Dim autenticacaoAzureAD As String = "Entrar com conta Azure"

        ' Keys are the identifiers the form looks up; values are the text shown for them.
        ListaTermosDicionario.Add("NomeUtilizador", "Utilizador")
        ListaTermosDicionario.Add("Password", "Palavra-Passe")
        ListaTermosDicionario.Add("Versao", versao)
        ListaTermosDicionario.Add("NomeCliente", nomeCliente)
        ListaTermosDicionario.Add("CertificadoParceria", certificadoDaParceria)
        ListaTermosDicionario.Add("ASOFT", aSoft)
        ListaTermosDicionario.Add("BasesDeDados", "Bases de Dados")
        ListaTermosDicionario.Add("Autenticacao2Fatores", autenticacao2Fatores)
        ListaTermosDicionario.Add("BotaoAutenticacaoExterna", autenticacaoExterna)
        ListaTermosDicionario.Add("BotaoAutenticacaoExternaAAD", autenticacaoAzureAD)
        ListaTermosDicionario.Add("AtualizarVersaoCrystal", atualizarVersaoCrystal)
        ListaTermosDicionario.Add("LabelBemVindo", bemVindo)
        ListaTermosDicionario.Add("LabelOu", ou)
        ListaTermosDicionario.Add("LabelSaberMais", saberMais)
        ListaTermosDicionario.Add("LabelAjudaTecnica", assistenciaTecnica)

        ListaTermos.Add("Utilizador")
        ListaTermos.Add("Palavra-Passe")
        ' TrimEnd(":"c) runs before Trim, so for "Versão: " the trailing space stops it and only
        ' Trim acts, giving "Versão:"; "Licenciado a" passes unchanged.
        ListaTermos.Add(versao.TrimEnd(":"c).Trim())
        ListaTermos.Add(nomeCliente.TrimEnd(":"c).Trim())
        ListaTermos.Add(certificadoDaParceria)
        ListaTermos.Add(aSoft)
        ListaTermos.Add("Base de Dados")
        ' These two entries come from the Errors resource file, so their text follows that
        ' resource rather than a literal here.
        ListaTermos.Add(My.Resources.Errors.Login_AuthenticationFailed_Msg)
        ListaTermos.Add(My.Resources.Errors.NúmeroDeParâmetrosErradosParaAutenticaçãoE)
        ListaTermos.Add(autenticacao2Fatores)
        'Termos Usados na aplicação de controlo de licenças!
        ListaTermos.Add("Aplicação fechada por falta de licenças!")
        ListaTermos.Add("Insira uma licença para a aplicação")
        ListaTermos.Add("Insira uma licença para aceder à aplicação.")
        ListaTermos.Add("Não existem chaves disponíveis! Totais: {0} Usadas: {1}")
        Me.ListaTermos.Add("O administrador desligou-o do sistema.")
        'Erros de aplicação
        Me.ListaTermos.Add("Lamentamos, mas ocorreu uma situação inesperada")
        Me.ListaTermos.Add("Ocorreu um problema com o servidor de Base de Dados")
        Me.ListaTermos.Add("Na Lanletia, estamos prontos para lidar com qualquer situação imprevista como esta! Pode registar uma situação na área de comentários ou entrar em contacto connosco para o podermos ajudar!")
        Me.ListaTermos.Add("Ocorreu uma situação imprevista com o servidor de bases de dados, esta situação pode ocorrer por problemas de rede ou com o próprio servidor! Uma situação imprevista como esta deve ser em primeiro lugar analisada junto da equipa de TI, ou pode registar uma situação na área de comentários ou entrar em contacto connosco para o podermos ajudar!")
        'Termos Usados na autenticação externa!
        Me.ListaTermos.Add(autenticacaoExterna)
        Me.ListaTermos.Add(autenticacaoAzureAD)
        Me.ListaTermos.Add(atualizarVersaoCrystal)
        Me.ListaTermos.Add(bemVindo)
        Me.ListaTermos.Add(ou)
        Me.ListaTermos.Add(saberMais)
        Me.ListaTermos.Add(assistenciaTecnica)
        ' The {0} placeholders in this group are left for the caller to fill, in GB.
        Me.ListaTermos.Add("O sistema já não tem espaço disponível para o seu correcto funcionamento: {0} GB.")
        Me.ListaTermos.Add("Para poder continuar a usar a aplicação tem de contactar a Lanletia (suporte@empresa.example).")
        Me.ListaTermos.Add("O Sistema está sem espaço disponível na base de dados e prestes a atingir o limite da base de dados: {0} GB.")
        Me.ListaTermos.Add("Se não libertar espaço imediatamente o sistema pode ficar instável ou não funcionar! Contacte a Lanletia com urgência (suporte@empresa.example).")
        Me.ListaTermos.Add("O Espaço disponível na base de dados está a atingir o limite reservado: {0} GB.")
        Me.ListaTermos.Add("Deverá executar procedimentos de limpeza de dados ou solicitar à Lanletia (suporte@empresa.example) o aumento do espaço disponível.")
    End Sub

    Public Function TraduzTextoComponente(ByVal conexao As String, ByVal textoATraduzir As String) As String
        ' The connection string only acts as a gate: with none, the result is String.Empty and
        ' DictionaryController is never called.
        If (Not String.IsNullOrEmpty(conexao)) Then
            Return DictionaryController.Instance.Translate(textoATraduzir)
        End If
        Return String.Empty
    End Function

    Private Function ValidaAutenticacao2Fatores() As Boolean
        ' The dialog gets this instance, so it works on the same Profile that has just passed
        ' credentials.
        Dim frm As New frmTwoFactorAuthentication(Me)
        Return frm.ShowDialog = DialogResult.OK
    End Function

#End Region

    Public Function CarregaCulturas() As List(Of StringHelper)
        ' Each call builds a new list of culture name and short label pairs, in this order.
        Return New List(Of StringHelper) From {
         New StringHelper("pt-PT", "PT"),
         New StringHelper("es-ES", "ES"),
         New StringHelper("en-US", "EN"),
         New StringHelper("pt-BR", "BR")
     }
    End Function

    Public Function CarregaImagemLogin(ByVal conexao As String) As Image
        Dim logoByte() As Byte
        If (Not String.IsNullOrEmpty(conexao)) Then
            ' Without an ORDER BY, the row read is whichever one the server returns first; a NULL
            ' or missing value leaves logoByte empty and the method returns Nothing.
            logoByte = BUtils.ACByteNullable(DBHelper.ExecuteScalar(conexao, "select top 1 LogoCaixaLogin from Company"))
            If (logoByte IsNot Nothing AndAlso logoByte.Length > 0) Then
                ' The stream stays open with the image, as GDI+ reads from it while the image lives.
                Return Image.FromStream(New MemoryStream(logoByte))
            End If
        End If
        ' Also returned when no connection string is given, so the caller must handle a missing
        ' logo.
        Return Nothing
    End Function

    Public Function ObtemImagemResources(ByVal nomeImagem As String) As Image
        Dim _resx As Image = Nothing
        Try
            ' The name given is appended to the RalraVan.CommonComponents namespace, so it must
            ' include the folder path and extension as embedded; an unknown name gives a null
            ' stream and the result is Nothing.
            Dim stream = Assembly.GetExecutingAssembly().GetManifestResourceStream($"RalraVan.CommonComponents.{nomeImagem}")
            If Not IsNothing(stream) Then
                _resx = Image.FromStream(stream)
            End If
        Catch ex As Exception
            ' A stream that is not a valid image makes Image.FromStream throw; the error is logged
            ' and Nothing is returned.
            BError.LogSystemError(ex)
        End Try

        Return _resx
    End Function

    Public Shared Function VerificaVersaoCrystalReport() As Boolean
        Try
            ' Loads by full strong name, so only that exact assembly identity counts; any failure
            ' to load, of any kind, gives False.
            Assembly.Load("CrystalDecisions.CrystalReports.Engine, Version=13.0.4000.0, Culture=neutral, PublicKeyToken=692fbea5521e1304")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub AtualizaProfile(ByVal baseDeDados As IProfileDatabase)
        ' The old profile and any login state it held stop being reachable through this class.
        Me.Profile = Nothing
        Me.Profile = ProfilerLogin.GetProfile(baseDeDados)
    End Sub
    Public Shared Function VerificaCondicoesGodMode(ByVal conexaoBaseDados As String) As Boolean
        Return BUtils.VerificaCondicoesGodMode(conexaoBaseDados)
    End Function

    Public Shared Function VerificaIP() As Boolean
        ' True when at least one local IPv4 address lies in one of the ranges listed in
        ' VerificarIpsLocais.
        Return Not String.IsNullOrEmpty(VerificarIpsLocais())
    End Function

    Public Shared Function VerificarIpsLocais() As String
        Dim _ipNaGama As String = String.Empty
        Dim gamasIps = New List(Of String) From {
                "192.168.99.0/24",
                "192.168.1.66/24",
                "192.168.87.0/24",
                "100.102.0.0/16"
            }
        Dim hostName As String = Dns.GetHostName()
        ' Dns.GetHostEntry is not wrapped in a Try, so a resolution error reaches the caller.
        Dim ipAddresses As IPAddress() = Dns.GetHostEntry(hostName).AddressList

        For Each adr As IPAddress In ipAddresses
            ' Only IPv4 addresses are tested; IPv6 entries are skipped.
            If adr.AddressFamily = AddressFamily.InterNetwork Then
                ' The loop never stops early, so when several addresses match, the last one found
                ' is returned; with no match the result stays String.Empty.
                gamasIps.ForEach(Sub(gama)

                                     If LoginRegras.VerificaIP(adr.ToString(), gama) Then
                                         _ipNaGama = adr.ToString()

                                     End If
                                 End Sub)

            End If
        Next

        Return _ipNaGama
    End Function

    Private Shared Function VerificaIP(enderecoIp As String, cidrMask As String) As Boolean
        Dim splitCidr = cidrMask.Split("/"c)
        Dim cidr As Integer = Integer.Parse(splitCidr(1))
        ' Both addresses are read with BitConverter in host byte order, and the mask below is
        ' turned into the same layout, so the comparison holds on either byte order.
        Dim network As Integer = BitConverter.ToInt32(IPAddress.Parse(splitCidr(0)).GetAddressBytes(), 0)
        Dim ipAddress32 As Integer = BitConverter.ToInt32(IPAddress.Parse(enderecoIp).GetAddressBytes(), 0)
        Dim netmask As Integer = IPAddress.HostToNetworkOrder(-1 << (32 - cidr))
        Return ((ipAddress32 And netmask) = (network And netmask))
    End Function

    Public Async Function GetNoticias(ByVal linguaSelecionada As String) As Task(Of List(Of Noticia))
        Dim url As String = "https://jornal.empresa.example/api/noticias?lingua={0}&maisRecentes=true&topRegistos=2"
        Dim _client As New System.Net.Http.HttpClient()
        _client.DefaultRequestHeaders.Clear()

        _client.DefaultRequestHeaders.Add("Authorization", Lanletia.Shared.Libraries.Authentication.Profile.SpecialPass)

        ' Only the first two characters of the lowercased culture are sent, so "pt-PT" and "pt-BR"
        ' both ask for "pt"; a value shorter than two characters makes Substring throw.
        Dim _response As String = Await _client.GetStringAsync(String.Format(url, linguaSelecionada.ToLower.Substring(0, 2)))
        ' A failed HTTP status makes GetStringAsync throw, and nothing here catches it, so the
        ' awaiting caller receives the exception.
        Return JsonConvert.DeserializeObject(Of List(Of Noticia))(_response)
    End Function

#Region "SSO Authentication"
    Public Async Function LoginExterno(ByVal baseDeDados As IProfileDatabase) As Task(Of Boolean)
        Try

            RaiseEvent PleaseWaitScreenEvent(True, My.Resources.Errors.Login_Authentication)

            ' All five Okta settings are read in one call from the chosen database; the trailing 0
            ' is passed through as is.
            Dim parametrosAutenticacaoOkta As List(Of ParModuloChave) = GetValoresChaves(baseDeDados.ConnectionString, New List(Of ParModuloChave)({
                New ParModuloChave() With {.Modulo = "AutenticacaoOkta", .Chave = "Authority"},
                New ParModuloChave() With {.Modulo = "AutenticacaoOkta", .Chave = "ClientId"},
                New ParModuloChave() With {.Modulo = "AutenticacaoOkta", .Chave = "Scope"},
                New ParModuloChave() With {.Modulo = "AutenticacaoOkta", .Chave = "RedirectUri"},
                New ParModuloChave() With {.Modulo = "AutenticacaoOkta", .Chave = "ClientSecret"}
            }), 0)

            Dim entradaErro As New BError()

            'Validar Parametros com valores em branco e preencher o erro
            If (parametrosAutenticacaoOkta.Any(Function(c) String.IsNullOrEmpty(c.Valor))) Then
                entradaErro.SetError("Existem configurações de autenticação Okta por preencher.", BError.enumErrorType.Validate)
            End If

            If entradaErro.HasNoErrors Then
                ' Each value is looked up by key; the blank check above has already stopped the
                ' flow if any of them is empty.
                Dim servicoAutenticaOkta As New AutenticacaoOktaServico(parametrosAutenticacaoOkta.FirstOrDefault(Function(c) c.Chave = "Authority")?.Valor, parametrosAutenticacaoOkta.FirstOrDefault(Function(c) c.Chave = "ClientId")?.Valor, parametrosAutenticacaoOkta.FirstOrDefault(Function(c) c.Chave = "Scope")?.Valor, parametrosAutenticacaoOkta.FirstOrDefault(Function(c) c.Chave = "RedirectUri")?.Valor, parametrosAutenticacaoOkta.FirstOrDefault(Function(c) c.Chave = "ClientSecret")?.Valor)

                'Autenticação no SSO Okta
                entradaErro.Merge(Await servicoAutenticaOkta.AutenticaOktaAsync())

                'Efetuar Login caso SSO Ok
                If entradaErro.HasNoErrors Then
                    ' After a successful Okta sign-in, GetID of the merged result carries the user
                    ' email used as the login name.
                    Dim userEmail As String = entradaErro.GetID()
                    ' Profile.SpecialPass stands in for the password, since the user's identity
                    ' comes from Okta rather than from a typed password.
                    Dim erro As BError = Me.Profile.SetLogin(userEmail, Lanletia.Shared.Libraries.Authentication.Profile.SpecialPass)
                    If erro.HasErrors() Then
                        MessageController.Instance.ShowMessage(erro.GetErrorsAsString(BError.enumErrorType.Validate), MessageController.enumIcon.Error)
                    End If

                    ' If SetLogin fails, its message has already been shown; entradaErro then has
                    ' no errors, so the block below shows nothing more.
                    If (Me.Profile.IsAuthenticated) Then
                        RaiseEvent PleaseWaitScreenEvent(False, Nothing)
                        Return True
                    End If
                End If
            End If

            If entradaErro.HasErrors() Then
                MessageController.Instance.ShowMessage(entradaErro.GetErrorsAsString(BError.enumErrorType.Validate), MessageController.enumIcon.Error)
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try
        ' Every way out but a sign-in hides the please-wait screen shown at the start.
        RaiseEvent PleaseWaitScreenEvent(False, Nothing)
        Return False
    End Function

    Public Async Function LoginAzureAD(ByVal baseDeDados As IProfileDatabase, ByVal utilizadorLogado As String) As Task(Of Boolean)
        Try

            RaiseEvent PleaseWaitScreenEvent(True, My.Resources.Errors.Login_Authentication)

            ' Only ClientId and TenantId are needed for Azure AD; any blank value becomes a
            ' validation error and no Azure call is made.
            Dim parametrosAutenticacaoAzureAD As List(Of ParModuloChave) = GetValoresChaves(baseDeDados.ConnectionString, New List(Of ParModuloChave)({
                New ParModuloChave() With {.Modulo = "AutenticacaoAzureAD", .Chave = "ClientId"},
                New ParModuloChave() With {.Modulo = "AutenticacaoAzureAD", .Chave = "TenantId"}
            }), 0)

            Dim entradaErro As New BError()

            'Validar Parametros com valores em branco e preencher o erro
            If (parametrosAutenticacaoAzureAD.Any(Function(c) String.IsNullOrEmpty(c.Valor))) Then
                entradaErro.SetError("Existem configurações da autenticação Azure AD por preencher.", BError.enumErrorType.Validate)
            End If

            If entradaErro.HasNoErrors Then
                ' The third service argument is passed as an empty string.
                Dim servicoAutenticaAzureAD As New AutenticacaoAzureADServico(parametrosAutenticacaoAzureAD.FirstOrDefault(Function(c) c.Chave = "ClientId")?.Valor, parametrosAutenticacaoAzureAD.FirstOrDefault(Function(c) c.Chave = "TenantId")?.Valor, "")

                'Autenticação no Serviço Azure AD
                entradaErro.Merge(Await servicoAutenticaAzureAD.AutenticaAzureADAsync())

                'Efetuar Login caso SSO Ok
                If entradaErro.HasNoErrors AndAlso Not String.IsNullOrEmpty(entradaErro.GetID()) Then
                    Dim userEmail As String = entradaErro.GetID()

                    ' The ID is expected in the form name@domain;code: the part before ";" is the
                    ' email, and the part of the email before "@" becomes the user code.
                    Dim dados() As String = userEmail.Split(";"c)
                    Dim userEmailAtualizado As String = dados(0)

                    Dim userCodigo As String = userEmailAtualizado.Split("@"c)(0)
                    Dim userDataTerminus As String = dados(1)

                    ' With an empty code part, as in name@domain; the user code "name" is used in
                    ' its place.
                    If String.IsNullOrEmpty(userDataTerminus) Then
                        userDataTerminus = userCodigo
                    End If

                    ' When the form already has a signed-in user, the Azure account must match it
                    ' exactly, case included; on mismatch this path shows its own message and
                    ' hides the wait screen before returning, skipping the shared tail.
                    If Not String.IsNullOrEmpty(utilizadorLogado) AndAlso Not utilizadorLogado.Equals(userCodigo) Then
                        entradaErro.SetError("O utilizador que introduziu não é o da sessão iniciada.", BError.enumErrorType.Validate)
                        MessageController.Instance.ShowMessage(entradaErro.GetErrorsAsString(BError.enumErrorType.Validate), MessageController.enumIcon.Error)
                        RaiseEvent PleaseWaitScreenEvent(False, Nothing)
                        Return False
                    End If

                    ' The email must pass IsEmail and the user code must not be empty; otherwise
                    ' the generic account-information error is set instead of trying the profile.
                    If (entradaErro.HasNoErrors AndAlso entradaErro.IsEmail(userEmailAtualizado) AndAlso Not String.IsNullOrEmpty(userCodigo)) Then
                        Me.Profile.AutenticaPorAzureAD(userCodigo, userDataTerminus, userEmailAtualizado)
                        If (Me.Profile.IsAuthenticated) Then
                            RaiseEvent PleaseWaitScreenEvent(False, Nothing)
                            Return True
                        Else
                            ' AutenticaPorAzureAD returned but left the profile unauthenticated,
                            ' which is reported as an unknown user.
                            entradaErro.SetError("Utilizador não encontrado.", BError.enumErrorType.Validate)
                        End If
                    Else
                        entradaErro.SetError("Erro ao carregar informação da conta do utilizador.", BError.enumErrorType.Validate)
                    End If
                End If
            End If

            If entradaErro.HasErrors() Then
                MessageController.Instance.ShowMessage(entradaErro.GetErrorsAsString(BError.enumErrorType.Validate), MessageController.enumIcon.Error)
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try
        ' Every way out but a sign-in hides the please-wait screen shown at the start.
        RaiseEvent PleaseWaitScreenEvent(False, Nothing)
        Return False
    End Function

#End Region
End Class
