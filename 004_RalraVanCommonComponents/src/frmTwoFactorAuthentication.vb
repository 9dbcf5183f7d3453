''' <summary>
''' Second step of the sign-in: the user types the code that NotifyTwoFactorAuthentication sent to the user's e-mail.
''' OK closes the dialog with DialogResult.OK only when the profile accepts the code; Cancel gives Cancel.
''' </summary>
Public Class frmTwoFactorAuthentication
    Inherits Form

    ''' <summary>
    ''' Profile both supplies the e-mail shown in the message and decides whether a typed code is
    ''' accepted. It is set once, by the private constructor.
    ''' </summary>
    Private ReadOnly Profile As Lanletia.Shared.Libraries.Authentication.IProfile
    Private ReadOnly txtCodigo As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly lblMensagem As New Label With {.Dock = DockStyle.Top, .Height = 48}
    Private ReadOnly lblErro As New Label With {.Dock = DockStyle.Top, .ForeColor = Color.DarkRed}

    Public Sub New(controller As LoginController)
        Me.New(controller.Profile)
    End Sub

    Public Sub New(regras As LoginRegras)
        Me.New(regras.Profile)
    End Sub

    ''' <summary>
    ''' Both public constructors forward here, so the dialog needs only the profile held by the
    ''' controller or by the rules object.
    ''' </summary>
    Private Sub New(profile As Lanletia.Shared.Libraries.Authentication.IProfile)
        Me.Profile = profile
        Text = DictionaryController.Instance.GetDictionaryValue("Autenticação de dois fatores")
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(360, 140)
        Padding = New Padding(10)
        lblMensagem.Text = String.Format(DictionaryController.Instance.GetDictionaryValue("Foi enviado um código para {0}. Introduza o código recebido."), profile.Email)
        ' OK has DialogResult.None, so a click, or Enter through AcceptButton, does not close the
        ' dialog by itself. Valida sets DialogResult.OK only after the profile accepts the code.
        Dim btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.None}
        Dim btnCancelar As New Button With {.Text = DictionaryController.Instance.GetDictionaryValue("Cancelar"), .DialogResult = DialogResult.Cancel}
        Dim botoes As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
        ' With RightToLeft flow and Cancel added first, Cancel sits at the right edge and OK to
        ' its left.
        botoes.Controls.AddRange({btnCancelar, btnOk})
        ' Docking lays out the last added control first. The buttons take the bottom, and from the
        ' top the dialog shows the message, the code box and then the error label.
        Controls.AddRange(New Control() {lblErro, txtCodigo, lblMensagem, botoes})
        AcceptButton = btnOk
        CancelButton = btnCancelar
        AddHandler btnOk.Click, AddressOf Valida
    End Sub

    Private Sub Valida(sender As Object, e As EventArgs)
        ' The code is trimmed, so spaces around a pasted code do not cause a rejection.
        If Profile.ValidateTwoFactorAuthenticationCode(txtCodigo.Text.Trim()) Then
            DialogResult = DialogResult.OK
        Else
            ' On rejection the dialog stays open. The whole text is selected, so the next typing
            ' replaces the wrong code.
            lblErro.Text = DictionaryController.Instance.GetDictionaryValue("Código inválido.")
            txtCodigo.SelectAll()
            txtCodigo.Focus()
        End If
    End Sub

End Class
