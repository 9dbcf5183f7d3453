' Declares licence control: start and stop, online and warn-only state, licence counts and type,
' messages by kind, adding a licence, and the menus and extra modules allowed per user. OnKickOut
' lets callers react when a session is ended.
Namespace Interfaces.Licencas
Public Interface ILicenseControl

    Enum MessageType
        NoLicense = 1
        TotalUsedLicenses = 2
        DefaultMessage = 3
        AdminKick = 4
    End Enum

    Enum TiposLicenca
        OnPremises = 1
        SaaS = 2
    End Enum

    Function ObterDadosValidacaoLicenca() As IDadosValidacaoLicenca
    Sub Start()
    ''' <summary>
    ''' Bracketed because Stop is a VB keyword. It takes a connection, while Start takes none.
    ''' </summary>
    Sub [Stop](conexao As String)
    ReadOnly Property IsOnline As Boolean
    ReadOnly Property JustWarn As Boolean
    Event OnKickOut As EventHandler
    ReadOnly Property TotalLicenses As Integer
    ReadOnly Property QuantidadeLicencas As Integer
    ReadOnly Property TipoLicenca As TiposLicenca
    Function GetMessage(messageType As MessageType) As String
    Function AddLicense(license As String) As GalveTor.Shared.Libraries.BError
    Function GetMenus() As List(Of Integer)
    Function GetModulosExtra(utilizadorId As Integer) As List(Of Integer)

End Interface
End Namespace
