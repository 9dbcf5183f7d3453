' A pop-up dialog for browsing, editing, creating and deleting notification templates stored
' behind a connection string. On load it fetches the templates into a grid and shows the first
' one, or a blank one if there are none. Focusing a grid row routes that template through the
' Template property, which fills the editors and updates the buttons. Save copies the editors back
' into that object before persisting it. A successful save or delete closes the dialog with OK.
Option Explicit On
Option Strict On


Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.Notifications
Imports DevExpress.Office
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Public Class TemplatesForm
    Inherits APopUpForm

    Private _ConnectionString As String
    ''' <summary>
    ''' Win32 class style OR'd into CreateParams so the window's close button is disabled; the
    ''' dialog can only be left through Save, Delete or Cancel.
    ''' </summary>
    Private Const CP_NOCLOSE_BUTTON As Integer = &H200

    Public Sub New()
        MyBase.New()
        ConnectionString = String.Empty
        InitializeComponent()

        ' Applied once here after the controls exist, and again on every template load.
        Me.ConfigurePage()
    End Sub

    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)
        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

        ' The connection string must be set between construction and showing the form; an empty
        ' value makes loading fail before any data access.
        If String.IsNullOrEmpty(ConnectionString) Then
            Throw New Exception("Não definiu a conexão.")
        End If

        ' Templates is bound to the grid before Template is chosen, so the grid already holds the
        ' list when the first item is shown.
        Me.Templates = GetTemplates(Me.ConnectionString)

        If Me.Templates.Any() Then
            Me.Template = Me.Templates(0)
        Else
            Me.Template = New Template
        End If

        txtType.Properties.ValueMember = "Key"
        txtType.Properties.DisplayMember = "Value"
        ' The type lookup shows each entry's Value and stores its Key, which becomes
        ' Template.Type.
        txtType.Properties.DataSource = Notifications.GetNotificationAttributesTypes()


    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        ' Editors are copied into the current Template object in place, so a template picked from
        ' the grid is also changed in the bound list, even if saving then fails.
        Me.RefreshTemplate()
        Dim err = Notifications.SetTemplate(Me.ConnectionString, 0, Me.Template)

        ' Only success closes the dialog; on failure the validation errors are shown and the
        ' dialog stays open for correction.
        If err.HasErrors() = False Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show(err.GetErrorsAsString(BError.enumErrorType.Validate), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim result = MyBase.CreateParams
            result.ClassStyle = result.ClassStyle Or CP_NOCLOSE_BUTTON
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The setter is the single route for showing a template: it stores the object, pushes its
    ''' values into the editors, then enables New and Delete only for a template with a nonzero Id,
    ''' one that is already stored.
    ''' </summary>
    Public Property Template As Template

        Set(value As Template)
            _Template = value

            Me.LoadTemplate()

            btnDelete.Enabled = Me.Template IsNot Nothing AndAlso Me.Template.Id <> 0
            btnNew.Enabled = Me.Template IsNot Nothing AndAlso Me.Template.Id <> 0
        End Set

        Get
            Return _Template
        End Get

    End Property
    Private _Template As Template

    Public Property Templates As List(Of Template)
        Set(value As List(Of Template))
            _Templates = value
            ' RefreshDataSource makes the grid redraw the new list immediately.
            grdAttachments.DataSource = _Templates
            grdAttachments.RefreshDataSource()
        End Set

        Get
            Return _Templates
        End Get
    End Property
    Private _Templates As List(Of Template)

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ' Focus is cleared before the blank template is assigned, so any row-change handling
        ' finishes first and the new template is what remains shown.
        grdAttachmentsView.FocusedRowHandle = -1
        Me.Template = New Template
    End Sub

    Private Sub grdAttachmentsView_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles grdAttachmentsView.FocusedRowChanged

        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)

        ' Only changes the current template when the view reports a selected row, leaving the
        ' editors alone otherwise.
        If view.GetSelectedRows().Length > 0 Then
            Me.Template = CType(view.GetRow(e.FocusedRowHandle), Notifications.Template)
        End If

    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' Deletes by Id only; unsaved edits in the editors are not involved.
        Dim err = Notifications.DeleteTemplate(Me.ConnectionString, Me.Template.Id)

        If err.HasErrors() = False Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show(err.GetErrorsAsString(BError.enumErrorType.Validate), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    Private Sub LoadTemplate()
        ' A Nothing template leaves the editors unchanged.
        If Me._Template IsNot Nothing Then

            txtId.EditValue = Me._Template.Id
            txtDescription.EditValue = Me._Template.Description
            txtTemplate.Document.HtmlText = Me._Template.Template
            txtActive.EditValue = Me._Template.Active
            txtSubject.EditValue = Me._Template.Subject
            txtType.EditValue = Me._Template.Type

            Me.ConfigurePage()
        End If
    End Sub

    Private Sub RefreshTemplate()
        ' CType of a Nothing EditValue gives 0 for Id and False for Active rather than failing.
        Me.Template.Id = CType(Me.txtId.EditValue, Integer)
        Me.Template.Description = CType(Me.txtDescription.EditValue, String)
        Me.Template.Template = Me.txtTemplate.Document.HtmlText
        Me.Template.Active = CType(Me.txtActive.EditValue, Boolean)
        Me.Template.Subject = CType(Me.txtSubject.EditValue, String)
        Me.Template.Type = CType(Me.txtType.EditValue, String)

    End Sub


    Private Sub txtType_EditValueChanged(sender As Object, e As EventArgs) Handles txtType.EditValueChanged
        txtFields.Properties.ValueMember = "Key"
        txtFields.Properties.DisplayMember = "Value"
        ' Changing the type reloads the list of insertable fields for that type; the chosen
        ' field's Key is what gets inserted.
        txtFields.Properties.DataSource = Notifications.GetNotificationAttributes(CType(txtType.EditValue, String))
    End Sub

    Private Sub txtFields_EditValueChanged(sender As Object, e As EventArgs) Handles txtFields.EditValueChanged
        ' Each field picked is appended as HTML at the end of the body, not at the cursor.
        txtTemplate.Document.AppendHtmlText(CType(txtFields.EditValue, String))
    End Sub

    Private Sub ConfigurePage()
        ' Every template is shown with the same A5 portrait layout and equal margins on all sides.
        Me.txtTemplate.Document.Sections(0).Page.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
        Me.txtTemplate.Document.Sections(0).Page.Landscape = False
        Me.txtTemplate.Document.Sections(0).Margins.Left = 0.4F
        Me.txtTemplate.Document.Sections(0).Margins.Top = 0.4F
        Me.txtTemplate.Document.Sections(0).Margins.Right = 0.4F
        Me.txtTemplate.Document.Sections(0).Margins.Bottom = 0.4F
    End Sub


End Class
