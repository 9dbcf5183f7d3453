<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AuditConfigurationForm
    Inherits APopUpForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AuditConfigurationForm))
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.txtQuery = New DevExpress.XtraEditors.MemoEdit()
        Me.lblQuery = New DevExpress.XtraEditors.LabelControl()
        Me.lblTableName = New DevExpress.XtraEditors.LabelControl()
        Me.txtTableName = New DevExpress.XtraEditors.TextEdit()
        Me.lblModuleName = New DevExpress.XtraEditors.LabelControl()
        Me.txtModuleName = New DevExpress.XtraEditors.TextEdit()
        Me.lblModuleEntry = New DevExpress.XtraEditors.LabelControl()
        Me.txtModuleEntry = New DevExpress.XtraEditors.TextEdit()
        Me.txtLogAccesses = New DevExpress.XtraEditors.CheckEdit()
        Me.txtActive = New DevExpress.XtraEditors.CheckEdit()
        Me.Motico = New DevExpress.XtraEditors.LabelControl()
        Me.txtReasonInput = New DevExpress.XtraEditors.LookUpEdit()
        Me.lblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.txtDescription = New DevExpress.XtraEditors.TextEdit()
        Me.lblSearchPrefix = New DevExpress.XtraEditors.LabelControl()
        Me.txtSearchPrefix = New DevExpress.XtraEditors.TextEdit()
        Me.txtDetailedChanges = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.txtQuery.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTableName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtModuleName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtModuleEntry.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLogAccesses.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReasonInput.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSearchPrefix.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetailedChanges.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImageOptions.Image = CType(resources.GetObject("btnCancel.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCancel.Name = "btnCancel"
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSave.ImageOptions.Image = CType(resources.GetObject("btnSave.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSave.Name = "btnSave"
        '
        'txtQuery
        '
        resources.ApplyResources(Me.txtQuery, "txtQuery")
        Me.txtQuery.Name = "txtQuery"
        '
        'lblQuery
        '
        resources.ApplyResources(Me.lblQuery, "lblQuery")
        Me.lblQuery.Name = "lblQuery"
        '
        'lblTableName
        '
        resources.ApplyResources(Me.lblTableName, "lblTableName")
        Me.lblTableName.Name = "lblTableName"
        '
        'txtTableName
        '
        resources.ApplyResources(Me.txtTableName, "txtTableName")
        Me.txtTableName.Name = "txtTableName"
        '
        'lblModuleName
        '
        resources.ApplyResources(Me.lblModuleName, "lblModuleName")
        Me.lblModuleName.Name = "lblModuleName"
        '
        'txtModuleName
        '
        resources.ApplyResources(Me.txtModuleName, "txtModuleName")
        Me.txtModuleName.Name = "txtModuleName"
        '
        'lblModuleEntry
        '
        resources.ApplyResources(Me.lblModuleEntry, "lblModuleEntry")
        Me.lblModuleEntry.Name = "lblModuleEntry"
        '
        'txtModuleEntry
        '
        resources.ApplyResources(Me.txtModuleEntry, "txtModuleEntry")
        Me.txtModuleEntry.Name = "txtModuleEntry"
        '
        'txtLogAccesses
        '
        resources.ApplyResources(Me.txtLogAccesses, "txtLogAccesses")
        Me.txtLogAccesses.Name = "txtLogAccesses"
        Me.txtLogAccesses.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.txtLogAccesses.Properties.Caption = resources.GetString("txtLogAccesses.Properties.Caption")
        '
        'txtActive
        '
        resources.ApplyResources(Me.txtActive, "txtActive")
        Me.txtActive.Name = "txtActive"
        Me.txtActive.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.txtActive.Properties.Caption = resources.GetString("txtActive.Properties.Caption")
        '
        'Motico
        '
        resources.ApplyResources(Me.Motico, "Motico")
        Me.Motico.Name = "Motico"
        '
        'txtReasonInput
        '
        resources.ApplyResources(Me.txtReasonInput, "txtReasonInput")
        Me.txtReasonInput.Name = "txtReasonInput"
        Me.txtReasonInput.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("txtReasonInput.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.txtReasonInput.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("txtReasonInput.Properties.Columns"), resources.GetString("txtReasonInput.Properties.Columns1"))})
        Me.txtReasonInput.Properties.NullText = resources.GetString("txtReasonInput.Properties.NullText")
        Me.txtReasonInput.Properties.PopupSizeable = False
        Me.txtReasonInput.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        '
        'lblDescription
        '
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.Name = "lblDescription"
        '
        'txtDescription
        '
        resources.ApplyResources(Me.txtDescription, "txtDescription")
        Me.txtDescription.Name = "txtDescription"
        '
        'lblSearchPrefix
        '
        resources.ApplyResources(Me.lblSearchPrefix, "lblSearchPrefix")
        Me.lblSearchPrefix.Name = "lblSearchPrefix"
        '
        'txtSearchPrefix
        '
        resources.ApplyResources(Me.txtSearchPrefix, "txtSearchPrefix")
        Me.txtSearchPrefix.Name = "txtSearchPrefix"
        '
        'txtDetailedChanges
        '
        resources.ApplyResources(Me.txtDetailedChanges, "txtDetailedChanges")
        Me.txtDetailedChanges.Name = "txtDetailedChanges"
        Me.txtDetailedChanges.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.txtDetailedChanges.Properties.Caption = resources.GetString("txtDetailedChanges.Properties.Caption")
        '
        'AuditConfigurationForm
        '
        Me.AcceptButton = Me.btnSave
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.txtDetailedChanges)
        Me.Controls.Add(Me.lblSearchPrefix)
        Me.Controls.Add(Me.txtSearchPrefix)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Motico)
        Me.Controls.Add(Me.txtActive)
        Me.Controls.Add(Me.txtLogAccesses)
        Me.Controls.Add(Me.lblModuleEntry)
        Me.Controls.Add(Me.txtModuleEntry)
        Me.Controls.Add(Me.lblModuleName)
        Me.Controls.Add(Me.txtModuleName)
        Me.Controls.Add(Me.lblTableName)
        Me.Controls.Add(Me.lblQuery)
        Me.Controls.Add(Me.txtQuery)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtTableName)
        Me.Controls.Add(Me.txtReasonInput)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AuditConfigurationForm"
        CType(Me.txtQuery.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTableName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtModuleName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtModuleEntry.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLogAccesses.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtReasonInput.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSearchPrefix.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDetailedChanges.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtQuery As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents lblQuery As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblTableName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtTableName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblModuleName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtModuleName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblModuleEntry As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtModuleEntry As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtLogAccesses As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents txtActive As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Motico As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtReasonInput As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtDescription As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblSearchPrefix As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtSearchPrefix As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtDetailedChanges As DevExpress.XtraEditors.CheckEdit
End Class
