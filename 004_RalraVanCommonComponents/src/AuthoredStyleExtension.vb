' Supplies the system prompt for author-style rewriting. The prompt is a dictionary-translated
' instruction whose {0} placeholder is filled with the request's Autor, and the
' ChangeTextExtension base handles the text itself.
Imports DevExpress.AIIntegration
Imports DevExpress.AIIntegration.Extensions

Public Class AuthoredStyleExtension
    Inherits ChangeTextExtension(Of AuthoredStyleRequest)
    Public Sub New(ByVal serviceProvider As IServiceProvider)
        MyBase.New(serviceProvider)
    End Sub
    Protected Overrides Function GetSystemPrompt(ByVal request As AuthoredStyleRequest) As String
        Return String.Format(DictionaryController.Instance.GetDictionaryValue("Reescreve o texto apresentado, como se fosses o/um {0}"), request.Autor)
    End Function
End Class
