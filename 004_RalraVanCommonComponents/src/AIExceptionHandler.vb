' Passes each exception reported by the AI integration to the shared error logger through
' BError.LogSystemError.
Imports DevExpress.AIIntegration

Public Class AIExceptionHandler
    Implements IAIExceptionHandler

    Public Sub ProcessException(exception As DevExpress.AIIntegration.AIExceptionArgs) Implements DevExpress.AIIntegration.IAIExceptionHandler.ProcessException
        Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(exception.Exception)
    End Sub

End Class
