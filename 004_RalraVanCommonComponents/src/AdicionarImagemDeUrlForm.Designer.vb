<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdicionarImagemDeUrlForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdicionarImagemDeUrlForm))
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.editHiperligacao = New DevExpress.XtraEditors.TextEdit()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.PictureEdit1 = New DevExpress.XtraEditors.PictureEdit()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.OkCancelOperation1 = New RalraVan.CommonComponents.OkCancelOperation()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.editHiperligacao.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.OkCancelOperation1)
        Me.LayoutControl1.Controls.Add(Me.PictureEdit1)
        Me.LayoutControl1.Controls.Add(Me.editHiperligacao)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(498, 368)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'editHiperligacao
        '
        Me.editHiperligacao.Location = New System.Drawing.Point(12, 12)
        Me.editHiperligacao.Name = "editHiperligacao"
        Me.editHiperligacao.Properties.AdvancedModeOptions.Label = "Hiperligação"
        Me.editHiperligacao.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.editHiperligacao.Size = New System.Drawing.Size(474, 34)
        Me.editHiperligacao.StyleController = Me.LayoutControl1
        Me.editHiperligacao.TabIndex = 4
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(498, 368)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.editHiperligacao
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(478, 38)
        Me.LayoutControlItem1.Text = "Hiperligação"
        Me.LayoutControlItem1.TextVisible = False
        '
        'PictureEdit1
        '
        Me.PictureEdit1.Location = New System.Drawing.Point(12, 50)
        Me.PictureEdit1.Name = "PictureEdit1"
        Me.PictureEdit1.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.PictureEdit1.Size = New System.Drawing.Size(474, 275)
        Me.PictureEdit1.StyleController = Me.LayoutControl1
        Me.PictureEdit1.TabIndex = 5
        Me.PictureEdit1.ReadOnly = True
        Me.PictureEdit1.Properties.ShowMenu = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.PictureEdit1
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 38)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(478, 279)
        Me.LayoutControlItem2.Text = "Imagem"
        Me.LayoutControlItem2.TextVisible = False
        '
        'OkCancelOperation1
        '
        Me.OkCancelOperation1.BackColor = System.Drawing.Color.Transparent
        Me.OkCancelOperation1.CancelIcon = CType(resources.GetObject("OkCancelOperation1.CancelIcon"), System.Drawing.Image)
        Me.OkCancelOperation1.CancelText = "Cancelar"
        Me.OkCancelOperation1.ConfirmOnCancel = False
        Me.OkCancelOperation1.HasCalcelButton = True
        Me.OkCancelOperation1.HasSaveAndNew = False
        Me.OkCancelOperation1.HasSaveButton = True
        Me.OkCancelOperation1.Location = New System.Drawing.Point(12, 329)
        Me.OkCancelOperation1.MaximumSize = New System.Drawing.Size(0, 27)
        Me.OkCancelOperation1.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Edit
        Me.OkCancelOperation1.Name = "OkCancelOperation1"
        Me.OkCancelOperation1.SaveAndNewIcon = CType(resources.GetObject("OkCancelOperation1.SaveAndNewIcon"), System.Drawing.Image)
        Me.OkCancelOperation1.SaveAndNewText = "Guardar e Novo"
        Me.OkCancelOperation1.SaveIcon = CType(resources.GetObject("OkCancelOperation1.SaveIcon"), System.Drawing.Image)
        Me.OkCancelOperation1.SaveText = "OK"
        Me.OkCancelOperation1.Size = New System.Drawing.Size(474, 27)
        Me.OkCancelOperation1.TabIndex = 6
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.OkCancelOperation1
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 317)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(478, 31)
        Me.LayoutControlItem3.TextVisible = False
        '
        'AdicionarImagemDeUrlForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 368)
        Me.Controls.Add(Me.LayoutControl1)
        Me.IconOptions.ShowIcon = False
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 400)
        Me.Name = "AdicionarImagemDeUrlForm"
        Me.Text = "Adicionar Imagem"
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.editHiperligacao.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents editHiperligacao As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents PictureEdit1 As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents OkCancelOperation1 As RalraVan.CommonComponents.OkCancelOperation
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
End Class
