' Credential-entry panel hosted in a flyout dialog with OK (Enter) and Cancel (Escape) commands,
' shown through ShowDialog. OnLoad uses the profile and apenasPassword to decide whether the
' username is prefilled and locked, so apenasPassword must be set before ShowDialog. The password
' button toggles masking.
Imports Lanletia.Shared.Libraries.Authentication
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports System.ComponentModel
Imports System.Windows.Forms


Public Class PedeLogin
    Private flyoutAction As FlyoutAction
    Private dialog As MyFlyoutDialog
    Private owner As Form
    Private palavraPassVisivel As Boolean = False
    Public apenasPassword As Boolean = False
    Private profile As IProfile


    Public Sub New(ByVal owner As Form, ByVal profile As IProfile)
        ' This call is required by the designer.
        InitializeComponent()
        Me.profile = profile
        Me.flyoutAction = New FlyoutAction()
        Dim cc As CustomFlyoutCommand = New CustomFlyoutCommand() With {.Text = FlyoutCommand.OK.Text, .Result = System.Windows.Forms.DialogResult.OK, .HotKey = Keys.Enter}
        Dim ca As CustomFlyoutCommand = New CustomFlyoutCommand() With {.Text = FlyoutCommand.Cancel.Text, .Result = System.Windows.Forms.DialogResult.Cancel, .HotKey = Keys.Escape}
        Me.flyoutAction.Commands.Add(cc)
        Me.flyoutAction.Commands.Add(ca)
        Me.flyoutAction.Caption = DictionaryController.Instance.GetDictionaryValue("Introduza as suas credenciais")
        Me.owner = owner
        ' The dialog is built once with this control as its content, so each ShowDialog call
        ' reuses it and returns the Result of the chosen command.
        Me.dialog = New MyFlyoutDialog(owner, Me.flyoutAction, Me)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' If profile is Nothing, each comparison yields Nothing, which If treats as false. Only
        ' apenasPassword can then prefill, and it fills in Nothing.
        If profile?.AuthenticationType = IProfile.enumAuthenticationType.InfereLogin OrElse profile?.AuthenticationType = IProfile.enumAuthenticationType.PedeLogin OrElse profile?.AuthenticationType = IProfile.enumAuthenticationType.PedeLoginComPath OrElse apenasPassword Then
            Me.editUtilizador.EditValue = profile?.UserName
        End If
        If apenasPassword Then
            If Not String.IsNullOrEmpty(profile?.UserName) Then
                ' The field is locked only when there is a name to keep, so a password-only prompt
                ' without a known user still lets one be typed.
                editUtilizador.Enabled = False
            End If
        End If

    End Sub

    Public Function ShowDialog() As DialogResult
        Return Me.dialog.ShowDialog()
    End Function

    Sub BtnPassword_Click(sender As Object, e As EventArgs) Handles editPassword.ButtonClick
        If palavraPassVisivel Then
            ' The password is currently visible, so the mask is restored; the flag flips after
            ' either branch.
            Me.editPassword.Properties.PasswordChar = "•"
        Else
            Me.editPassword.Properties.PasswordChar = String.Empty
        End If
        palavraPassVisivel = Not palavraPassVisivel
    End Sub
End Class
