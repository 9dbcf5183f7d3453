' Keeps one process-wide configuration, loaded through GetConfiguration, together with the
' connection string it came from. Initialize loads it only once, and Reload replaces both values.
Imports Lanletia.Shared.Libraries.Configurations

Public Class ConfigurationController
    Private Shared Property _Configuration As Configuration = Nothing
    Private Shared _ConnectionString As String = Nothing

    Public Shared Sub Initialize(conexao As String)
        ' Once the configuration is loaded, later calls are ignored even when they pass a
        ' different connection string; Reload switches it.
        If _Configuration Is Nothing Then
            Reload(conexao)
        End If
    End Sub

    Public Shared ReadOnly Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
    End Property


    Public Shared ReadOnly Property Configuration As Configuration
        Get
            Return _Configuration
        End Get
    End Property

    Public Shared Sub Reload(connectionString As String)
        ' The configuration is loaded before the string is stored, so if GetConfiguration throws,
        ' neither value changes.
        _Configuration = GetConfiguration(connectionString)
        _ConnectionString = connectionString
    End Sub
End Class
