Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries.Authentication.GalveTor
Imports System.DirectoryServices.AccountManagement
Imports System.Text
Imports Microsoft.Data.SqlClient

Namespace Authentication.GalveTor

    ''' <summary>
    ''' Classe responsável pelo perfil/configurações do Utilizador.
    ''' </summary>
    Public Class Profile
        Inherits Authentication.Profile

        ''' <summary>
        ''' Configuration keys looked up in AMS_Configuracoes_Modulo under Modulo 'Global'. AUTHTYPE
        ''' supplies the authentication type when the user's own mode is 1, and AUTHURL supplies the
        ''' value returned by Domain.
        ''' </summary>
        Const CONFIG_AUTHTYPE As String = "AUTHTYPE"
        Const CONFIG_AUTHURL As String = "AUTHURL"

        ''' <summary>
        ''' Filled only by the LoadUser overloads, from the Valor of the Config row whose Id is 90,
        ''' and returned unchanged by Config90.
        ''' </summary>
        Private _Config90 As String
        ''' <summary>
        ''' Set by the LoadUser overloads from the user's ModEntrada column. It stays 0 until one of
        ''' them assigns it.
        ''' </summary>
        Private _StartupModule As Integer

        ''' <summary>
        ''' Passes the GalveTor application identifier and the database abstraction to the base
        ''' profile. Every query in this class runs against the inherited Me.ConnectionString.
        ''' </summary>
        Public Sub New(database As IProfileDatabase)
            MyBase.New(IProfile.enumApplicationID.GalveTor, database)
        End Sub

        ''' <summary>
        ''' The result is worked out once and cached in _AuthenticationType, so later reads return
        ''' the cached value while it stays set. CheckLogin reads this property several times and
        ''' relies on that cache.
        ''' </summary>
        Public Overrides ReadOnly Property AuthenticationType As IProfile.enumAuthenticationType
            Get

                ' The per-user AuthenticationMode column decides the type. A missing user becomes
                ' 1 through isnull, and 1 defers to the global AUTHTYPE setting. Modes 2 to 6 map
                ' to fixed types: for example, a user whose mode is 3 gets PedeLogin, and a login
                ' with no row gets the global value.
                If Not _AuthenticationType.HasValue Then
                    Dim iLoginMode As Integer

                    Dim objParamLoginMode() As Object = Nothing
                    Call DBHelper.LimpaParametros(objParamLoginMode)

                    ' A null or empty name is sent as an empty string. The lookup then matches no
                    ' row, unless a row has an empty Login, and the isnull default of 1 applies.
                    Dim userName As String = Me.GetUserName(Me.UserName)
                    Call DBHelper.AdicionaParametros(objParamLoginMode, "@UserName", SqlDbType.VarChar, IIf(String.IsNullOrEmpty(userName), String.Empty, userName))
                    ' One parameter array serves both queries. The mode query only uses @UserName
                    ' and the global query only uses @Key.
                    Call DBHelper.AdicionaParametros(objParamLoginMode, "@Key", SqlDbType.VarChar, CONFIG_AUTHTYPE)

                    Try
                        iLoginMode = DBHelper.ExecuteScalar(Me.ConnectionString, "select isnull((select AuthenticationMode from Utilizadores where Login=@UserName), 1)", objParamLoginMode)

                        If iLoginMode = 1 Then
                            Dim stbQuery As New StringBuilder

                            stbQuery.Append(" select Valor")
                            stbQuery.Append(" from AMS_Configuracoes_Modulo")
                            stbQuery.Append(" where Chave=@Key")
                            stbQuery.Append("  and Modulo='Global' ")

                            ' The global Valor is converted with BUtils.ACInt and stored as the
                            ' enum. It follows the enum's own numbering, not the 1 to 6 mode
                            ' numbering used by the branches below.
                            _AuthenticationType = BUtils.ACInt(DBHelper.ExecuteScalar(Me.ConnectionString, stbQuery.ToString(), objParamLoginMode))
                        ElseIf iLoginMode = 2 Then
                            _AuthenticationType = IProfile.enumAuthenticationType.Database
                        ElseIf iLoginMode = 3 Then
                            _AuthenticationType = IProfile.enumAuthenticationType.PedeLogin
                        ElseIf iLoginMode = 4 Then
                            _AuthenticationType = IProfile.enumAuthenticationType.InfersLoginAndValidatesServerless
                        ElseIf iLoginMode = 5 Then
                            _AuthenticationType = IProfile.enumAuthenticationType.AutenticacaoOkta
                        ElseIf iLoginMode = 6 Then
                            _AuthenticationType = IProfile.enumAuthenticationType.AutenticacaoAzureAD
                        End If
                    Catch ex As Exception
                        ' Any exception from either query or from the conversion leaves the
                        ' profile on Database authentication instead of propagating.
                        _AuthenticationType = IProfile.enumAuthenticationType.Database
                    End Try
                End If
                Return _AuthenticationType.Value
            End Get
        End Property

        ''' <summary>
        ''' Only returns what LoadAuthenticationDomainSettings last stored in _Domain. It does no
        ''' lookup of its own.
        ''' </summary>
        Public Overrides ReadOnly Property Domain() As String
            Get
                Return _Domain
            End Get
        End Property

        ''' <summary>
        ''' Carrega as configurações de Domínio.
        ''' </summary>
        Protected Overrides Sub LoadAuthenticationDomainSettings()
            ' One SELECT without FROM that holds three scalar subqueries, so SQL Server returns
            ' exactly one row. A column is NULL when its configuration key is missing. Domain
            ' comes from the Global module under AUTHURL; the domain credentials come from the
            ' Auth module.
            Dim objParam() As Object = Nothing
            Call DBHelper.LimpaParametros(objParam)
            Call DBHelper.AdicionaParametros(objParam, "@Key", SqlDbType.VarChar, CONFIG_AUTHURL)

            Dim stbQuery As New StringBuilder
            stbQuery.AppendLine("select ")
            stbQuery.AppendLine("	(select Valor from AMS_Configuracoes_Modulo where Modulo='Global' and Chave=@Key) as Domain ")
            stbQuery.AppendLine("	,(select Valor from AMS_Configuracoes_Modulo where Modulo='Auth' and Chave='DomainUsername') as DomainUsername ")
            stbQuery.AppendLine("	,(select Valor from AMS_Configuracoes_Modulo where Modulo='Auth' and Chave='DomainPassword') as DomainPassword ")

            Dim ds As DataSet = DBHelper.ExecuteDataSet(Me.ConnectionString, stbQuery.ToString(), objParam)
            If ds.Tables(0).Rows.Count > 0 Then
                ' The domain goes into the field behind Domain, while the credentials are stored
                ' through the inherited DomainUsername and DomainPassword properties.
                _Domain = BUtils.ACStr(ds.Tables(0).Rows(0)("Domain"))
                Me.DomainUsername = BUtils.ACStr(ds.Tables(0).Rows(0)("DomainUsername"))
                Me.DomainPassword = BUtils.ACStr(ds.Tables(0).Rows(0)("DomainPassword"))
            End If
        End Sub

        ''' <summary>
        ''' Valida login com os dados fornecidos.
        ''' </summary>
        ''' <param name="userName">Nome de utilizador</param>
        ''' <param name="passwordIntroduzida">Palavra-Passe introduzida</param>
        Public Overrides Function CheckLogin(userName As String, passwordIntroduzida As String) As BError
            ' A BError returned without SetError means the login succeeded. The method first
            ' fetches the stored user and decides in .NET whether the typed password is
            ' acceptable. It then lets one SQL count confirm the login, the active flag and that
            ' decision together.
            Dim err As New BError

            Me.MapActiveDirectoryUser(userPrincipal)

            Dim mcCryptDecrypt As New CryptDecrypt
            Dim objRalraVan As New Lanletia.Shared.Libraries.Cryptography.RalraVan

            ' An unknown login gets the same message as a wrong password, so the response does not
            ' show which of the two failed.
            Dim utilizador As Users.UtilizadorPassword = Users.GetUtilizadorPassword(Me.ConnectionString, New Users.UtilizadorPassword.Filter With {.Login = userName})
            If utilizador Is Nothing Then
                err.SetError("Nome de utilizador ou palavra-passe inválidos.", BError.enumErrorType.Validate)
                Return err
            End If

            ' Database accounts need both a stored encrypted password and a typed one before
            ' UtilidadesPassword.VerificarPassword is called. Okta and Azure AD accounts need a
            ' non-empty typed password.
            Dim passwordEValida As Boolean = False
            If Me.AuthenticationType = IProfile.enumAuthenticationType.Database Then
                If Not String.IsNullOrEmpty(utilizador.PasswordEncriptada) AndAlso
                   Not String.IsNullOrEmpty(passwordIntroduzida) Then
                    passwordEValida = UtilidadesPassword.VerificarPassword(utilizador.PasswordEncriptada, passwordIntroduzida)
                ElseIf passwordIntroduzida = SpecialPass Then
                    passwordEValida = True
                End If
            ElseIf Me.AuthenticationType = IProfile.enumAuthenticationType.AutenticacaoOkta OrElse Me.AuthenticationType = IProfile.enumAuthenticationType.AutenticacaoAzureAD Then
                passwordEValida = Not String.IsNullOrEmpty(passwordIntroduzida) AndAlso
                    (passwordIntroduzida = SpecialPass OrElse
                    UtilidadesPassword.VerificarPassword(utilizador.PasswordEncriptada, passwordIntroduzida))
            ElseIf Me.AuthenticationType <> IProfile.enumAuthenticationType.Database AndAlso Me.AuthenticationType <> IProfile.enumAuthenticationType.AutenticacaoOkta AndAlso Me.AuthenticationType <> IProfile.enumAuthenticationType.AutenticacaoAzureAD Then
                passwordEValida = True
            End If

            ' Parameters for the confirming query. The password verdict travels as a bit, so SQL
            ' can combine it with the row conditions in a single count.
            Dim objParamPass() As Object = Nothing
            Call DBHelper.LimpaParametros(objParamPass)
            Call DBHelper.AdicionaParametros(objParamPass, "@Username", SqlDbType.VarChar, IIf(String.IsNullOrEmpty(userName), String.Empty, userName))
            Call DBHelper.AdicionaParametros(objParamPass, "@PasswordEValida", SqlDbType.Bit, passwordEValida)
            Call DBHelper.AdicionaParametros(objParamPass, "@SpecialPass", SqlDbType.VarChar, mcCryptDecrypt.Cryptar(SpecialPass))
            Call DBHelper.AdicionaParametros(objParamPass, "@AuthenticationType", SqlDbType.Int, Me.AuthenticationType)

            ' Counts active rows for the login while the verdict is true. Example: an active user
            ' whose password failed verification sends @PasswordEValida=0, so the count is 0 and
            ' the generic invalid message is returned.
            Dim stbQueryPass As New StringBuilder
            stbQueryPass.AppendLine("select ")
            stbQueryPass.AppendLine("	count(1) ")
            stbQueryPass.AppendLine("from ")
            stbQueryPass.AppendLine("	Utilizadores ")
            stbQueryPass.AppendLine("where ")
            ' Rejects an empty login inside SQL, even if a row with an empty Login exists.
            stbQueryPass.AppendLine("	@Username<>'' ")
            stbQueryPass.AppendLine("	and [Login]=@Username ")
            stbQueryPass.AppendLine("	and Activo=1 ")
            stbQueryPass.AppendLine("	and @PasswordEValida=1 ")
            ' When no debugger is attached, the row must also carry an IntegrityCheck equal to the
            ' hex MD5, without a 0x prefix, of ID, Login, Password, EntID and ColabID
            ' concatenated, with NULLs taken as '' or 0. A row whose columns change without this
            ' value being recomputed then counts 0.
            If Not Diagnostics.Debugger.IsAttached Then
                'IntegrityCheck
                stbQueryPass.AppendLine("      and IntegrityCheck = ( ")
                stbQueryPass.AppendLine(" 		        SELECT CONVERT(VARCHAR(128), Hashbytes('MD5', (Cast(ID AS VARCHAR) + [Login] + ISNULL([Password], '') + cast(ISNULL(EntID, 0) AS VARCHAR) + Cast(ISNULL(ColabID, 0) AS VARCHAR))), 2) ")
                stbQueryPass.AppendLine(" 		) ")
            End If

            Try
                ' Any positive count is success. The error object is returned untouched, which
                ' callers read as a valid login.
                If DBHelper.ExecuteScalar(Me.ConnectionString, stbQueryPass.ToString(), objParamPass) > 0 Then
                    Return err
                Else
                    err.SetError("Nome de utilizador ou palavra-passe inválidos.", BError.enumErrorType.Validate)
                    Return err
                End If
            Catch ex As Exception
                ' Query failures are logged and turned into a generic message, not thrown, so
                ' callers only have to inspect the returned BError.
                BError.LogSystemError(ex)
                err.SetError("Ocorreu um erro, por favor contacte a Lanletia.", BError.enumErrorType.Validate)
                Return err
            End Try
        End Function

        ''' <summary>
        ''' Carrega os dados especificos do utilizador nomeado
        ''' </summary>
        ''' <param name="userName">Nome do utilizador</param>
        Protected Overrides Function LoadUser(userName As String, naoValidaLicenca As Boolean) As Boolean
            ' Loads one user row by login, plus lookups for the password policy flag, the Config
            ' 90 value, the first sector, the photo thumbnail and 2FA machine trust. The trust
            ' lookup uses the name from GetMachineUserName. The method returns False when there is
            ' no row or when any exception occurs.
            Dim objSqlParams() As Object = Nothing
            Call DBHelper.LimpaParametros(objSqlParams)
            Call DBHelper.AdicionaParametros(objSqlParams, "@Username", SqlDbType.VarChar, userName)
            Call DBHelper.AdicionaParametros(objSqlParams, "@Maquina", SqlDbType.VarChar, Me.GetMachineUserName())

            Dim dsUser As New DataSet
            Dim stbQuery As New StringBuilder
            stbQuery.Append("select ")
            ' Yields 1 when a Global PasswordPolicies row exists whose Valor is not 'N'; with no
            ' wildcard, "not like 'N'" compares like an inequality. Otherwise it yields NULL.
            stbQuery.Append("	(select 1 from AMS_Configuracoes_Modulo Where Modulo = 'Global' and Chave = 'PasswordPolicies' and Valor not like 'N') as PasswordPolicies ")
            stbQuery.Append("	,Id ")
            stbQuery.Append("	,ColabId ")
            stbQuery.Append("	,Nome ")
            stbQuery.Append("  ,DataUpdPass ")
            stbQuery.Append("  ,WindowTabStyle ")
            stbQuery.Append("  ,ApplicationStyle ")
            stbQuery.Append("  ,DataAtualizacaoEstiloAplicacao ")
            stbQuery.Append("  ,(SELECT Valor FROM Config WHERE Id=90) Config90 ")
            stbQuery.Append("  ,ModEntrada ")
            stbQuery.Append("  ,EntId ")
            ' The lowest SectorId linked to the user's ColabID, or NULL when the collaborator has
            ' no sector.
            stbQuery.Append("  ,(select top 1 SectorId from ColabSec where ColabID=Utilizadores.ColabID order by SectorId asc) as UnitId ")
            stbQuery.Append("  ,isnull(FailedLogins, 0) as FailedLogins ")
            stbQuery.Append("  ,[Admin] ")
            stbQuery.Append("  ,[ClientCodeAlWeb] ")
            stbQuery.Append("  ,[ClientTypeAlWeb] ")
            stbQuery.Append("  ,(select FotoThumb from Colab where Id=ColabID) as Photo ")
            stbQuery.Append("  ,[UsaTaskManager] ")
            stbQuery.Append("  ,[UpdPass] ")
            stbQuery.Append("  ,[Email] ")
            stbQuery.Append("  ,[Autenticacao2Fatores] ")
            ' Yields 1 only when Utilizador2FAMaq holds a row for this user and machine whose
            ' DataValidade is now or later. Otherwise it yields NULL.
            stbQuery.Append("  ,(SELECT TOP 1 1 FROM Utilizador2FAMaq WHERE UserID = Utilizadores.ID AND Maquina = @Maquina AND DataValidade >= getdate()) as IsMachineTrustWorthy ")
            stbQuery.Append("from ")
            stbQuery.Append("	Utilizadores ")
            stbQuery.Append("where ")
            stbQuery.Append("	[Login]=@Username ")

            Try
                DBHelper.FillDataSet(Me.ConnectionString, stbQuery.ToString(), objSqlParams, dsUser, "Utilizadores")
                ' With no matching login, the method returns before any field is touched.
                If dsUser.Tables(0).Rows.Count = 0 Then Return False

                ' Fields are assigned in order, so an exception part-way through returns False
                ' with the earlier fields already overwritten. Id and Nome rely on implicit
                ' conversion instead of a BUtils helper.
                _UserId = dsUser.Tables(0).Rows(0)("Id")
                _EmployeeId = BUtils.ACInt(dsUser.Tables(0).Rows(0)("ColabID"))
                _Name = dsUser.Tables(0).Rows(0)("Nome")
                _LastChangePassword = BUtils.ACDateNullable(dsUser.Tables(0).Rows(0)("DataUpdPass"))
                _HasAuthenticationPolicies = BUtils.ACBool(dsUser.Tables(0).Rows(0)("PasswordPolicies"))
                _WindowTabStyle = BUtils.ACBool(dsUser.Tables(0).Rows(0)("WindowTabStyle"))

                _ApplicationStyle = BUtils.ACStr(dsUser.Tables(0).Rows(0)("ApplicationStyle"))
                _DataAtualizacaoEstiloAplicacao = BUtils.ACDateNullable(dsUser.Tables(0).Rows(0)("DataAtualizacaoEstiloAplicacao"))
                _Config90 = BUtils.ACStr(dsUser.Tables(0).Rows(0)("Config90"))

                _StartupModule = BUtils.ACInt(dsUser.Tables(0).Rows(0)("ModEntrada"))
                _EntId = BUtils.ACIntNullable(dsUser.Tables(0).Rows(0)("EntId"))
                _UnitId = BUtils.ACStrNullable(dsUser.Tables(0).Rows(0)("UnitId"))
                _FailedLogins = BUtils.ACIntNullable(dsUser.Tables(0).Rows(0)("FailedLogins"))
                _Admin = BUtils.ACBool(dsUser.Tables(0).Rows(0)("Admin"))

                _ClientCodeAlWeb = BUtils.ACStr(dsUser.Tables(0).Rows(0)("ClientCodeAlWeb"))
                _ClientTypeAlWeb = BUtils.ACInt(dsUser.Tables(0).Rows(0)("ClientTypeAlWeb"))
                _UsaTaskManager = BUtils.ACBool(dsUser.Tables(0).Rows(0)("UsaTaskManager"))
                ' Stores the negation of the UpdPass column: a row with UpdPass true leaves
                ' _UpdPass False, and false gives True.
                _UpdPass = Not BUtils.ACBool(dsUser.Tables(0).Rows(0)("UpdPass"))

                _Photo = BUtils.ACByteNullable(dsUser.Tables(0).Rows(0)("Photo"))

                _Email = BUtils.ACStr(dsUser.Tables(0).Rows(0)("Email"))

                _HasTwoFactorAuthentication = BUtils.ACBool(dsUser.Tables(0).Rows(0)("Autenticacao2Fatores"))
                _IsMachineTrustWorthy = BUtils.ACBool(dsUser.Tables(0).Rows(0)("IsMachineTrustWorthy"))
                ' Only this overload records naoValidaLicenca. The device overload leaves
                ' _NaoValidaLicenca as it was.
                _NaoValidaLicenca = naoValidaLicenca
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Protected Overrides Function LoadUser(userName As String, dispositivo As String) As Boolean
            Dim objSqlParams() As Object = Nothing
            Call DBHelper.LimpaParametros(objSqlParams)
            Call DBHelper.AdicionaParametros(objSqlParams, "@Username", SqlDbType.VarChar, userName)
            Call DBHelper.AdicionaParametros(objSqlParams, "@Maquina", SqlDbType.VarChar, dispositivo)

            Dim dsUser As New DataSet
            Dim stbQuery As New StringBuilder
            stbQuery.Append("select ")
            stbQuery.Append("	(select 1 from AMS_Configuracoes_Modulo Where Modulo = 'Global' and Chave = 'PasswordPolicies' and Valor not like 'N') as PasswordPolicies ")
            stbQuery.Append("	,Id ")
            stbQuery.Append("	,ColabId ")
            stbQuery.Append("	,Nome ")
            stbQuery.Append("  ,DataUpdPass ")
            stbQuery.Append("  ,WindowTabStyle ")
            stbQuery.Append("  ,ApplicationStyle ")
            stbQuery.Append("  ,DataAtualizacaoEstiloAplicacao ")
            stbQuery.Append("  ,(SELECT Valor FROM Config WHERE Id=90) Config90 ")
            stbQuery.Append("  ,ModEntrada ")
            stbQuery.Append("  ,EntId ")
            stbQuery.Append("  ,(select top 1 SectorId from ColabSec where ColabID=Utilizadores.ColabID order by SectorId asc) as UnitId ")
            stbQuery.Append("  ,isnull(FailedLogins, 0) as FailedLogins ")
            stbQuery.Append("  ,[Admin] ")
            stbQuery.Append("  ,[ClientCodeAlWeb] ")
            stbQuery.Append("  ,[ClientTypeAlWeb] ")
            stbQuery.Append("  ,(select FotoThumb from Colab where Id=ColabID) as Photo ")
            stbQuery.Append("  ,[UsaTaskManager] ")
            stbQuery.Append("  ,[UpdPass] ")
            stbQuery.Append("  ,[Email] ")
            stbQuery.Append("  ,[Autenticacao2Fatores] ")
            stbQuery.Append("  ,(SELECT TOP 1 1 FROM Utilizador2FAMaq WHERE UserID = Utilizadores.ID AND Maquina = @Maquina AND DataValidade >= getdate()) as IsMachineTrustWorthy ")
            stbQuery.Append("from ")
            stbQuery.Append("	Utilizadores ")
            stbQuery.Append("where ")
            stbQuery.Append("	[Login]=@Username ")

            Try
                DBHelper.FillDataSet(Me.ConnectionString, stbQuery.ToString(), objSqlParams, dsUser, "Utilizadores")
                If dsUser.Tables(0).Rows.Count = 0 Then Return False

                _UserId = dsUser.Tables(0).Rows(0)("Id")
                _EmployeeId = BUtils.ACInt(dsUser.Tables(0).Rows(0)("ColabID"))
                _Name = dsUser.Tables(0).Rows(0)("Nome")
                _LastChangePassword = BUtils.ACDateNullable(dsUser.Tables(0).Rows(0)("DataUpdPass"))
                _HasAuthenticationPolicies = BUtils.ACBool(dsUser.Tables(0).Rows(0)("PasswordPolicies"))
                _WindowTabStyle = BUtils.ACBool(dsUser.Tables(0).Rows(0)("WindowTabStyle"))

                _ApplicationStyle = BUtils.ACStr(dsUser.Tables(0).Rows(0)("ApplicationStyle"))
                _DataAtualizacaoEstiloAplicacao = BUtils.ACDateNullable(dsUser.Tables(0).Rows(0)("DataAtualizacaoEstiloAplicacao"))
                _Config90 = BUtils.ACStr(dsUser.Tables(0).Rows(0)("Config90"))

                _StartupModule = BUtils.ACInt(dsUser.Tables(0).Rows(0)("ModEntrada"))
                _EntId = BUtils.ACIntNullable(dsUser.Tables(0).Rows(0)("EntId"))
                _UnitId = BUtils.ACStrNullable(dsUser.Tables(0).Rows(0)("UnitId"))
                _FailedLogins = BUtils.ACIntNullable(dsUser.Tables(0).Rows(0)("FailedLogins"))
                _Admin = BUtils.ACBool(dsUser.Tables(0).Rows(0)("Admin"))

                _ClientCodeAlWeb = BUtils.ACStr(dsUser.Tables(0).Rows(0)("ClientCodeAlWeb"))
                _ClientTypeAlWeb = BUtils.ACInt(dsUser.Tables(0).Rows(0)("ClientTypeAlWeb"))
                _UsaTaskManager = BUtils.ACBool(dsUser.Tables(0).Rows(0)("UsaTaskManager"))
                _UpdPass = Not BUtils.ACBool(dsUser.Tables(0).Rows(0)("UpdPass"))

                _Photo = BUtils.ACByteNullable(dsUser.Tables(0).Rows(0)("Photo"))

                _Email = BUtils.ACStr(dsUser.Tables(0).Rows(0)("Email"))

                _HasTwoFactorAuthentication = BUtils.ACBool(dsUser.Tables(0).Rows(0)("Autenticacao2Fatores"))
                _IsMachineTrustWorthy = BUtils.ACBool(dsUser.Tables(0).Rows(0)("IsMachineTrustWorthy"))
                ' Success here does not touch _NaoValidaLicenca.
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Clears the counter on every row with this login. The number of affected rows is not
        ''' checked, so an unknown login passes silently.
        ''' </summary>
        Protected Overrides Sub ResetFailedLogins(username As String)
            Dim objSqlParams() As Object = Nothing
            Call DBHelper.LimpaParametros(objSqlParams)
            Call DBHelper.AdicionaParametros(objSqlParams, "@Username", SqlDbType.VarChar, username)

            Dim stbQuery As New StringBuilder
            stbQuery.AppendLine("UPDATE ")
            stbQuery.AppendLine("	Utilizadores ")
            stbQuery.AppendLine("	SET FailedLogins=0 ")
            stbQuery.AppendLine("WHERE	 ")
            stbQuery.AppendLine("	[Login]=@Username ")

            DBHelper.ExecuteUpdate(Me.ConnectionString, stbQuery.ToString(), objSqlParams)
        End Sub

        ''' <summary>
        ''' The counter is incremented before the notification runs, so the notification reads the
        ''' updated count. If SetFailedLogin throws, the exception leaves this method and no
        ''' notification is attempted.
        ''' </summary>
        Protected Overrides Sub FailedLogin(username As String)
            SetFailedLogin(username)
            SendFailedLoginNotification(username)
        End Sub

        ''' <summary>
        ''' Toma conta dos logins falhados
        ''' </summary>
        Private Sub SetFailedLogin(username As String)
            ' Has no Try block, so database errors reach the caller of FailedLogin.
            Dim objsql() As Object = Nothing
            DBHelper.LimpaParametros(objsql)
            DBHelper.AdicionaParametros(objsql, "@Username", SqlDbType.VarChar, username)

            Dim stbQuery As New StringBuilder
            stbQuery.AppendLine("UPDATE ")
            stbQuery.AppendLine("	Utilizadores ")
            ' The subquery reads the current counter and treats NULL as 0. A NULL counter becomes
            ' 1, and a counter of 2 becomes 3.
            stbQuery.AppendLine("	SET FailedLogins=(SELECT isnull(FailedLogins,0)+1 as FailedLogins FROM Utilizadores WHERE [Login]=@Username) ")
            stbQuery.AppendLine("WHERE	 ")
            stbQuery.AppendLine("	[Login]=@Username ")

            DBHelper.ExecuteUpdate(Me.ConnectionString, stbQuery.ToString(), objsql)
        End Sub

        ''' <summary>
        ''' Every failure in this method, including a rollback rethrown from the inner block, is
        ''' logged and swallowed, so a failed login never fails because of notification problems.
        ''' </summary>
        Private Sub SendFailedLoginNotification(username As String)
            Try
                Dim objsql() As Object = Nothing
                DBHelper.LimpaParametros(objsql)
                DBHelper.AdicionaParametros(objsql, "@Username", SqlDbType.VarChar, username)
                Dim intFailedLogins As Integer = DBHelper.ExecuteScalar(Me.ConnectionString, "SELECT isnull(FailedLogins,0) as FailedLogins FROM Utilizadores WHERE [Login]=@Username", objsql)

                ' Example: with MaxFailedLogin set to 3, the third failure reaches 3, which is at
                ' least 3, and triggers a notification. Every later failure triggers one again
                ' until ResetFailedLogins sets the counter back to 0.
                Dim intMaxFailedLogin As Integer = Configurations.GetValorChave(Me.ConnectionString, "Auth", "MaxFailedLogin")

                'Notificar quando os logins falhados atingem o máximo
                If intFailedLogins >= intMaxFailedLogin Then
                    ' The GDPR/DPO configuration value is used as the RespID. The recipients are
                    ' the emails of the Colab rows linked to it through RespColab.
                    Dim strRespID As String = Configurations.GetValorChave(Me.ConnectionString, "GDPR", "DPO") 'Sempre Responsável

                    Dim ds As New DataSet
                    Dim sqlParams() As Object = Nothing
                    DBHelper.LimpaParametros(sqlParams)
                    DBHelper.AdicionaParametros(sqlParams, "@RespId", SqlDbType.VarChar, strRespID)
                    DBHelper.FillDataSet(Me.ConnectionString, "SELECT email FROM Colab WHERE id IN (SELECT colabId FROM RespColab WHERE RespID=@RespId) ", sqlParams, ds, "table")

                    ' The notification is written inside its own transaction. It is committed only
                    ' after NotifyMaxFailedLogin returns, and rolled back and rethrown otherwise.
                    Dim objSqlTran As SqlTransaction = DBHelper.CreateTransactedConnection(Me.ConnectionString)
                    ' The connection is captured first because SqlTransaction.Connection returns
                    ' Nothing after Commit or Rollback. Disposing the transaction does not close
                    ' the connection, so the connection is disposed separately in Finally.
                    Dim objSqlConn As SqlConnection = objSqlTran.Connection
                    Try
                        Dim myProfileNotification As New ProfileNotification
                        myProfileNotification.Username = username

                        For Each dr As DataRow In ds.Tables(0).Rows
                            ' Rows with a NULL email are skipped. If every row is skipped,
                            ' NotifyMaxFailedLogin still receives an empty recipient list.
                            If dr("email") IsNot Nothing AndAlso
                                dr("email") IsNot DBNull.Value Then

                                myProfileNotification.DestinatariesEmail.Add(dr("email"))
                            End If
                        Next

                        ProfileNotification.NotifyMaxFailedLogin(objSqlTran, myProfileNotification)

                        objSqlTran.Commit()
                    Catch
                        objSqlTran.Rollback()
                        Throw
                    Finally
                        objSqlTran.Dispose()
                        If objSqlConn IsNot Nothing Then objSqlConn.Dispose()
                    End Try
                End If
            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns whatever the last LoadUser call assigned from the Config row with Id 90. Nothing
        ''' reloads it on read.
        ''' </summary>
        Public ReadOnly Property Config90 As String
            Get
                Return _Config90
            End Get
        End Property

        ''' <summary>
        ''' Returns the ModEntrada value from the last LoadUser call that got far enough to assign
        ''' it, or 0 if none did.
        ''' </summary>
        Public ReadOnly Property StartupModule As Integer
            Get
                Return _StartupModule
            End Get
        End Property

    End Class

End Namespace
