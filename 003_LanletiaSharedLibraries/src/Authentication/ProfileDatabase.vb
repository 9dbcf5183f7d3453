' Describes one login database: a description, a connection string rebuilt with persisted security
' info and multiple active result sets, and the application record read from that database. The
' constructor does all the work. It loads the record and treats the connection as tested only when
' a record comes back. Only then does it read the hide-login-fields flag and map the record's
' application type onto the profile's type. Without a record it logs an error and leaves the type,
' the flag and the version at their defaults. Derived classes reach the record through the public
' field and can override the customer-name and type hooks.
Imports Microsoft.Data.SqlClient
Imports Lanletia.GalveTor.Shared.Libraries

Namespace Authentication
Public Class ProfileDatabase
    Implements IProfileDatabase

    Private _ApplicationType As IProfile.enumApplicationType
    Private _ConnectionString As String = String.Empty
    Private _Descricao As String = String.Empty

    Public Property ApplicationType As IProfile.enumApplicationType Implements IProfileDatabase.ApplicationType
        Get
            Return _ApplicationType
        End Get
        Set(value As IProfile.enumApplicationType)
            _ApplicationType = value
        End Set
    End Property
    Public ReadOnly Property ConnectionString As String Implements IProfileDatabase.ConnectionString
        Get
            Return _ConnectionString
        End Get
    End Property
    Public ReadOnly Property Descricao As String Implements IProfileDatabase.Descricao
        Get
            Return _Descricao
        End Get
    End Property
    Public ReadOnly Property Versao As String Implements IProfileDatabase.Versao
        Get
            Return If(_Application Is Nothing, String.Empty, _Application.DataBaseVersion)
        End Get
    End Property

    Public Property Bloqueia As Boolean Implements IProfileDatabase.Bloqueia
    ''' <summary>
    ''' Stays 0 unless a derived class sets it; the QuavaTia profile sets 3.
    ''' </summary>
    Public Property NrTentativas As Integer Implements IProfileDatabase.NrTentativas
    Public Property NomeCliente As String Implements IProfileDatabase.NomeCliente


    Public ReadOnly Property TestedConnection As Boolean Implements IProfileDatabase.TestedConnection
        Get
            ' Reflects only whether the constructor loaded a record; the getter itself does no
            ' database work.
            Return Application IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Public so derived profiles can read it directly. It is Nothing when the database returned no
    ''' application record, which makes Versao empty and TestedConnection False.
    ''' </summary>
    Public _Application As Configurations.Application = Nothing

    Public ReadOnly Property Application As Configurations.Application Implements IProfileDatabase.Application
        Get
            Return _Application
        End Get
    End Property

    Private _EscondeCamposLogin As Boolean = False

    Public ReadOnly Property EscondeCamposLogin As Boolean Implements IProfileDatabase.EscondeCamposLogin
        Get
            Return _EscondeCamposLogin
        End Get
    End Property

    Private Sub ClearVars()
        _Descricao = String.Empty
        _ConnectionString = String.Empty
    End Sub
    Sub New(ByVal descricao As String, ByVal connectionString As String)
        ' Resets the description and connection string before the new values are assigned.
        ClearVars()

        ' Adds PersistSecurityInfo and MultipleActiveResultSets on top of whatever the caller
        ' passed. A malformed string fails here, before any lookup is made.
        Dim builder As New SqlConnectionStringBuilder(connectionString) With {
            .PersistSecurityInfo = True,
            .MultipleActiveResultSets = True
        }

        _Descricao = descricao
        _ConnectionString = builder.ConnectionString

        ' The lookup uses the caller's original string, not the rebuilt one stored in
        ' ConnectionString.
        _Application = Configurations.GetApplication(connectionString)

        If TestedConnection Then

            ' ACBool turns the stored Global value into the flag, and only a connection that
            ' passed the test is read.
            _EscondeCamposLogin = BUtils.ACBool(Configurations.GetValorChave(connectionString, "Global", "EscondeCamposLogin"))
            ' The ART, Donor and APAT_CitoPro variants and any unlisted type all map to
            ' QuavaTia, and the three EvreDex editions map to EvreDex.
            Select Case Application.AppType
                Case Configurations.Application.enumAppType.QuavaTia : ApplicationType = IProfile.enumApplicationType.QuavaTia
                Case Configurations.Application.enumAppType.LabWay_LIMS : ApplicationType = IProfile.enumApplicationType.LabWayLIMS
                Case Configurations.Application.enumAppType.LabWay_Aqua : ApplicationType = IProfile.enumApplicationType.LabWayAqua
                Case Configurations.Application.enumAppType.GalveTor : ApplicationType = IProfile.enumApplicationType.GalveTor
                Case Configurations.Application.enumAppType.LabWay_LIMS_ART : ApplicationType = IProfile.enumApplicationType.QuavaTia
                Case Configurations.Application.enumAppType.LabWay_LIMS_Donor : ApplicationType = IProfile.enumApplicationType.QuavaTia
                Case Configurations.Application.enumAppType.LabWay_LIMS_APAT_ZenviFen : ApplicationType = IProfile.enumApplicationType.QuavaTia
                Case Configurations.Application.enumAppType.EvreDexEssentials, Configurations.Application.enumAppType.EvreDexStandard, Configurations.Application.enumAppType.EvreDexPremium : ApplicationType = IProfile.enumApplicationType.EvreDex
                Case Else : ApplicationType = IProfile.enumApplicationType.QuavaTia
            End Select
        Else
            BError.LogSystemError("Conexão inválida! - " & descricao)
        End If
    End Sub
    ''' <summary>
    ''' These hooks return neutral defaults, and the base constructor never calls them, so an
    ''' override only matters where derived code invokes it.
    ''' </summary>
    Protected Overridable Function GetApplicationType() As IProfile.enumApplicationType
        Return IProfile.enumApplicationType.None
    End Function
    Protected Overridable Function GetCustomerName() As String
        Return String.Empty
    End Function
End Class
End Namespace
