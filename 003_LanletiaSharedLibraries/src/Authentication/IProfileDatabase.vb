' Describes the database a profile connects to: its connection string, version and description,
' the login-blocking settings, and the application configuration.
Imports Lanletia.Shared.Libraries.Authentication

Namespace Authentication
Public Interface IProfileDatabase
    ''' <summary>
    ''' Reuses the enum nested in IProfile, so both contracts share one set of application-type
    ''' values.
    ''' </summary>
    Property ApplicationType As IProfile.enumApplicationType 'ApplicationType
    Property NomeCliente As String
    ReadOnly Property Descricao As String
    ReadOnly Property ConnectionString As String
    ReadOnly Property Versao As String
    Property Bloqueia As Boolean
    Property NrTentativas As Integer
    ReadOnly Property TestedConnection As Boolean
    ReadOnly Property Application As Configurations.Application
    ReadOnly Property EscondeCamposLogin As Boolean
End Interface
End Namespace
