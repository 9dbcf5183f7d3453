' Provides a custom-prompt AI behavior for grid controls. The grid's contents become the original
' text of a dialog in which the user types a prompt. Each prompt is sent with that text to a
' custom prompt extension at the behavior's temperature, and the dialog shows the response. The
' grid source class gets its text from the grid view through its base class.
Imports System.Threading
Imports DevExpress.AIIntegration
Imports DevExpress.AIIntegration.Extensions
Imports DevExpress.Utils.Behaviors
Imports DevExpress.AIIntegration.Localization
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.AIIntegration.WinForms
Imports DevExpress.AIIntegration.WinForms.Controls
Imports DevExpress.XtraGrid

Public Class CustomPromptGrelhaBehavior
    Inherits DevExpress.AIIntegration.WinForms.ChangeTextBehaviorBase

    Public Sub New(ByVal behaviorSourceType As Type, ByVal temperature? As Single)
        MyBase.New(behaviorSourceType, temperature)
    End Sub

    Protected Overrides ReadOnly Property MenuCaption As String
        Get
            Return AIIntegrationLocalizer.GetString(AIIntegrationStringId.DXAIBehavior_CustomPromptCaption)
        End Get
    End Property

    Protected Overrides Function Clone() As Behavior
        Return New CustomPromptGrelhaBehavior(BehaviorSourceType, Properties.Temperature)
    End Function

    ''' <summary>
    ''' The buttons come from the source's ControlButtons, which the grid base class returns as
    ''' Custom.
    ''' </summary>
    Protected Overrides Sub InitControl(ByVal requestControl As AIRequestControl)
        requestControl.OriginalText = BehaviorSource.GetText()
        requestControl.EnableUserInput()
        requestControl.EnableButtons(CType(BehaviorSource, IAIBehaviorSource).ControlButtons)
    End Sub

    Protected Overrides Function ProcessMenuItem(ByVal s As Object, ByVal e As EventArgs) As Task

        ' Runs once for each prompt the user submits. It reads the grid text at each call rather
        ' than once when the menu opens, and passes the dialog's cancellation token on to the
        ' extension.
        Dim customPrompt As Func(Of String, CancellationToken, Task(Of DevExpress.AIIntegration.Extensions.TextResponse)) =
            Async Function(ByVal promptOverride, ByVal token)
                Dim _extension = DevExpress.AIIntegration.AIIntegration.CreateCustomPromptExtension(QueryIAIExtensionsContainer())
                Dim request As New DevExpress.AIIntegration.Extensions.CustomPromptRequest(promptOverride, BehaviorSource.GetText())
                request.Options.Temperature = Properties.Temperature
                Return Await _extension.ExecuteAsync(request, token)
            End Function

        Dim promptExecutor As New TextExecutor(customPrompt)

        ' The dialog is modal, so this line returns only after the dialog closes. The task then
        ' completes at once because every request ran inside the dialog.
        Using dialogForm As AIRequestDialogForm = GetDialogForm(promptExecutor)
            dialogForm.ShowDialog()
        End Using

        Return Task.CompletedTask
    End Function
End Class

Public Class CustomPromptGrelhaBehaviorSource
    Inherits GridViewTextModificationBehaviorSourceBase

    Public Sub New(ByVal source As GridControl)
        MyBase.New(source)

    End Sub
    Public Overrides Sub ReplaceText(ByVal text As String)
    End Sub

    Public Overrides Sub InsertTextBelow(ByVal text As String)
    End Sub

    Public Overrides Sub InsertTextAbove(ByVal text As String)
    End Sub

End Class
