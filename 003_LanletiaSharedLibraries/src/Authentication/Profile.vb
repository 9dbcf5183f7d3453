Namespace Authentication

    ''' <summary>
    ''' Perfil do utilizador autenticado: o login (base de dados, Active Directory, Okta/Azure AD), a autenticação de 2
    ''' fatores e as máquinas de confiança. Cada aplicação dá a sua leitura do utilizador (CheckLogin, LoadUser, ...).
    ''' </summary>
    Public MustInherit Class Profile
        Implements IProfile

        ''' <summary>
        ''' Valor mestre, gerado ao acaso em cada processo: nenhum valor é distribuído com o produto, e nenhuma entrada
        ''' vazia ou escrita o iguala (começa por um carácter de controlo).
        ''' </summary>
        Public Shared ReadOnly Property SpecialPass As String = ChrW(1) & NovoSegredo()

        ''' <summary>
        ''' Minutes from NotifyTwoFactorAuthentication until DataLimite. After that,
        ''' ValidateTwoFactorAuthenticationCode rejects the code.
        ''' </summary>
        Private Const MinutosValidadeCodigo As Integer = 10

        ''' <summary>
        ''' This class writes only some of these fields: _UserName, the three authentication flags,
        ''' _FailedLogins, _ApplicationStyle, _WindowTabStyle and _IsMachineTrustWorthy. It never
        ''' sets the others, so they keep their defaults unless a derived class sets them.
        ''' </summary>
        Protected _UserId As Integer
        Protected _EmployeeId As Integer
        Protected _Name As String
        Protected _UserName As String
        Protected _Domain As String
        Protected _LastChangePassword As Date?
        Protected _HasAuthenticationPolicies As Boolean
        Protected _WindowTabStyle As Boolean
        Protected _ApplicationStyle As String
        Protected _DataAtualizacaoEstiloAplicacao As Date?
        Protected _EntId As Integer?
        Protected _UnitId As String
        Protected _FailedLogins As Integer?
        Protected _Admin As Boolean
        Protected _ClientCodeAlWeb As String
        Protected _ClientTypeAlWeb As Integer
        Protected _UsaTaskManager As Boolean
        Protected _UpdPass As Boolean
        Protected _Photo As Byte()
        Protected _Email As String
        Protected _HasTwoFactorAuthentication As Boolean
        Protected _IsMachineTrustWorthy As Boolean
        Protected _NaoValidaLicenca As Boolean
        Protected _IsEscapeUser As Boolean
        Protected _IsAuthenticated As Boolean
        Protected _IsCredentialsAuthenticated As Boolean
        ''' <summary>
        ''' Nullable. While it is unset, AuthenticationType returns the enum's default value (0)
        ''' through GetValueOrDefault.
        ''' </summary>
        Protected _AuthenticationType As IProfile.enumAuthenticationType?
        ''' <summary>Utilizador do Active Directory que validou o login; Nothing nos outros tipos de autenticação.</summary>
        Protected userPrincipal As System.DirectoryServices.AccountManagement.UserPrincipal
        ''' <summary>
        ''' The second-factor code waiting to be checked. Each NotifyTwoFactorAuthentication
        ''' replaces it, so only the latest code counts. ValidateTwoFactorAuthenticationCode clears
        ''' it on success, so a code completes at most one login.
        ''' </summary>
        Private _CodigoDoisFatores As TwoFactorAuthentication.Models.TwoFactorAuthentication

        Public Sub New(applicationId As IProfile.enumApplicationID, database As IProfileDatabase)
            Me.ApplicationID = applicationId
            Me.Database = database
            ' Without a database, ApplicationType is None. CustomerName uses ?. and returns
            ' Nothing, but ConnectionString reads Database.ConnectionString directly.
            Me.ApplicationType = If(database Is Nothing, IProfile.enumApplicationType.None, database.ApplicationType)
        End Sub

#Region "Propriedades"

        Public ReadOnly Property ApplicationID As IProfile.enumApplicationID Implements IProfile.ApplicationID
        Public ReadOnly Property Database As IProfileDatabase Implements IProfile.Database
        Public Property ApplicationType As IProfile.enumApplicationType Implements IProfile.ApplicationType
        Public Property DomainUsername As String Implements IProfile.DomainUsername
        Public Property DomainPassword As String Implements IProfile.DomainPassword

        Public ReadOnly Property ConnectionString As String
            Get
                Return Database.ConnectionString
            End Get
        End Property

        Public Overridable ReadOnly Property AuthenticationType As IProfile.enumAuthenticationType Implements IProfile.AuthenticationType
            Get
                Return _AuthenticationType.GetValueOrDefault()
            End Get
        End Property

        Public Overridable ReadOnly Property Domain As String Implements IProfile.Domain
            Get
                Return _Domain
            End Get
        End Property

        Public ReadOnly Property UserId As Integer Implements IProfile.UserId
            Get
                Return _UserId
            End Get
        End Property
        Public ReadOnly Property CustomerName As String Implements IProfile.CustomerName
            Get
                Return Database?.NomeCliente
            End Get
        End Property
        Public ReadOnly Property EmployeeId As Integer Implements IProfile.EmployeeId
            Get
                Return _EmployeeId
            End Get
        End Property
        Public ReadOnly Property IsAuthenticated As Boolean Implements IProfile.IsAuthenticated
            Get
                Return _IsAuthenticated
            End Get
        End Property
        Public ReadOnly Property IsCredentialsAuthenticated As Boolean Implements IProfile.IsCredentialsAuthenticated
            Get
                Return _IsCredentialsAuthenticated
            End Get
        End Property
        Public ReadOnly Property NaoValidaLicenca As Boolean Implements IProfile.NaoValidaLicenca
            Get
                Return _NaoValidaLicenca
            End Get
        End Property
        Public ReadOnly Property Name As String Implements IProfile.Name
            Get
                Return _Name
            End Get
        End Property
        Public ReadOnly Property UserName As String Implements IProfile.UserName
            Get
                Return _UserName
            End Get
        End Property
        Public ReadOnly Property ApplicationStyle As String Implements IProfile.ApplicationStyle
            Get
                Return _ApplicationStyle
            End Get
        End Property
        Public ReadOnly Property DataAtualizacaoEstiloAplicacao As Date? Implements IProfile.DataAtualizacaoEstiloAplicacao
            Get
                Return _DataAtualizacaoEstiloAplicacao
            End Get
        End Property
        Public ReadOnly Property WindowTabStyle As Boolean Implements IProfile.WindowTabStyle
            Get
                Return _WindowTabStyle
            End Get
        End Property
        Public ReadOnly Property LastChangePassword As Date? Implements IProfile.LastChangePassword
            Get
                Return _LastChangePassword
            End Get
        End Property
        ''' <summary>A palavra-passe ainda não foi mudada pelo utilizador (Utilizadores.UpdPass).</summary>
        Public ReadOnly Property MustChangePassword As Boolean Implements IProfile.MustChangePassword
            Get
                Return _UpdPass
            End Get
        End Property
        Public ReadOnly Property HasAuthenticationPolicies As Boolean Implements IProfile.HasAuthenticationPolicies
            Get
                Return _HasAuthenticationPolicies
            End Get
        End Property
        Public ReadOnly Property Admin As Boolean Implements IProfile.Admin
            Get
                Return _Admin
            End Get
        End Property
        ''' <summary>O utilizador entrou em modo de Deus (SetLoginGodMode).</summary>
        Public ReadOnly Property IsEscapeUser As Boolean Implements IProfile.IsEscapeUser
            Get
                Return _IsEscapeUser
            End Get
        End Property
        Public ReadOnly Property EntID As Integer? Implements IProfile.EntID
            Get
                Return _EntId
            End Get
        End Property
        Public ReadOnly Property ClientCodeAlWeb As String Implements IProfile.ClientCodeAlWeb
            Get
                Return _ClientCodeAlWeb
            End Get
        End Property
        Public ReadOnly Property ClientTypeAlWeb As Integer Implements IProfile.ClientTypeAlWeb
            Get
                Return _ClientTypeAlWeb
            End Get
        End Property
        Public ReadOnly Property UnitId As String Implements IProfile.UnitId
            Get
                Return _UnitId
            End Get
        End Property
        ''' <summary>
        ''' If no count was ever set, FailedLogins reads 0.
        ''' </summary>
        Public ReadOnly Property FailedLogins As Integer Implements IProfile.FailedLogins
            Get
                Return _FailedLogins.GetValueOrDefault()
            End Get
        End Property
        Public ReadOnly Property UsaTaskManager As Boolean Implements IProfile.UsaTaskManager
            Get
                Return _UsaTaskManager
            End Get
        End Property
        Public ReadOnly Property UpdPass As Boolean Implements IProfile.UpdPass
            Get
                Return _UpdPass
            End Get
        End Property
        Public ReadOnly Property Email As String Implements IProfile.Email
            Get
                Return _Email
            End Get
        End Property
        Public ReadOnly Property HasTwoFactorAuthentication As Boolean Implements IProfile.HasTwoFactorAuthentication
            Get
                Return _HasTwoFactorAuthentication
            End Get
        End Property
        Public ReadOnly Property IsMachineTrustWorthy As Boolean Implements IProfile.IsMachineTrustWorthy
            Get
                Return _IsMachineTrustWorthy
            End Get
        End Property
        ''' <summary>
        ''' A second factor is needed only when the user has one and this machine is not trusted.
        ''' Login and SetLoginAzureAD use this value to decide whether accepted credentials also set
        ''' IsAuthenticated.
        ''' </summary>
        Public ReadOnly Property RequiresTwoFactorAuthentication As Boolean Implements IProfile.RequiresTwoFactorAuthentication
            Get
                Return _HasTwoFactorAuthentication AndAlso Not _IsMachineTrustWorthy
            End Get
        End Property

#End Region

#Region "Leitura do utilizador (por aplicação)"

        Public MustOverride Function CheckLogin(username As String, password As String) As BError Implements IProfile.CheckLogin
        ''' <summary>
        ''' Login treats a False return from either overload as invalid credentials. The first
        ''' overload serves SetLogin, SetLoginGodMode, SetLoginAzureAD and CarregaUtilizador. The
        ''' second serves SetLoginWeb with its device string.
        ''' </summary>
        Protected MustOverride Function LoadUser(userName As String, naoValidaLicenca As Boolean) As Boolean
        Protected MustOverride Function LoadUser(userName As String, dispositivo As String) As Boolean
        Protected MustOverride Sub ResetFailedLogins(username As String) Implements IProfile.ResetFailedLogins
        Protected MustOverride Sub FailedLogin(username As String) Implements IProfile.FailedLogin

        ''' <summary>Lê o domínio e a conta de acesso ao Active Directory.</summary>
        Protected Overridable Sub LoadAuthenticationDomainSettings()
        End Sub

#End Region

#Region "Login"

        ''' <summary>
        ''' O nome de utilizador indicado ou, sem ele, o do Windows (login inferido).
        ''' </summary>
        Protected Function GetUserName(userName As String) As String
            ' An empty or Nothing name falls back to the Windows account running the process. For
            ' example, an InfereLogin with an empty box sends Environment.UserName to Active
            ' Directory.
            Return If(String.IsNullOrEmpty(userName), Environment.UserName, userName)
        End Function

        ''' <summary>Nome da máquina, guardado nas máquinas de confiança (Utilizador2FAMaq).</summary>
        Protected Function GetMachineUserName() As String
            Return Environment.MachineName
        End Function

        Public Function SetLogin(username As String, password As String) As BError Implements IProfile.SetLogin
            ' This is the desktop path. It runs the same flow as SetLoginWeb and differs only in
            ' the LoadUser overload, which it calls with naoValidaLicenca False.
            Return Login(username, password, Function(u) LoadUser(u, False))
        End Function

        Public Function SetLoginWeb(username As String, password As String, dispositivo As String) As BError Implements IProfile.SetLoginWeb
            Return Login(username, password, Function(u) LoadUser(u, dispositivo))
        End Function

        ''' <summary>
        ''' The steps run in order: reset the state, run the Active Directory check for AD types,
        ''' then CheckLogin, then load the user, then reset the failed-login count and set the
        ''' flags. A failing step returns its BError at once, so the flags stay False.
        ''' </summary>
        Private Function Login(username As String, password As String, carrega As Func(Of String, Boolean)) As BError
            ' Clearing the flags first means a failed attempt never keeps the authenticated state
            ' of a previous login on the same profile.
            _IsAuthenticated = False : _IsCredentialsAuthenticated = False : _IsEscapeUser = False
            _UserName = username
            userPrincipal = Nothing
            Dim err As New BError
            Select Case AuthenticationType
                ' Only these four types go to Active Directory. Every other type goes straight to
                ' CheckLogin with the name as typed.
                Case IProfile.enumAuthenticationType.InfereLogin, IProfile.enumAuthenticationType.PedeLogin, IProfile.enumAuthenticationType.PedeLoginComPath, IProfile.enumAuthenticationType.InfersLoginAndValidatesServerless
                    ' This must run before GetUser, which reads Domain, DomainUsername and
                    ' DomainPassword.
                    LoadAuthenticationDomainSettings()
                    Try
                        ' The last argument is True for every type here except InfereLogin. The
                        ' name passed is the typed one or, when empty, the Windows one.
                        userPrincipal = New ActiveDirectory(ConnectionString).GetUser(Domain, DomainUsername, DomainPassword, GetUserName(username), password, AuthenticationType <> IProfile.enumAuthenticationType.InfereLogin)
                        ' From here the AD account name replaces what was typed. CheckLogin,
                        ' LoadUser and the failed-login calls all use the AD name.
                        _UserName = userPrincipal.SamAccountName
                    Catch ex As Exceptions.BErrorException
                        ' With an empty name, as in an inferred login, no failed login is
                        ' recorded. The AD error is returned as it came.
                        If Not String.IsNullOrEmpty(username) Then FailedLogin(username)
                        Return ex.BError
                    End Try
            End Select

            ' Merge makes err the one BError returned on every path below.
            err.Merge(CheckLogin(_UserName, password))
            If err.HasErrors Then
                ' The failure counts against the resolved name, which is the AD account name for
                ' the AD types.
                FailedLogin(_UserName)
                Return err
            End If
            ' Here the credentials passed but the user could not be loaded. The method returns the
            ' generic message and, unlike a CheckLogin failure, records no failed login.
            If Not carrega(_UserName) Then
                err.SetError("Nome de utilizador ou palavra-passe inválidos.", BError.enumErrorType.Validate)
                Return err
            End If
            ' Success resets the stored counter and the copy in memory, so FailedLogins reads 0
            ' straight away.
            ResetFailedLogins(_UserName)
            _FailedLogins = 0
            _IsCredentialsAuthenticated = True
            ' When a second factor is required, the login stops halfway. The credentials are
            ' accepted, but IsAuthenticated waits for ValidateTwoFactorAuthenticationCode.
            _IsAuthenticated = Not RequiresTwoFactorAuthentication
            Return err
        End Function

        ''' <summary>
        ''' Entra sem palavra-passe; só os pontos de entrada que exigem o SpecialPass a chamam (-gm:, AdministrationCheck).
        ''' </summary>
        Public Function SetLoginGodMode(username As String, naoValidaLicenca As Boolean) As BError Implements IProfile.SetLoginGodMode
            Dim err As New BError
            _UserName = username
            ' No password check and no second factor. The LoadUser result alone sets credentials,
            ' authentication and IsEscapeUser together.
            _IsCredentialsAuthenticated = LoadUser(username, naoValidaLicenca)
            _IsAuthenticated = _IsCredentialsAuthenticated
            _IsEscapeUser = _IsCredentialsAuthenticated
            If Not _IsAuthenticated Then err.SetError("Nome de utilizador ou palavra-passe inválidos.", BError.enumErrorType.Validate)
            Return err
        End Function

        ''' <summary>Confirma a palavra-passe do utilizador com sessão iniciada.</summary>
        Public Function VerificaLoginLanletia(passwordIntroduzida As String) As BError Implements IProfile.VerificaLoginLanletia
            ' This method changes no flag and calls neither FailedLogin nor ResetFailedLogins.
            ' Only the CheckLogin result is returned.
            Return CheckLogin(_UserName, passwordIntroduzida)
        End Function

        ''' <summary>Login de um utilizador já autenticado pelo Azure AD.</summary>
        Public Sub SetLoginAzureAD(login As String) Implements IProfile.SetLoginAzureAD
            _UserName = login
            _IsCredentialsAuthenticated = LoadUser(login, False)
            ' Unlike SetLoginGodMode, the second factor still applies. A loaded user who needs one
            ' stays only credentials-authenticated.
            _IsAuthenticated = _IsCredentialsAuthenticated AndAlso Not RequiresTwoFactorAuthentication
        End Sub

        ''' <summary>Entra com a conta do Azure AD quando o e-mail que o Azure AD devolve é o do utilizador.</summary>
        Public Sub AutenticaPorAzureAD(login As String, nome As String, email As String) Implements IProfile.AutenticaPorAzureAD
            ' Clearing this first means a login and e-mail that don't match leave the profile
            ' unauthenticated.
            _IsAuthenticated = False
            If ValidateUsernameEmail(login, email) Then SetLoginAzureAD(login)
        End Sub

        Public Function ValidateUsernameEmail(username As String, email As String) As Boolean Implements IProfile.ValidateUsernameEmail
            Dim pars() As Object = Nothing
            DBHelper.LimpaParametros(pars)
            DBHelper.AdicionaParametros(pars, "@Login", SqlDbType.VarChar, BUtils.ACStr(username))
            DBHelper.AdicionaParametros(pars, "@Email", SqlDbType.VarChar, BUtils.ACStr(email))
            ' Counts active users with both this login and this e-mail. Any count above 0 passes.
            Return BUtils.ACInt(DBHelper.ExecuteScalar(ConnectionString, "select count(1) from Utilizadores where [Login]=@Login and Email=@Email and Activo=1", pars)) > 0
        End Function

        ''' <summary>
        ''' Reloads the user under the given login. It passes the licence flag the profile already
        ''' holds and changes no authentication flag.
        ''' </summary>
        Public Sub CarregaUtilizador(login As String) Implements IProfile.CarregaUtilizador
            _UserName = login
            LoadUser(login, _NaoValidaLicenca)
        End Sub

        ''' <summary>
        ''' Utilizador de AD validado: cria ou atualiza o utilizador na base de dados e os seus grupos.
        ''' </summary>
        Protected Sub MapActiveDirectoryUser(utilizadorAD As System.DirectoryServices.AccountManagement.UserPrincipal)
            If utilizadorAD Is Nothing Then Return
            Dim ad As New ActiveDirectory(ConnectionString) With {.DisplayName = utilizadorAD.DisplayName}
            Dim id = ad.SyncDatabaseUser(utilizadorAD.SamAccountName, utilizadorAD.DisplayName, utilizadorAD.EmailAddress)
            Dim grupos = ad.GetUserGroups(utilizadorAD)
            ' The groups are synced only when the user sync returned an id and the groups were
            ' read. Otherwise only the user sync runs.
            If id.HasValue AndAlso grupos IsNot Nothing Then ad.SyncDatabaseUserGroups(utilizadorAD.SamAccountName, id.Value, grupos)
        End Sub

        ''' <summary>
        ''' O valor dado é o hash MD5 da linha do utilizador (ID, Login, Password, EntID, ColabID), como em IntegrityCheck.
        ''' </summary>
        Public Function ValidaLoginIntegrityCheck(integrityCheck As String) As Boolean Implements IProfile.ValidaLoginIntegrityCheck
            Dim pars() As Object = Nothing
            DBHelper.LimpaParametros(pars)
            DBHelper.AdicionaParametros(pars, "@Username", SqlDbType.VarChar, BUtils.ACStr(_UserName))
            DBHelper.AdicionaParametros(pars, "@IntegrityCheck", SqlDbType.VarChar, BUtils.ACStr(integrityCheck))
            ' Matches only the current session's login. SQL computes MD5 over the joined row
            ' values, with a null Password, EntID or ColabID entering as '' or 0. CONVERT style 2
            ' turns the result into hex text without the 0x prefix, so the caller must send the
            ' hash in that form.
            Return BUtils.ACInt(DBHelper.ExecuteScalar(ConnectionString, "select count(1) from Utilizadores where [Login]=@Username and @IntegrityCheck = CONVERT(VARCHAR(128), Hashbytes('MD5', (Cast(ID AS VARCHAR) + [Login] + ISNULL([Password], '') + cast(ISNULL(EntID, 0) AS VARCHAR) + Cast(ISNULL(ColabID, 0) AS VARCHAR))), 2)", pars)) > 0
        End Function

#End Region

#Region "Preferências"

        Public Sub UpdateUserApplicationStyle(applicationStyle As String) Implements IProfile.UpdateUserApplicationStyle
            Dim pars() As Object = Nothing
            DBHelper.LimpaParametros(pars)
            DBHelper.AdicionaParametros(pars, "@Id", SqlDbType.Int, _UserId)
            DBHelper.AdicionaParametros(pars, "@ApplicationStyle", SqlDbType.VarChar, applicationStyle)
            ' getdate() stamps the change time in the database. The DataAtualizacaoEstiloAplicacao
            ' value in memory is left as it was.
            DBHelper.ExecuteUpdate(ConnectionString, "update Utilizadores set ApplicationStyle=@ApplicationStyle, DataAtualizacaoEstiloAplicacao=getdate() where ID=@Id", pars)
            ' The profile's copy changes only after ExecuteUpdate returns.
            _ApplicationStyle = applicationStyle
        End Sub

        Public Sub UpdateUserWindowTabStyle(windowTabStyle As Boolean) Implements IProfile.UpdateUserWindowTabStyle
            Dim pars() As Object = Nothing
            DBHelper.LimpaParametros(pars)
            DBHelper.AdicionaParametros(pars, "@Id", SqlDbType.Int, _UserId)
            DBHelper.AdicionaParametros(pars, "@WindowTabStyle", SqlDbType.Bit, windowTabStyle)
            DBHelper.ExecuteUpdate(ConnectionString, "update Utilizadores set WindowTabStyle=@WindowTabStyle where ID=@Id", pars)
            _WindowTabStyle = windowTabStyle
        End Sub

#End Region

#Region "Autenticação de 2 fatores"

        ''' <summary>
        ''' Gera um código de 6 algarismos, válido por 10 minutos, e envia-o por e-mail ao utilizador.
        ''' </summary>
        Public Function NotifyTwoFactorAuthentication() As Boolean Implements IProfile.NotifyTwoFactorAuthentication
            ' Without an e-mail no code is made, and any earlier code stays pending.
            If String.IsNullOrEmpty(_Email) Then Return False
            ' Four random bytes are read as a UInt32 (0 to 4294967295), then reduced Mod 1000000
            ' and zero-padded to six digits. For example, 4294967295 gives "967295" and 42 gives
            ' "000042".
            Dim numero(3) As Byte
            Using rng = Security.Cryptography.RandomNumberGenerator.Create() : rng.GetBytes(numero) : End Using
            ' The new code replaces the pending one before sending, so it stays in place even if
            ' the notification then fails.
            _CodigoDoisFatores = New TwoFactorAuthentication.Models.TwoFactorAuthentication With {.UserID = _UserId, .Email = _Email, .Nome = _Name,
                .Codigo = (BitConverter.ToUInt32(numero, 0) Mod 1000000UI).ToString("000000"), .DataLimite = Now.AddMinutes(MinutosValidadeCodigo)}
            ' With PersistSecurityInfo, the connection's ConnectionString keeps its password after
            ' the connection opens.
            Dim tran As Microsoft.Data.SqlClient.SqlTransaction = DBHelper.CreateTransactedConnection(New Microsoft.Data.SqlClient.SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}.ConnectionString)
            ' The connection is kept here, since a committed or rolled back transaction no longer holds it.
            Dim conn = tran.Connection
            Try
                ' The notification is written inside this transaction. It is committed only when
                ' no exception was raised. Otherwise the error is logged, the transaction is
                ' rolled back and the method returns False.
                TwoFactorAuthentication.Notifications.TwoFactorAuthentication.NotifyTwoFactorAuthentication(tran, New TwoFactorAuthentication.Notifications.TwoFactorAuthentication(_CodigoDoisFatores))
                tran.Commit()
                Return True
            Catch ex As Exception
                BError.LogSystemError(ex)
                tran.Rollback()
                Return False
            Finally
                conn.Close()
            End Try
        End Function

        ''' <summary>O código enviado, dentro da validade, completa o login.</summary>
        Public Function ValidateTwoFactorAuthenticationCode(token As String) As Boolean Implements IProfile.ValidateTwoFactorAuthenticationCode
            ' The check fails when: no code is pending; credentials were not accepted; Now is past
            ' DataLimite (a code sent at 10:00 fails after 10:10); the token is empty; or the
            ' trimmed token differs. A wrong guess doesn't clear the code, so retries work until
            ' it expires.
            If _CodigoDoisFatores Is Nothing OrElse Not _IsCredentialsAuthenticated OrElse Now > _CodigoDoisFatores.DataLimite OrElse
               String.IsNullOrEmpty(token) OrElse token.Trim() <> _CodigoDoisFatores.Codigo Then Return False
            ' Clearing the code stops the same code from completing a second login.
            _CodigoDoisFatores = Nothing
            _IsAuthenticated = True
            Return True
        End Function

        Public Sub SetMachineAsTrustWorthy() Implements IProfile.SetMachineAsTrustWorthy
            ' Uses the machine name of the current process as the device.
            SetMachineAsTrustWorthy(GetMachineUserName())
        End Sub

        ''' <summary>Guarda a máquina como de confiança (30 dias): o 2.º fator deixa de ser pedido nela.</summary>
        Public Sub SetMachineAsTrustWorthy(dispositivo As String) Implements IProfile.SetMachineAsTrustWorthy
            Dim res = TwoFactorAuthentication.Services.TrustworthyMachinesService.SetTrustworthyMachine(ConnectionString, New TwoFactorAuthentication.Models.TrustworthyMachine With {.UserID = _UserId, .Maquina = dispositivo})
            ' The machine counts as trusted only when the save reported no errors.
            ' RequiresTwoFactorAuthentication then turns False for this profile.
            _IsMachineTrustWorthy = Not res.HasErrors
        End Sub

#End Region

        ''' <summary>
        ''' Token JWT (HS256) do utilizador autenticado, assinado com a chave Auth/ChaveJWT; Nothing sem login ou sem chave.
        ''' </summary>
        Public Function ObterTokenJWT() As String Implements IProfile.ObterTokenJWT
            ' The key text becomes the HMAC key as UTF-8 bytes. The configuration is read before
            ' the login check, so the read happens on every call.
            Dim chave = BUtils.ACStr(Configurations.GetValorChave(ConnectionString, "Auth", "ChaveJWT"))
            If Not _IsAuthenticated OrElse String.IsNullOrEmpty(chave) Then Return Nothing
            ' Base64url as JWT uses it: no padding, "+" becomes "-" and "/" becomes "_".
            Dim b64 = Function(b As Byte()) Convert.ToBase64String(b).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
            ' Unix seconds eight hours ahead, which is 28800 seconds past the moment of the call.
            Dim exp = CLng((Date.UtcNow.AddHours(8) - New Date(1970, 1, 1)).TotalSeconds)
            ' The header and the payload are encoded, then joined with a dot. The payload carries
            ' sub (the user id as text), name (the login) and exp. The signature below is
            ' HMAC-SHA256 over this exact text.
            Dim corpo = b64(System.Text.Encoding.UTF8.GetBytes("{""alg"":""HS256"",""typ"":""JWT""}")) & "." &
                b64(System.Text.Encoding.UTF8.GetBytes(Newtonsoft.Json.JsonConvert.SerializeObject(New With {.sub = CStr(_UserId), .name = _UserName, .exp = exp})))
            Using hmac As New Security.Cryptography.HMACSHA256(System.Text.Encoding.UTF8.GetBytes(chave))
                Return corpo & "." & b64(hmac.ComputeHash(System.Text.Encoding.UTF8.GetBytes(corpo)))
            End Using
        End Function

        Private Shared Function NovoSegredo() As String
            Dim bytes(31) As Byte
            Using rng = Security.Cryptography.RandomNumberGenerator.Create() : rng.GetBytes(bytes) : End Using
            ' 32 random bytes become 64 uppercase hex characters. BitConverter gives "AB-CD-…",
            ' and the dashes are removed.
            Return BitConverter.ToString(bytes).Replace("-", "")
        End Function

    End Class

End Namespace
