<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TemplatesForm
    Inherits APopUpForm

    'Overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TemplatesForm))
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.txtTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.grdAttachments = New DevExpress.XtraGrid.GridControl()
        Me.grdAttachmentsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDescription = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.lblId = New DevExpress.XtraEditors.LabelControl()
        Me.lblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.lblType = New DevExpress.XtraEditors.LabelControl()
        Me.lblSubject = New DevExpress.XtraEditors.LabelControl()
        Me.txtDescription = New DevExpress.XtraEditors.TextEdit()
        Me.txtSubject = New DevExpress.XtraEditors.TextEdit()
        Me.txtId = New DevExpress.XtraEditors.SpinEdit()
        Me.txtTemplate = New DevExpress.XtraRichEdit.RichEditControl()
        Me.txtType = New DevExpress.XtraEditors.LookUpEdit()
        Me.lblFields = New DevExpress.XtraEditors.LabelControl()
        Me.txtFields = New DevExpress.XtraEditors.LookUpEdit()
        Me.txtActive = New DevExpress.XtraEditors.CheckEdit()
        Me.btnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.txtTableLayoutPanel.SuspendLayout()
        CType(Me.grdAttachments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdAttachmentsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtId.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFields.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.Location = New System.Drawing.Point(580, 507)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(92, 42)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Gravar"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Image = CType(resources.GetObject("btnCancel.Image"), System.Drawing.Image)
        Me.btnCancel.Location = New System.Drawing.Point(678, 507)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(94, 42)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancelar"
        '
        'btnNew
        '
        Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNew.Image = CType(resources.GetObject("btnNew.Image"), System.Drawing.Image)
        Me.btnNew.Location = New System.Drawing.Point(12, 507)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(89, 42)
        Me.btnNew.TabIndex = 3
        Me.btnNew.Text = "Novo"
        '
        'txtTableLayoutPanel
        '
        Me.txtTableLayoutPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTableLayoutPanel.ColumnCount = 5
        Me.txtTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.txtTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.txtTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.txtTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.txtTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.txtTableLayoutPanel.Controls.Add(Me.grdAttachments, 0, 0)
        Me.txtTableLayoutPanel.Controls.Add(Me.lblId, 1, 0)
        Me.txtTableLayoutPanel.Controls.Add(Me.lblDescription, 1, 1)
        Me.txtTableLayoutPanel.Controls.Add(Me.lblType, 1, 2)
        Me.txtTableLayoutPanel.Controls.Add(Me.lblSubject, 1, 3)
        Me.txtTableLayoutPanel.Controls.Add(Me.txtDescription, 2, 1)
        Me.txtTableLayoutPanel.Controls.Add(Me.txtSubject, 2, 3)
        Me.txtTableLayoutPanel.Controls.Add(Me.txtId, 2, 0)
        Me.txtTableLayoutPanel.Controls.Add(Me.txtTemplate, 1, 4)
        Me.txtTableLayoutPanel.Controls.Add(Me.txtType, 2, 2)
        Me.txtTableLayoutPanel.Controls.Add(Me.lblFields, 3, 2)
        Me.txtTableLayoutPanel.Controls.Add(Me.txtFields, 4, 2)
        Me.txtTableLayoutPanel.Controls.Add(Me.txtActive, 4, 0)
        Me.txtTableLayoutPanel.Location = New System.Drawing.Point(12, 12)
        Me.txtTableLayoutPanel.Name = "txtTableLayoutPanel"
        Me.txtTableLayoutPanel.RowCount = 5
        Me.txtTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.txtTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.txtTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.txtTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.txtTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.txtTableLayoutPanel.Size = New System.Drawing.Size(760, 489)
        Me.txtTableLayoutPanel.TabIndex = 1
        '
        'grdAttachments
        '
        Me.grdAttachments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdAttachments.Location = New System.Drawing.Point(3, 3)
        Me.grdAttachments.MainView = Me.grdAttachmentsView
        Me.grdAttachments.Name = "grdAttachments"
        Me.txtTableLayoutPanel.SetRowSpan(Me.grdAttachments, 5)
        Me.grdAttachments.Size = New System.Drawing.Size(144, 483)
        Me.grdAttachments.TabIndex = 0
        Me.grdAttachments.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdAttachmentsView})
        '
        'grdAttachmentsView
        '
        Me.grdAttachmentsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDescription})
        Me.grdAttachmentsView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus
        Me.grdAttachmentsView.GridControl = Me.grdAttachments
        Me.grdAttachmentsView.Name = "grdAttachmentsView"
        Me.grdAttachmentsView.OptionsBehavior.Editable = False
        Me.grdAttachmentsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.grdAttachmentsView.OptionsView.RowAutoHeight = True
        Me.grdAttachmentsView.OptionsView.ShowGroupPanel = False
        Me.grdAttachmentsView.OptionsView.ShowIndicator = False
        Me.grdAttachmentsView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.grdAttachmentsView.RowHeight = 32
        '
        'colDescription
        '
        Me.colDescription.Caption = "Template"
        Me.colDescription.FieldName = "Description"
        Me.colDescription.Name = "colDescription"
        Me.colDescription.Visible = True
        Me.colDescription.VisibleIndex = 0
        '
        'lblId
        '
        Me.lblId.Location = New System.Drawing.Point(153, 3)
        Me.lblId.Name = "lblId"
        Me.lblId.Size = New System.Drawing.Size(33, 13)
        Me.lblId.TabIndex = 38
        Me.lblId.Text = "Código"
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(153, 29)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(27, 13)
        Me.lblDescription.TabIndex = 40
        Me.lblDescription.Text = "Nome"
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(153, 55)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(20, 13)
        Me.lblType.TabIndex = 41
        Me.lblType.Text = "Tipo"
        '
        'lblSubject
        '
        Me.lblSubject.Location = New System.Drawing.Point(153, 81)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(39, 13)
        Me.lblSubject.TabIndex = 42
        Me.lblSubject.Text = "Assunto"
        '
        'txtDescription
        '
        Me.txtTableLayoutPanel.SetColumnSpan(Me.txtDescription, 3)
        Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDescription.Location = New System.Drawing.Point(198, 29)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(559, 20)
        Me.txtDescription.TabIndex = 1
        '
        'txtSubject
        '
        Me.txtTableLayoutPanel.SetColumnSpan(Me.txtSubject, 3)
        Me.txtSubject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSubject.Location = New System.Drawing.Point(198, 81)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(559, 20)
        Me.txtSubject.TabIndex = 3
        '
        'txtId
        '
        Me.txtId.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtId.Location = New System.Drawing.Point(198, 3)
        Me.txtId.Name = "txtId"
        Me.txtId.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtId.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.txtId.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
        Me.txtId.Properties.ReadOnly = True
        Me.txtId.Size = New System.Drawing.Size(68, 20)
        Me.txtId.TabIndex = 0
        '
        'txtTemplate
        '
        Me.txtTableLayoutPanel.SetColumnSpan(Me.txtTemplate, 4)
        Me.txtTemplate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtTemplate.Location = New System.Drawing.Point(153, 107)
        Me.txtTemplate.Name = "txtTemplate"
        Me.txtTemplate.Options.Fields.UseCurrentCultureDateTimeFormat = False
        Me.txtTemplate.Options.HorizontalRuler.ShowLeftIndent = False
        Me.txtTemplate.Options.HorizontalRuler.ShowRightIndent = False
        Me.txtTemplate.Options.HorizontalRuler.ShowTabs = False
        Me.txtTemplate.Options.HorizontalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
        Me.txtTemplate.Options.MailMerge.KeepLastParagraph = False
        Me.txtTemplate.Options.VerticalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
        Me.txtTemplate.Size = New System.Drawing.Size(604, 379)
        Me.txtTemplate.TabIndex = 54
        Me.txtTemplate.Unit = DevExpress.Office.DocumentUnit.Inch
        Me.txtTemplate.Views.DraftView.Padding = New DevExpress.Portable.PortablePadding(15, 0, 0, 0)
        '
        'txtType
        '
        Me.txtType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtType.Location = New System.Drawing.Point(198, 55)
        Me.txtType.Name = "txtType"
        Me.txtType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtType.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value", "Nome")})
        Me.txtType.Properties.NullText = ""
        Me.txtType.Size = New System.Drawing.Size(257, 20)
        Me.txtType.TabIndex = 2
        '
        'lblFields
        '
        Me.lblFields.Location = New System.Drawing.Point(461, 55)
        Me.lblFields.Name = "lblFields"
        Me.lblFields.Size = New System.Drawing.Size(33, 13)
        Me.lblFields.TabIndex = 55
        Me.lblFields.Text = "Campo"
        '
        'txtFields
        '
        Me.txtFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFields.Location = New System.Drawing.Point(500, 55)
        Me.txtFields.Name = "txtFields"
        Me.txtFields.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtFields.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value", "Nome")})
        Me.txtFields.Properties.NullText = ""
        Me.txtFields.Size = New System.Drawing.Size(257, 20)
        Me.txtFields.TabIndex = 56
        '
        'txtActive
        '
        Me.txtActive.EditValue = Nothing
        Me.txtActive.Location = New System.Drawing.Point(500, 3)
        Me.txtActive.Name = "txtActive"
        Me.txtActive.Properties.Caption = "Ativo"
        Me.txtActive.Size = New System.Drawing.Size(63, 19)
        Me.txtActive.TabIndex = 53
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
        Me.btnDelete.Location = New System.Drawing.Point(107, 507)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(102, 42)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.Text = "Apagar"
        '
        'TemplatesForm
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.txtTableLayoutPanel)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "TemplatesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Editor de templates"
        Me.txtTableLayoutPanel.ResumeLayout(False)
        Me.txtTableLayoutPanel.PerformLayout()
        CType(Me.grdAttachments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdAttachmentsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtId.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFields.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtTableLayoutPanel As TableLayoutPanel
    Friend WithEvents grdAttachments As DevExpress.XtraGrid.GridControl
    Friend WithEvents grdAttachmentsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents lblId As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSubject As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtDescription As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtSubject As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtId As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txtActive As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents txtTemplate As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents txtType As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents lblFields As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtFields As DevExpress.XtraEditors.LookUpEdit
End Class
