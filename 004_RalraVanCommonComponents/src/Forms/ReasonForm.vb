' Collects a free-text reason in a modal dialog and keeps the OK/cancel control disabled while a
' mandatory reason is empty. Mandatory, Title and AllowCancel must be set before the form loads,
' because OnLoad reads them once; after that, the enabled state is rechecked on every edit.
Imports System.Windows.Forms

Namespace Forms
Public Class ReasonForm

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.KeyPreview = True
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Property Mandatory As Boolean = True
    Property Title As String
    Property AllowCancel As Boolean

    ReadOnly Property Reason As String
        Get
            Return txtReason.EditValue
        End Get
    End Property

    Private ReadOnly Property AllowClose As Boolean
        Get
            ' This reduces to Not Mandatory OrElse a non-empty reason, so an optional reason
            ' allows closing.
            Return Not Mandatory OrElse (Mandatory AndAlso Not String.IsNullOrEmpty(Reason))
        End Get
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Me.txtOkCancelOperation.HasCalcelButton = AllowCancel
        If Not String.IsNullOrEmpty(Title) Then
            Me.Text = Title
        End If
        Me.txtOkCancelOperation.Enabled = AllowClose
    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        ' KeyPreview, set in the constructor, lets the form see Escape pressed inside the reason
        ' box.
        If e.KeyCode = Keys.Escape AndAlso AllowCancel Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Const CP_NOCLOSE_BUTTON = &H200
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim myCp As CreateParams = MyBase.CreateParams
            ' Adds the class style that removes the title-bar close button, leaving only the
            ' dialog's own controls or Escape.
            myCp.ClassStyle = myCp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return myCp
        End Get
    End Property

    Private Sub txtReason_EditValueChanged(sender As Object, e As EventArgs) Handles txtReason.EditValueChanged
        Me.txtOkCancelOperation.Enabled = AllowClose
    End Sub


End Class
End Namespace
