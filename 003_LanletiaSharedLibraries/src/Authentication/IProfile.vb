' Defines the contract for the signed-in user's profile: who the user is, which application,
' database and customer apply, and the flags that gate access, such as admin, password-change,
' licence and two-factor state. Login methods take credentials in several forms: plain, with a web
' device, by Azure AD, or through SetLoginGodMode with a naoValidaLicenca flag. FailedLogin and
' ResetFailedLogins track attempts by username. Application style and tab style are changed
' through update methods rather than setters.
Namespace Authentication
Public Interface IProfile

    Enum enumApplicationID
        LabWay = 0
        GalveTor = 1
    End Enum

    ''' <summary>
    ''' Nested in the interface, so outside code names it IProfile.enumApplicationType, as
    ''' IProfileDatabase does.
    ''' </summary>
    Enum enumApplicationType
        None = 0
        QuavaTia = 1
        LabWayLIMS = 2
        LabWayAqua = 3
        GalveTor = 4
        EvreDex = 5
    End Enum

    Enum enumClientTypeAlWeb
        Entidade = 1
        ConjuntoClientes = 2
        ConjuntoAreas = 3
        ConjuntoPontos = 4
    End Enum

    ''' <summary>
    ''' Selects which login path applies. Values run from 0 to 6 and are read back through the
    ''' read-only AuthenticationType property.
    ''' </summary>
    Enum enumAuthenticationType
        Database = 0
        InfereLogin = 1
        PedeLogin = 2
        PedeLoginComPath = 3
        InfersLoginAndValidatesServerless = 4
        AutenticacaoOkta = 5
        AutenticacaoAzureAD = 6
    End Enum

    ReadOnly Property ApplicationID As enumApplicationID
    ReadOnly Property Database As IProfileDatabase
    ''' <summary>
    ''' One of the few settable members, alongside DomainUsername and DomainPassword. Everything
    ''' else in the profile can only be read through this contract.
    ''' </summary>
    Property ApplicationType As enumApplicationType
    ReadOnly Property AuthenticationType As enumAuthenticationType
    ReadOnly Property UserId As Integer
    ReadOnly Property CustomerName As String
    ReadOnly Property EmployeeId As Integer
    ReadOnly Property IsAuthenticated As Boolean
    ReadOnly Property IsCredentialsAuthenticated As Boolean
    ReadOnly Property NaoValidaLicenca As Boolean
    ReadOnly Property Name As String
    ReadOnly Property UserName As String
    ReadOnly Property Domain As String
    ReadOnly Property ApplicationStyle As String
    ReadOnly Property DataAtualizacaoEstiloAplicacao As Date?
    ReadOnly Property WindowTabStyle As Boolean
    ReadOnly Property LastChangePassword As Date?
    ReadOnly Property MustChangePassword As Boolean
    ReadOnly Property HasAuthenticationPolicies As Boolean
    ReadOnly Property Admin As Boolean
    ReadOnly Property IsEscapeUser As Boolean
    ''' <summary>
    ''' Nullable, so a profile may carry no EntID at all.
    ''' </summary>
    ReadOnly Property EntID As Integer?
    ReadOnly Property ClientCodeAlWeb As String
    ReadOnly Property ClientTypeAlWeb As Integer

    ''' <summary>
    ''' Credential-based logins report their outcome through the shared BError type, as CheckLogin
    ''' and VerificaLoginLanletia do. The Azure AD entry points are Subs and return nothing.
    ''' </summary>
    Function SetLogin(username As String, password As String) As Global.Lanletia.GalveTor.Shared.Libraries.BError
    Function SetLoginWeb(username As String, password As String, dispositivo As String) As Global.Lanletia.GalveTor.Shared.Libraries.BError
    Function SetLoginGodMode(username As String, naoValidaLicenca As Boolean) As Global.Lanletia.GalveTor.Shared.Libraries.BError
    Function CheckLogin(username As String, password As String) As Global.Lanletia.GalveTor.Shared.Libraries.BError
    Function VerificaLoginLanletia(passwordIntroduzida As String) As Global.Lanletia.GalveTor.Shared.Libraries.BError
    Sub SetLoginAzureAD(ByVal login As String)
    Function ValidateUsernameEmail(username As String, email As String) As Boolean
    Sub AutenticaPorAzureAD(login As String, nome As String, email As String)

    Property DomainUsername As String
    Property DomainPassword As String
    ReadOnly Property UnitId As String
    ReadOnly Property FailedLogins As Integer
    ReadOnly Property UsaTaskManager As Boolean
    ReadOnly Property UpdPass As Boolean
    ReadOnly Property Email As String

    Sub ResetFailedLogins(username As String)
    Sub FailedLogin(username As String)
    Sub UpdateUserApplicationStyle(applicationStyle As String)
    Sub UpdateUserWindowTabStyle(windowTabStyle As Boolean)
    Function NotifyTwoFactorAuthentication() As Boolean
    Function ValidateTwoFactorAuthenticationCode(token As String) As Boolean
    ReadOnly Property HasTwoFactorAuthentication As Boolean
    ReadOnly Property IsMachineTrustWorthy As Boolean
    ReadOnly Property RequiresTwoFactorAuthentication As Boolean
    ''' <summary>
    ''' Overloaded: the second form takes a device string, matching the dispositivo argument of
    ''' SetLoginWeb.
    ''' </summary>
    Sub SetMachineAsTrustWorthy()
    Sub SetMachineAsTrustWorthy(dispositivo As String)
    Sub CarregaUtilizador(login As String)
    Function ValidaLoginIntegrityCheck(integrityCheck As String) As Boolean
    Function ObterTokenJWT() As String

End Interface
End Namespace
