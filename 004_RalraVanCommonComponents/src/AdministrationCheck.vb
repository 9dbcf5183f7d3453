Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI
Imports Lanletia.Shared.Libraries.Authentication
Imports DevExpress.Utils

Public Class AdministrationCheck
    Private flyoutAction As FlyoutAction
    Private dialog As MyFlyoutDialog
    Private owner As Form
    Private _pin As String
    Private Property pin As String
        Get
            Return _pin
        End Get
        Set(value As String)
            _pin = value
        End Set
    End Property

    Public Sub New(ByVal owner As Form)
        ' The PIN is read once here; every later check in this instance compares against this
        ' stored value.
        pin = Profile.SpecialPass
        InitializeComponent()

        flyoutAction = New FlyoutAction()

        ' Create a custom command button.
        Dim cmdOK As CustomFlyoutCommand = New CustomFlyoutCommand()
        cmdOK.Text = FlyoutCommand.OK.Text
        ' CheckPermission treats only DialogResult.OK as a submitted PIN; any other result returns
        ' False.
        cmdOK.Result = System.Windows.Forms.DialogResult.OK
        cmdOK.HotKey = Keys.Enter

        Dim cmdCancel As CustomFlyoutCommand = New CustomFlyoutCommand()
        cmdCancel.Text = FlyoutCommand.Cancel.Text
        cmdCancel.Result = System.Windows.Forms.DialogResult.Cancel
        cmdCancel.HotKey = Keys.Escape

        flyoutAction.Commands.Add(cmdOK)
        flyoutAction.Commands.Add(cmdCancel)

        flyoutAction.Caption = CommonComponents.DictionaryController.Instance.GetDictionaryValue("Administrador Lanletia")

        Me.owner = owner
        ' One dialog, built with this control, is reused by every call to CheckPermission,
        ' including retries.
        dialog = New MyFlyoutDialog(owner, flyoutAction, Me)
    End Sub

    ''' <summary>
    ''' ChrW(42) is the asterisk, so the PIN is masked as it is typed.
    ''' </summary>
    Private Sub AdministrationCheck_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Configura a senha setada por padrão.
        Me.txtPin.Properties.PasswordChar = ChrW(42)
    End Sub

    ''' <summary>
    ''' Verifica se a senha do dono foi digitada corretamente.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidaPin() As Boolean
        'Verifica se existe senha, caso exista ela é comparada do contrário é retornado false.
        If (Me.txtPin.EditValue IsNot Nothing AndAlso pin = Me.txtPin.EditValue.ToString()) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Limpa o campo de senha.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CleanPassword()
        'Limpa senha.
        Me.txtPin.EditValue = String.Empty
    End Sub

    ''' <summary>
    ''' Chama a janela para verificação de senha.
    ''' </summary>
    ''' <returns>Retorna True caso a senha seja aceita ou False caso contrario.</returns>
    ''' <remarks></remarks>
    Public Function CheckPermission() As Boolean
        If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then 'Mensagem cancelada retorna falso.
            'Pressionou ok
            If ValidaPin() Then 'Valida a senha.
                'Senha aceita.
                RalraVan.CommonComponents.MessageController.Instance.ShowMessage(My.Resources.Errors.SenhaCorreta, MessageController.enumIcon.Information)
                Return True
            Else
                'Senha errada.
                RalraVan.CommonComponents.MessageController.Instance.ShowMessage(My.Resources.Errors.SenhaErrada, MessageController.enumIcon.Error)
                ' Cleared before the retry so the reused dialog opens with an empty field.
                CleanPassword()
                ' Each wrong PIN adds one call level; this repeats until the PIN matches or the
                ' dialog returns anything but OK.
                Return CheckPermission() 'Chamada recursiva.
            End If
        Else
            'Mensagem cancelada.
            Return False
        End If
    End Function
End Class
