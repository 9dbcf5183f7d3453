' A data record for a user's code, deadline, email and name; the deadline defaults to creation
' time.
Namespace TwoFactorAuthentication.Models
Public Class TwoFactorAuthentication
    Public Property ID As Integer = 0
    Public Property UserID As Integer = 0
    Public Property Codigo As String = String.Empty
    Public Property DataLimite As DateTime = Now
    Public Property Email As String
    Public Property Nome As String
End Class
End Namespace
