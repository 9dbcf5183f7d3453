' Shows a caller's control in a modal flyout dialog with a transparent background and returns the
' dialog result. Show builds the dialog, waits on ShowDialog, then detaches the control before
' disposal. Once shown, the form is translated if translation data exists. Pressing a command's
' HotKey sets DialogResult to that command's Result.
Imports DevExpress.XtraBars.Docking2010.Customization
Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI

Public Class MyFlyoutDialog
    Inherits FlyoutDialog

    Public Sub New(owner As Form, action As FlyoutAction, control As Control)
        MyBase.New(owner, action)
        FlyoutControl = control
        BackColor = Color.Transparent
    End Sub

    Public Shared Shadows Function Show(owner As Form, action As FlyoutAction, control As Control) As DialogResult
        ' The caller's control is taken out before the dialog is disposed, so it outlives the show.
        Using dialog As New MyFlyoutDialog(owner, action, control)
            Dim resultado As DialogResult = dialog.ShowDialog()
            If control IsNot Nothing Then control.Parent = Nothing
            Return resultado
        End Using
    End Function

    Public Overridable Sub FormTranslation()
        DictionaryController.Instance.TranslateForm(Me)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)

        If DictionaryController.Instance.HasTranslationData Then FormTranslation()
    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        If Info.Action IsNot Nothing Then
            ' Every entry in Action.Commands must be a CustomFlyoutCommand. Any other
            ' FlyoutCommand type fails this cast at runtime.
            For Each _command As CustomFlyoutCommand In Info.Action.Commands
                If _command.HotKey = keyData Then DialogResult = _command.Result
            Next
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function
End Class
