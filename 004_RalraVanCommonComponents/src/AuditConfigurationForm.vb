' Edits an audit log configuration in a dialog. On load, it fills the editors from Configuration
' and then locks the module fields or the log-accesses editor according to the two Allow flags.
' Each editor's change handler writes its value straight back into Configuration, so the object is
' already changed before Save. Cancel only sets DialogResult and reverts nothing. Save raises
' SaveEvent with Cancel preset to True, and the form closes with OK only when a subscriber clears
' it.
Imports Lanletia.Shared.Libraries
Imports DevExpress.XtraEditors

Public Class AuditConfigurationForm
    Public Event SaveEvent As ComponentModel.CancelEventHandler
    Public Property AllowUpdateConfigurationFields As Boolean = True
    Public Property AllowUpdateLogAccesses As Boolean = True

    ''' <summary>
    ''' Builds a new dictionary on every read, mapping each reason-input enum value to its
    ''' translated label. OnLoad binds it to the lookup with Key as the stored value and Value as
    ''' the shown text.
    ''' </summary>
    Public ReadOnly Property Types As Dictionary(Of Integer, String)
        Get
            Return New Dictionary(Of Integer, String) From {
                {Lanletia.Shared.Libraries.AuditLog.Configuration.enumReasonInput.AskMandatory, DictionaryController.Instance.GetDictionaryValue("Pede motivo obrigatório")},
                {Lanletia.Shared.Libraries.AuditLog.Configuration.enumReasonInput.AskNotMandatory, DictionaryController.Instance.GetDictionaryValue("Pede motivo não obrigatório")},
                {Lanletia.Shared.Libraries.AuditLog.Configuration.enumReasonInput.NotAsk, DictionaryController.Instance.GetDictionaryValue("Não pede motivo")}
            }
        End Get
    End Property
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

        ' When Configuration is Nothing the editors stay empty and no lookup source is bound, but
        ' the read-only and enable rules below still apply.
        If Configuration IsNot Nothing Then
            txtReasonInput.Properties.DataSource = Types
            txtReasonInput.Properties.DisplayMember = "Value"
            txtReasonInput.Properties.ValueMember = "Key"

            ' Assigning EditValue here can raise the EditValueChanged handlers, which write the
            ' same values back into Configuration.
            txtDescription.EditValue = Configuration.Description
            txtQuery.EditValue = Configuration.Query
            txtModuleName.EditValue = Configuration.ModuleName
            txtModuleEntry.EditValue = Configuration.ModuleEntry
            txtTableName.EditValue = Configuration.TableName
            ' Cast to Integer so the edit value matches the Integer keys of Types.
            txtReasonInput.EditValue = CInt(Configuration.ReasonInput)
            txtLogAccesses.EditValue = Configuration.LogAccesses
            txtActive.EditValue = Configuration.Active
            txtSearchPrefix.EditValue = Configuration.SearchPrefix
            txtDetailedChanges.EditValue = Configuration.DetailedChanges
        End If

        ' Module name and entry stay visible but become read-only when configuration fields may
        ' not be updated.
        txtModuleName.Properties.ReadOnly = Not AllowUpdateConfigurationFields
        txtModuleEntry.Properties.ReadOnly = Not AllowUpdateConfigurationFields
        ' Log accesses is disabled rather than made read-only.
        txtLogAccesses.Enabled = AllowUpdateLogAccesses

    End Sub
    Public Property Configuration As AuditLog.Configuration

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Cancel starts as True, so with no subscriber, or one that leaves it set, the dialog
        ' stays open. A handler must set Cancel to False to accept the save.
        Dim dargs = New System.ComponentModel.CancelEventArgs() With {.Cancel = True}
        RaiseEvent SaveEvent(Me, dargs)

        If dargs.Cancel Then
            ' A DialogResult of None keeps the modal form open after the button click.
            MyBase.DialogResult = Windows.Forms.DialogResult.None
        Else
            MyBase.DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        MyBase.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Window class style that disables the title-bar close button, leaving the Save and Cancel
    ''' buttons to end the dialog.
    ''' </summary>
    Private Const CP_NOCLOSE_BUTTON As Integer = &H200

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim myCp As CreateParams = MyBase.CreateParams
            myCp.ClassStyle = myCp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return myCp
        End Get
    End Property
#Region "RegistrationRules"
    ''' <summary>
    ''' Each handler copies its editor's value into Configuration, relying on implicit conversion
    ''' from Object. They do nothing until Configuration is set.
    ''' </summary>
    Private Sub txtQuery_EditValueChanged(sender As Object, e As EventArgs) Handles txtQuery.EditValueChanged
        If (Configuration IsNot Nothing) Then Configuration.Query = txtQuery.EditValue
    End Sub

    Private Sub txtModuleName_EditValueChanged(sender As Object, e As EventArgs) Handles txtModuleName.EditValueChanged
        If (Configuration IsNot Nothing) Then Configuration.ModuleName = txtModuleName.EditValue
    End Sub

    Private Sub txtModuleEntry_EditValueChanged(sender As Object, e As EventArgs) Handles txtModuleEntry.EditValueChanged
        If (Configuration IsNot Nothing) Then Configuration.ModuleEntry = txtModuleEntry.EditValue
    End Sub

    Private Sub txtTableName_EditValueChanged(sender As Object, e As EventArgs) Handles txtTableName.EditValueChanged
        If (Configuration IsNot Nothing) Then Configuration.TableName = txtTableName.EditValue
    End Sub

    Private Sub txtActive_EditValueChanged(sender As Object, e As EventArgs) Handles txtActive.EditValueChanged
        If (Configuration IsNot Nothing) Then Configuration.Active = txtActive.EditValue
    End Sub

    Private Sub txtLogAccesses_EditValueChanged(sender As Object, e As EventArgs) Handles txtLogAccesses.EditValueChanged
        If (Configuration IsNot Nothing) Then Configuration.LogAccesses = txtLogAccesses.EditValue
    End Sub

    Private Sub txtReasonInput_EditValueChanged(sender As Object, e As EventArgs) Handles txtReasonInput.EditValueChanged
        ' EditValue holds the Integer key chosen from Types, which is converted to the enum on
        ' assignment.
        If (Configuration IsNot Nothing) Then Configuration.ReasonInput = txtReasonInput.EditValue
    End Sub

    Private Sub txtDescription_EditValueChanged(sender As Object, e As EventArgs) Handles txtDescription.EditValueChanged
        If (Configuration IsNot Nothing) Then Configuration.Description = txtDescription.EditValue
    End Sub

    Private Sub txtSearchPrefix_EditValueChanged(sender As Object, e As EventArgs) Handles txtSearchPrefix.EditValueChanged
        If (Configuration IsNot Nothing) Then Configuration.SearchPrefix = txtSearchPrefix.EditValue
    End Sub

    Private Sub txtDetailedChanges_EditValueChanged(sender As Object, e As EventArgs) Handles txtDetailedChanges.EditValueChanged
        If (Configuration IsNot Nothing) Then Configuration.DetailedChanges = txtDetailedChanges.EditValue
    End Sub

#End Region
End Class
