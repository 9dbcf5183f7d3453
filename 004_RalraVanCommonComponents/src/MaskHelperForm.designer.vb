Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.Mask

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaskHelperForm
    Inherits RalraVan.CommonComponents.APopUpForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaskHelperForm))
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.OkCancelOperation1 = New RalraVan.CommonComponents.OkCancelOperation()
        Me.listMasks = New DevExpress.XtraEditors.ListBoxControl()
        Me.editEditMask = New DevExpress.XtraEditors.TextEdit()
        Me.editTest = New DevExpress.XtraEditors.TextEdit()
        Me.maskTypeCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.labelMaskTypeDescription = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.labelMaskDescription = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem2 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem12 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.listMasks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.editEditMask.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.editTest.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.maskTypeCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.labelMaskTypeDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.labelMaskDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.LabelControl1)
        Me.LayoutControl1.Controls.Add(Me.OkCancelOperation1)
        Me.LayoutControl1.Controls.Add(Me.listMasks)
        Me.LayoutControl1.Controls.Add(Me.editEditMask)
        Me.LayoutControl1.Controls.Add(Me.editTest)
        Me.LayoutControl1.Controls.Add(Me.maskTypeCombobox)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(712, 206, 650, 400)
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(553, 468)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'OkCancelOperation1
        '
        Me.OkCancelOperation1.BackColor = System.Drawing.Color.Transparent
        Me.OkCancelOperation1.CancelIcon = CType(resources.GetObject("OkCancelOperation1.CancelIcon"), System.Drawing.Image)
        Me.OkCancelOperation1.CancelText = "Cancelar"
        Me.OkCancelOperation1.ConfirmOnCancel = True
        Me.OkCancelOperation1.HasCalcelButton = True
        Me.OkCancelOperation1.HasSaveAndNew = False
        Me.OkCancelOperation1.HasSaveButton = True
        Me.OkCancelOperation1.Location = New System.Drawing.Point(12, 401)
        Me.OkCancelOperation1.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Edit
        Me.OkCancelOperation1.Name = "OkCancelOperation1"
        Me.OkCancelOperation1.SaveAndNewIcon = CType(resources.GetObject("OkCancelOperation1.SaveAndNewIcon"), System.Drawing.Image)
        Me.OkCancelOperation1.SaveAndNewText = "Guardar e Novo"
        Me.OkCancelOperation1.SaveIcon = CType(resources.GetObject("OkCancelOperation1.SaveIcon"), System.Drawing.Image)
        Me.OkCancelOperation1.SaveText = "OK"
        Me.OkCancelOperation1.Size = New System.Drawing.Size(529, 55)
        Me.OkCancelOperation1.TabIndex = 7
        '
        'listMasks
        '
        Me.listMasks.Location = New System.Drawing.Point(12, 125)
        Me.listMasks.Name = "listMasks"
        Me.listMasks.Size = New System.Drawing.Size(262, 215)
        Me.listMasks.StyleController = Me.LayoutControl1
        Me.listMasks.TabIndex = 5
        '
        'editEditMask
        '
        Me.editEditMask.Location = New System.Drawing.Point(12, 85)
        Me.editEditMask.Name = "editEditMask"
        Me.editEditMask.Size = New System.Drawing.Size(529, 20)
        Me.editEditMask.StyleController = Me.LayoutControl1
        Me.editEditMask.TabIndex = 6
        '
        'editTest
        '
        Me.editTest.Location = New System.Drawing.Point(12, 360)
        Me.editTest.Name = "editTest"
        Me.editTest.Size = New System.Drawing.Size(529, 20)
        Me.editTest.StyleController = Me.LayoutControl1
        Me.editTest.TabIndex = 8
        '
        'maskTypeCombobox
        '
        Me.maskTypeCombobox.Location = New System.Drawing.Point(12, 28)
        Me.maskTypeCombobox.Name = "maskTypeCombobox"
        Me.maskTypeCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.maskTypeCombobox.Size = New System.Drawing.Size(529, 20)
        Me.maskTypeCombobox.StyleController = Me.LayoutControl1
        Me.maskTypeCombobox.TabIndex = 9
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.EmptySpaceItem1, Me.labelMaskTypeDescription, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.labelMaskDescription, Me.LayoutControlItem4, Me.EmptySpaceItem2, Me.LayoutControlItem5, Me.LayoutControlItem12, Me.LayoutControlItem1})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(553, 468)
        Me.Root.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(266, 192)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(267, 140)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'labelMaskTypeDescription
        '
        Me.labelMaskTypeDescription.AllowHotTrack = False
        Me.labelMaskTypeDescription.ContentHorzAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.labelMaskTypeDescription.Location = New System.Drawing.Point(0, 40)
        Me.labelMaskTypeDescription.Name = "labelMaskTypeDescription"
        Me.labelMaskTypeDescription.Size = New System.Drawing.Size(533, 17)
        Me.labelMaskTypeDescription.Text = "-"
        Me.labelMaskTypeDescription.TextSize = New System.Drawing.Size(132, 13)
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.listMasks
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 97)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(266, 235)
        Me.LayoutControlItem2.Text = "Máscaras predefinidas"
        Me.LayoutControlItem2.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(132, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.editEditMask
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 57)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(533, 40)
        Me.LayoutControlItem3.Text = "Máscara"
        Me.LayoutControlItem3.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(132, 13)
        '
        'labelMaskDescription
        '
        Me.labelMaskDescription.AllowHotTrack = False
        Me.labelMaskDescription.Location = New System.Drawing.Point(266, 175)
        Me.labelMaskDescription.Name = "labelMaskDescription"
        Me.labelMaskDescription.OptionsPrint.AppearanceItem.Options.UseTextOptions = True
        Me.labelMaskDescription.OptionsPrint.AppearanceItem.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.labelMaskDescription.Size = New System.Drawing.Size(267, 17)
        Me.labelMaskDescription.Text = "-"
        Me.labelMaskDescription.TextSize = New System.Drawing.Size(132, 13)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.OkCancelOperation1
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 389)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(533, 59)
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = False
        '
        'EmptySpaceItem2
        '
        Me.EmptySpaceItem2.AllowHotTrack = False
        Me.EmptySpaceItem2.Location = New System.Drawing.Point(266, 97)
        Me.EmptySpaceItem2.Name = "EmptySpaceItem2"
        Me.EmptySpaceItem2.Size = New System.Drawing.Size(267, 78)
        Me.EmptySpaceItem2.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.editTest
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 332)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(533, 40)
        Me.LayoutControlItem5.Text = "Teste aplicação da máscara"
        Me.LayoutControlItem5.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(132, 13)
        '
        'LayoutControlItem12
        '
        Me.LayoutControlItem12.Control = Me.maskTypeCombobox
        Me.LayoutControlItem12.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem12.Name = "LayoutControlItem12"
        Me.LayoutControlItem12.Size = New System.Drawing.Size(533, 40)
        Me.LayoutControlItem12.Text = "Tipo de máscara"
        Me.LayoutControlItem12.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem12.TextSize = New System.Drawing.Size(132, 13)
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 384)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl1.StyleController = Me.LayoutControl1
        Me.LabelControl1.TabIndex = 10
        Me.LabelControl1.Text = "LabelControl1"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.LabelControl1
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 372)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(533, 17)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'MaskHelperForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(553, 468)
        Me.Controls.Add(Me.LayoutControl1)
        Me.IconOptions.ShowIcon = False
        Me.MaximumSize = New System.Drawing.Size(555, 500)
        Me.Name = "MaskHelperForm"
        Me.Text = "Ajuda Máscara"
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.listMasks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.editEditMask.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.editTest.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.maskTypeCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.labelMaskTypeDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.labelMaskDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents listMasks As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents labelMaskTypeDescription As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents OkCancelOperation1 As RalraVan.CommonComponents.OkCancelOperation
    Friend WithEvents editEditMask As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents labelMaskDescription As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem2 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents editTest As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents maskTypeCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LayoutControlItem12 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
End Class
