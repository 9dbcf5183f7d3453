' A data record pairing a user ID and machine name with a date that defaults to creation time.
Namespace TwoFactorAuthentication.Models
Public Class TrustworthyMachine
    Public Property ID As Integer = 0
    Public Property UserID As Integer = 0
    Public Property Maquina As String = String.Empty
    Public Property DataValidade As DateTime = Now
End Class
End Namespace
