' Shows a pop-up dialog for viewing, creating, editing, deleting and testing SMTP mail accounts
' reached through a connection string. OnLoad needs ConnectionString to be set first. It loads the
' account list into the grid and selects the first account, or a blank one when the list is empty.
' The Account property setter fills the editors and sets the New and Delete buttons, and
' RefreshAccount copies editor values back before a save or test. Save and Delete close the dialog
' with OK on success and show validation errors otherwise.
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Public Class AccountsForm
    Inherits APopUpForm


    Public Sub New()

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().

    End Sub


    Private _ConnectionString As String = String.Empty
    ''' <summary>
    ''' The caller must assign this before showing the form, because OnLoad throws when it is empty.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        SkinManager.EnableFormSkins()
        LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        If String.IsNullOrEmpty(ConnectionString) Then
            Throw New Exception("Não definiu a conexão.")
        End If
        Accounts = Notifications.GetAccounts(ConnectionString)
        ' Assigning through the Account property, not the field, is what fills the editors and
        ' sets the button states.
        If Accounts.Any() Then
            Account = Accounts(0)
        Else
            Account = New Notifications.Account()
        End If

    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        RefreshAccount()
        Dim be = Notifications.SetAccount(ConnectionString, Account)
        ' With no errors the dialog closes as OK. Otherwise it stays open and lists only the
        ' Validate-type errors.
        If Not be.HasErrors() Then
            DialogResult = DialogResult.OK
        Else
            XtraMessageBox.Show(be.GetErrorsAsString(BError.enumErrorType.Validate), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Adds the class-style flag defined below, which disables the title-bar close button, so the
    ''' dialog is closed through its own buttons.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return cp
        End Get
    End Property

    Private Const CP_NOCLOSE_BUTTON As Integer = &H200
    Private _Account As Notifications.Account
    Public Property Account As Notifications.Account
        Set(value As Notifications.Account)
            _Account = value
            LoadAccount()
            ' New and Delete are enabled only for an account with a non-zero ID. For a Nothing
            ' value, LoadAccount leaves the previous editor contents on screen.
            btnDelete.Enabled = Account IsNot Nothing AndAlso Not Account.ID = 0
            btnNew.Enabled = Account IsNot Nothing AndAlso Not Account.ID = 0
        End Set
        Get
            Return _Account
        End Get
    End Property


    Private _Accounts As List(Of Notifications.Account)
    Public Property Accounts As List(Of Notifications.Account)
        Set(value As List(Of Notifications.Account))
            _Accounts = value
            ' The grid binds directly to this list instance, so changes to its items show in the
            ' grid after a refresh.
            grdAttachments.DataSource = _Accounts
            grdAttachments.RefreshDataSource()
        End Set
        Get
            Return _Accounts
        End Get
    End Property


    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ' Clears the grid focus before switching to a blank account, so no row stays highlighted
        ' as the one being edited.
        grdAttachmentsView.FocusedRowHandle = -1
        Account = New Notifications.Account()
    End Sub

    Private Sub grdAttachmentsView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles grdAttachmentsView.FocusedRowChanged
        Dim view As GridView = CType(sender, GridView)
        ' Account is replaced only while a row is selected. The row object is the list item
        ' itself, so RefreshAccount later writes editor values into that same instance.
        If view.GetSelectedRows().Length > 0 Then
            Account = CType(view.GetRow(e.FocusedRowHandle), Notifications.Account)
        End If
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' Deletes by the current ID only; unsaved editor changes are ignored.
        Dim be = Notifications.DeleteAccount(ConnectionString, Account.ID)
        If Not be.HasErrors() Then
            DialogResult = DialogResult.OK
        Else
            XtraMessageBox.Show(be.GetErrorsAsString(BError.enumErrorType.Validate), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        ' Writes the editor values into Account before testing, which changes the in-memory
        ' account even if it is never saved.
        RefreshAccount()
        Dim be = Notifications.TestAccount(Account)
        If Not be.HasErrors() Then
            XtraMessageBox.Show("Configurações Ok.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            XtraMessageBox.Show(be.GetErrorsAsString(BError.enumErrorType.Validate), Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    Private Sub LoadAccount()
        If _Account IsNot Nothing Then
            txtId.EditValue = _Account.ID
            txtDescr.EditValue = _Account.Descr
            txtSMTPFrom.EditValue = _Account.SMTPFrom
            txtSMTPHost.EditValue = _Account.SMTPHost
            txtSMTPPort.Value = _Account.SMTPPort
            txtSMTPUserName.EditValue = _Account.SMTPUserName
            txtSMTPPassword.EditValue = _Account.SMTPPassword
            txtIsDefault.EditValue = _Account.IsDefault
        End If
    End Sub

    ''' <summary>
    ''' Requires Account to be non-null. Every field is overwritten from the editors, including ID
    ''' from txtId.
    ''' </summary>
    Private Sub RefreshAccount()
        Account.ID = txtId.EditValue
        Account.Descr = txtDescr.EditValue
        Account.SMTPFrom = txtSMTPFrom.EditValue
        Account.SMTPHost = txtSMTPHost.EditValue
        Account.SMTPPort = txtSMTPPort.Value
        Account.SMTPUserName = txtSMTPUserName.EditValue
        Account.SMTPPassword = txtSMTPPassword.EditValue
        Account.IsDefault = txtIsDefault.EditValue
    End Sub

End Class
