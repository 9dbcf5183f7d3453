' Password hashing and checking are handed to Argon2idHasher, and one shared
' AuthenticationController is kept in My.Settings.Context under the key
' "AuthenticationController". Initialize builds that controller from a profile, and its
' constructor reads the login-screen and screen-layout flags once. Instance returns whatever is
' stored under the key, and creates a bare controller if nothing is there. So Initialize must run
' before Instance is read, or the flags will not reflect the profile.
Imports Lanletia.[Shared].Libraries.Authentication
Imports System.Configuration
Imports Lanletia.GalveTor.[Shared].Libraries

Public Class UtilidadesPassword

    Public Shared Function HashPassword(ByVal passwordTexto As String) As String
        Return Argon2idHasher.Hash(passwordTexto)
    End Function

    Public Shared Function VerificarPassword(ByVal passwordHashVerificacao As String, ByVal passwordIntroduzida As String) As Boolean
        Return Argon2idHasher.Verificar(passwordHashVerificacao, passwordIntroduzida)
    End Function

End Class

Public Class AuthenticationController

#Region "Properties"

    Private _Profile As IProfile
    Public ReadOnly Property Profile() As IProfile
        Get
            Return Me._Profile
        End Get
    End Property

    Private _UsaNovoEcraLogin As Boolean
    Public ReadOnly Property UsaNovoEcraLogin() As Boolean
        Get
            Return _UsaNovoEcraLogin
        End Get
    End Property

    Private _UsaSistemaLayoutsEcra As Boolean
    Public ReadOnly Property UsaSistemaLayoutsEcra() As Boolean
        Get
            Return _UsaSistemaLayoutsEcra
        End Get
    End Property

    Private _DispositivoEnvioDocumentoAssinaturaECLI As String
    Public Property DispositivoEnvioDocumentoAssinaturaECLI() As String
        Get
            Return Me._DispositivoEnvioDocumentoAssinaturaECLI
        End Get
        Set(value As String)
            Me._DispositivoEnvioDocumentoAssinaturaECLI = value
        End Set
    End Property



#End Region

#Region "Initialization"

    Public Shared Sub Initialize(ByVal profile As IProfile)
        ' SettingsContext is a Hashtable, and its Add throws on an existing key, so any earlier
        ' controller is removed first; repeated calls simply replace it.
        If My.Settings.Context("AuthenticationController") IsNot Nothing Then
            My.Settings.Context.Remove("AuthenticationController")
        End If

        My.Settings.Context.Add("AuthenticationController", New AuthenticationController(profile))
    End Sub

#End Region

#Region "Constructors"

    Public Sub New(ByVal profile As IProfile)
        Me._Profile = profile

        ' The app setting can only narrow the database flag. If it is absent, it defaults to True
        ' and the database value alone decides; if it is set to false, the new login screen stays
        ' off whatever the database holds.
        Dim UtilizaNovoEcraLogin As Boolean = True
        If ConfigurationManager.AppSettings("UsaNovoEcraLogin") IsNot Nothing Then
            UtilizaNovoEcraLogin = BUtils.ACBool(ConfigurationManager.AppSettings("UsaNovoEcraLogin"))
        End If

        Me._UsaNovoEcraLogin = BUtils.ACBool(Configurations.GetValorChave(profile.Database.ConnectionString, "Auth", "EcraLogin")) AndAlso UtilizaNovoEcraLogin
        Me._UsaSistemaLayoutsEcra = BUtils.ACBool(Configurations.GetValorChave(profile.Database.ConnectionString, "Global", "SistemaLayoutsEcra"))


    End Sub


    Public Sub New()
        'Empty constructor required for the singleton
    End Sub


#End Region

#Region "Singleton Implementation"

    Public Shared Property Instance() As AuthenticationController
        Get
            If My.Settings.Context("AuthenticationController") Is Nothing Then
                ' A controller created here has no profile and both flags False, because the
                ' parameterless constructor sets nothing.
                My.Settings.Context.Add("AuthenticationController", New AuthenticationController())
            End If

            Return My.Settings.Context("AuthenticationController")
        End Get
        Set(ByVal value As AuthenticationController)
            ' The Hashtable indexer adds or replaces, so no removal is needed before assigning.
            My.Settings.Context("AuthenticationController") = value
        End Set
    End Property

#End Region

End Class
