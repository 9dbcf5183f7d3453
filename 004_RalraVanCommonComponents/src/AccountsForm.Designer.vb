<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AccountsForm
    Inherits APopUpForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccountsForm))
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.grdAttachments = New DevExpress.XtraGrid.GridControl()
        Me.grdAttachmentsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDescr = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemRichTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemRichTextEdit()
        Me.lblId = New DevExpress.XtraEditors.LabelControl()
        Me.lblDescr = New DevExpress.XtraEditors.LabelControl()
        Me.lblSMTPFom = New DevExpress.XtraEditors.LabelControl()
        Me.lblSMTPHost = New DevExpress.XtraEditors.LabelControl()
        Me.lblSMTPUserName = New DevExpress.XtraEditors.LabelControl()
        Me.lblSMTPPassword = New DevExpress.XtraEditors.LabelControl()
        Me.txtDescr = New DevExpress.XtraEditors.TextEdit()
        Me.txtSMTPFrom = New DevExpress.XtraEditors.TextEdit()
        Me.txtSMTPHost = New DevExpress.XtraEditors.TextEdit()
        Me.lblSMTPPort = New DevExpress.XtraEditors.LabelControl()
        Me.txtSMTPUserName = New DevExpress.XtraEditors.TextEdit()
        Me.txtSMTPPassword = New DevExpress.XtraEditors.TextEdit()
        Me.txtId = New DevExpress.XtraEditors.SpinEdit()
        Me.txtSMTPPort = New DevExpress.XtraEditors.SpinEdit()
        Me.txtIsDefault = New DevExpress.XtraEditors.CheckEdit()
        Me.btnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.btnTest = New DevExpress.XtraEditors.SimpleButton()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.grdAttachments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdAttachmentsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemRichTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescr.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSMTPFrom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSMTPHost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSMTPUserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSMTPPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtId.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSMTPPort.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIsDefault.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.Location = New System.Drawing.Point(420, 387)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(92, 42)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Gravar"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Image = CType(resources.GetObject("btnCancel.Image"), System.Drawing.Image)
        Me.btnCancel.Location = New System.Drawing.Point(518, 387)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(94, 42)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancelar"
        '
        'btnNew
        '
        Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNew.Image = CType(resources.GetObject("btnNew.Image"), System.Drawing.Image)
        Me.btnNew.Location = New System.Drawing.Point(12, 387)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(89, 42)
        Me.btnNew.TabIndex = 3
        Me.btnNew.Text = "Novo"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.grdAttachments, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblId, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDescr, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSMTPFom, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSMTPHost, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSMTPUserName, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSMTPPassword, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDescr, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSMTPFrom, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSMTPHost, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSMTPPort, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSMTPUserName, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSMTPPassword, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.txtId, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSMTPPort, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtIsDefault, 2, 7)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 12)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(600, 369)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'grdAttachments
        '
        Me.grdAttachments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdAttachments.Location = New System.Drawing.Point(3, 3)
        Me.grdAttachments.MainView = Me.grdAttachmentsView
        Me.grdAttachments.Name = "grdAttachments"
        Me.grdAttachments.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemRichTextEdit1})
        Me.TableLayoutPanel1.SetRowSpan(Me.grdAttachments, 8)
        Me.grdAttachments.Size = New System.Drawing.Size(194, 363)
        Me.grdAttachments.TabIndex = 0
        Me.grdAttachments.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdAttachmentsView})
        '
        'grdAttachmentsView
        '
        Me.grdAttachmentsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDescr})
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
        'colDescr
        '
        Me.colDescr.Caption = "Contas de envio"
        Me.colDescr.FieldName = "Descr"
        Me.colDescr.Name = "colDescr"
        Me.colDescr.Visible = True
        Me.colDescr.VisibleIndex = 0
        '
        'RepositoryItemRichTextEdit1
        '
        Me.RepositoryItemRichTextEdit1.DocumentFormat = DevExpress.XtraRichEdit.DocumentFormat.Html
        Me.RepositoryItemRichTextEdit1.Name = "RepositoryItemRichTextEdit1"
        Me.RepositoryItemRichTextEdit1.ShowCaretInReadOnly = False
        '
        'lblId
        '
        Me.lblId.Location = New System.Drawing.Point(203, 3)
        Me.lblId.Name = "lblId"
        Me.lblId.Size = New System.Drawing.Size(33, 13)
        Me.lblId.TabIndex = 38
        Me.lblId.Text = "Código"
        '
        'lblDescr
        '
        Me.lblDescr.Location = New System.Drawing.Point(203, 29)
        Me.lblDescr.Name = "lblDescr"
        Me.lblDescr.Size = New System.Drawing.Size(27, 13)
        Me.lblDescr.TabIndex = 40
        Me.lblDescr.Text = "Nome"
        '
        'lblSMTPFom
        '
        Me.lblSMTPFom.Location = New System.Drawing.Point(203, 55)
        Me.lblSMTPFom.Name = "lblSMTPFom"
        Me.lblSMTPFom.Size = New System.Drawing.Size(53, 13)
        Me.lblSMTPFom.TabIndex = 41
        Me.lblSMTPFom.Text = "SMTP From"
        '
        'lblSMTPHost
        '
        Me.lblSMTPHost.Location = New System.Drawing.Point(203, 81)
        Me.lblSMTPHost.Name = "lblSMTPHost"
        Me.lblSMTPHost.Size = New System.Drawing.Size(51, 13)
        Me.lblSMTPHost.TabIndex = 42
        Me.lblSMTPHost.Text = "SMTP Host"
        '
        'lblSMTPUserName
        '
        Me.lblSMTPUserName.Location = New System.Drawing.Point(203, 133)
        Me.lblSMTPUserName.Name = "lblSMTPUserName"
        Me.lblSMTPUserName.Size = New System.Drawing.Size(78, 13)
        Me.lblSMTPUserName.TabIndex = 44
        Me.lblSMTPUserName.Text = "SMTP UserName"
        '
        'lblSMTPPassword
        '
        Me.lblSMTPPassword.Location = New System.Drawing.Point(203, 159)
        Me.lblSMTPPassword.Name = "lblSMTPPassword"
        Me.lblSMTPPassword.Size = New System.Drawing.Size(46, 13)
        Me.lblSMTPPassword.TabIndex = 45
        Me.lblSMTPPassword.Text = "Password"
        '
        'txtDescr
        '
        Me.txtDescr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDescr.Location = New System.Drawing.Point(287, 29)
        Me.txtDescr.Name = "txtDescr"
        Me.txtDescr.Size = New System.Drawing.Size(310, 20)
        Me.txtDescr.TabIndex = 1
        '
        'txtSMTPFrom
        '
        Me.txtSMTPFrom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSMTPFrom.Location = New System.Drawing.Point(287, 55)
        Me.txtSMTPFrom.Name = "txtSMTPFrom"
        Me.txtSMTPFrom.Size = New System.Drawing.Size(310, 20)
        Me.txtSMTPFrom.TabIndex = 2
        '
        'txtSMTPHost
        '
        Me.txtSMTPHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSMTPHost.Location = New System.Drawing.Point(287, 81)
        Me.txtSMTPHost.Name = "txtSMTPHost"
        Me.txtSMTPHost.Size = New System.Drawing.Size(310, 20)
        Me.txtSMTPHost.TabIndex = 3
        '
        'lblSMTPPort
        '
        Me.lblSMTPPort.Location = New System.Drawing.Point(203, 107)
        Me.lblSMTPPort.Name = "lblSMTPPort"
        Me.lblSMTPPort.Size = New System.Drawing.Size(49, 13)
        Me.lblSMTPPort.TabIndex = 43
        Me.lblSMTPPort.Text = "SMTP Port"
        '
        'txtSMTPUserName
        '
        Me.txtSMTPUserName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSMTPUserName.Location = New System.Drawing.Point(287, 133)
        Me.txtSMTPUserName.Name = "txtSMTPUserName"
        Me.txtSMTPUserName.Size = New System.Drawing.Size(310, 20)
        Me.txtSMTPUserName.TabIndex = 5
        '
        'txtSMTPPassword
        '
        Me.txtSMTPPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSMTPPassword.Location = New System.Drawing.Point(287, 159)
        Me.txtSMTPPassword.Name = "txtSMTPPassword"
        Me.txtSMTPPassword.Size = New System.Drawing.Size(310, 20)
        Me.txtSMTPPassword.TabIndex = 6
        '
        'txtId
        '
        Me.txtId.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtId.Location = New System.Drawing.Point(287, 3)
        Me.txtId.Name = "txtId"
        Me.txtId.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtId.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.txtId.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
        Me.txtId.Properties.ReadOnly = True
        Me.txtId.Size = New System.Drawing.Size(68, 20)
        Me.txtId.TabIndex = 0
        '
        'txtSMTPPort
        '
        Me.txtSMTPPort.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtSMTPPort.Location = New System.Drawing.Point(287, 107)
        Me.txtSMTPPort.Name = "txtSMTPPort"
        Me.txtSMTPPort.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtSMTPPort.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.txtSMTPPort.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
        Me.txtSMTPPort.Size = New System.Drawing.Size(68, 20)
        Me.txtSMTPPort.TabIndex = 4
        '
        'txtIsDefault
        '
        Me.txtIsDefault.EditValue = Nothing
        Me.txtIsDefault.Location = New System.Drawing.Point(287, 185)
        Me.txtIsDefault.Name = "txtIsDefault"
        Me.txtIsDefault.Properties.Caption = "Conta pré definida"
        Me.txtIsDefault.Size = New System.Drawing.Size(176, 19)
        Me.txtIsDefault.TabIndex = 53
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
        Me.btnDelete.Location = New System.Drawing.Point(107, 387)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(102, 42)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.Text = "Apagar"
        '
        'btnTest
        '
        Me.btnTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnTest.Image = CType(resources.GetObject("btnTest.Image"), System.Drawing.Image)
        Me.btnTest.Location = New System.Drawing.Point(312, 387)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(102, 42)
        Me.btnTest.TabIndex = 0
        Me.btnTest.Text = "Testar"
        '
        'AccountsForm
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 441)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AccountsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Gestão de contas de envio de notificações"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.grdAttachments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdAttachmentsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemRichTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescr.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSMTPFrom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSMTPHost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSMTPUserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSMTPPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtId.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSMTPPort.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIsDefault.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents grdAttachments As DevExpress.XtraGrid.GridControl
    Friend WithEvents grdAttachmentsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDescr As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemRichTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemRichTextEdit
    Friend WithEvents lblId As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDescr As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSMTPFom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSMTPHost As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSMTPUserName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSMTPPassword As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtDescr As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtSMTPFrom As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtSMTPHost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblSMTPPort As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtSMTPUserName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtSMTPPassword As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtId As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txtSMTPPort As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txtIsDefault As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents btnTest As DevExpress.XtraEditors.SimpleButton
End Class
