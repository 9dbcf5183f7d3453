' Carries the text to rewrite and the Autor whose style AuthoredStyleExtension asks the model to
' imitate.
Imports DevExpress.AIIntegration
Imports DevExpress.AIIntegration.Extensions
Public Class AuthoredStyleRequest
    Inherits TextRequest
    Public Sub New(ByVal autor As String, ByVal texto As String)
        MyBase.New(texto)
        Me.Autor = autor
    End Sub
    Public Property Autor As String
End Class
