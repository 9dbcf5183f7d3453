''' <summary>
''' Exposes the Msg and Errors resource managers so other code can look up localized strings by key.
''' </summary>
Public Class Resources
    Public Shared Function Msg() As System.Resources.ResourceManager
        Return My.Resources.Msg.ResourceManager
    End Function
    Public Shared Function Errors() As System.Resources.ResourceManager
        Return My.Resources.Errors.ResourceManager
    End Function
End Class
