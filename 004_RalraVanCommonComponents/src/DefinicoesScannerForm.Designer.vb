<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefinicoesScannerForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DefinicoesScannerForm))
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.editZoom = New DevExpress.XtraEditors.SpinEdit()
        Me.txtOkCancel = New RalraVan.CommonComponents.OkCancelOperation()
        Me.cmbCor = New RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit()
        Me.MySearchlookUpEdit2View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.cmbDPI = New RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit()
        Me.MySearchlookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.editZoom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbCor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MySearchlookUpEdit2View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbDPI.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MySearchlookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.editZoom)
        Me.LayoutControl1.Controls.Add(Me.txtOkCancel)
        Me.LayoutControl1.Controls.Add(Me.cmbCor)
        Me.LayoutControl1.Controls.Add(Me.cmbDPI)
        resources.ApplyResources(Me.LayoutControl1, "LayoutControl1")
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        '
        'editZoom
        '
        resources.ApplyResources(Me.editZoom, "editZoom")
        Me.editZoom.Name = "editZoom"
        Me.editZoom.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("editZoom.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.editZoom.Properties.Increment = New Decimal(New Integer() {20, 0, 0, 0})
        Me.editZoom.Properties.MaskSettings.Set("mask", "d")
        Me.editZoom.Properties.MaskSettings.Set("autoHideDecimalSeparator", False)
        Me.editZoom.Properties.MaskSettings.Set("hideInsignificantZeros", False)
        Me.editZoom.Properties.MaxValue = New Decimal(New Integer() {300, 0, 0, 0})
        Me.editZoom.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.editZoom.StyleController = Me.LayoutControl1
        '
        'txtOkCancel
        '
        Me.txtOkCancel.BackColor = System.Drawing.Color.Transparent
        Me.txtOkCancel.CancelIcon = CType(resources.GetObject("txtOkCancel.CancelIcon"), System.Drawing.Image)
        Me.txtOkCancel.CancelText = "Cancelar"
        Me.txtOkCancel.ConfirmOnCancel = True
        Me.txtOkCancel.HasCalcelButton = True
        Me.txtOkCancel.HasSaveAndNew = False
        Me.txtOkCancel.HasSaveButton = True
        resources.ApplyResources(Me.txtOkCancel, "txtOkCancel")
        Me.txtOkCancel.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Edit
        Me.txtOkCancel.Name = "txtOkCancel"
        Me.txtOkCancel.SaveAndNewIcon = CType(resources.GetObject("txtOkCancel.SaveAndNewIcon"), System.Drawing.Image)
        Me.txtOkCancel.SaveAndNewText = "Guardar e Novo"
        Me.txtOkCancel.SaveIcon = CType(resources.GetObject("txtOkCancel.SaveIcon"), System.Drawing.Image)
        Me.txtOkCancel.SaveText = "OK"
        '
        'cmbCor
        '
        Me.cmbCor.Atributo = Nothing
        Me.cmbCor.BError = Nothing
        Me.cmbCor.CampoObrigatorio = False
        Me.cmbCor.EmConsulta = False
        Me.cmbCor.EmPesquisa = False
        Me.cmbCor.Entidade = Nothing
        Me.cmbCor.EntradaId = ""
        Me.cmbCor.HasReloadOption = False
        resources.ApplyResources(Me.cmbCor, "cmbCor")
        Me.cmbCor.ModuleInput = ""
        Me.cmbCor.ModuleLinkAction = Lanletia.GalveTor.Shared.Libraries.BUtils.enCorrelationLinkOptions.Nenhum
        Me.cmbCor.ModuleModuloID = 0
        Me.cmbCor.ModuleName = Nothing
        Me.cmbCor.Name = "cmbCor"
        Me.cmbCor.Pesquisa = False
        Me.cmbCor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("cmbCor.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.cmbCor.Properties.PopupView = Me.MySearchlookUpEdit2View
        Me.cmbCor.State = True
        Me.cmbCor.StConnection = ""
        Me.cmbCor.StyleController = Me.LayoutControl1
        Me.cmbCor.TipoCampo = RalraVan.CommonComponents.TpCampos.Texto
        Me.cmbCor.UtilizadorId = 0
        Me.cmbCor.ValorDefeito = Nothing
        Me.cmbCor.Value = Nothing
        '
        'MySearchlookUpEdit2View
        '
        Me.MySearchlookUpEdit2View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.MySearchlookUpEdit2View.Name = "MySearchlookUpEdit2View"
        Me.MySearchlookUpEdit2View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.MySearchlookUpEdit2View.OptionsView.ShowGroupPanel = False
        '
        'cmbDPI
        '
        Me.cmbDPI.Atributo = Nothing
        Me.cmbDPI.BError = Nothing
        Me.cmbDPI.CampoObrigatorio = False
        Me.cmbDPI.EmConsulta = False
        Me.cmbDPI.EmPesquisa = False
        Me.cmbDPI.Entidade = Nothing
        Me.cmbDPI.EntradaId = ""
        Me.cmbDPI.HasReloadOption = False
        resources.ApplyResources(Me.cmbDPI, "cmbDPI")
        Me.cmbDPI.ModuleInput = ""
        Me.cmbDPI.ModuleLinkAction = Lanletia.GalveTor.Shared.Libraries.BUtils.enCorrelationLinkOptions.Nenhum
        Me.cmbDPI.ModuleModuloID = 0
        Me.cmbDPI.ModuleName = Nothing
        Me.cmbDPI.Name = "cmbDPI"
        Me.cmbDPI.Pesquisa = False
        Me.cmbDPI.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("cmbDPI.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.cmbDPI.Properties.PopupView = Me.MySearchlookUpEdit1View
        Me.cmbDPI.State = True
        Me.cmbDPI.StConnection = ""
        Me.cmbDPI.StyleController = Me.LayoutControl1
        Me.cmbDPI.TipoCampo = RalraVan.CommonComponents.TpCampos.Texto
        Me.cmbDPI.UtilizadorId = 0
        Me.cmbDPI.ValorDefeito = Nothing
        Me.cmbDPI.Value = Nothing
        '
        'MySearchlookUpEdit1View
        '
        Me.MySearchlookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.MySearchlookUpEdit1View.Name = "MySearchlookUpEdit1View"
        Me.MySearchlookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.MySearchlookUpEdit1View.OptionsView.ShowGroupPanel = False
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup1})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(356, 246)
        Me.Root.TextVisible = False
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem3, Me.LayoutControlItem2, Me.LayoutControlItem4})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(336, 226)
        resources.ApplyResources(Me.LayoutControlGroup1, "LayoutControlGroup1")
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.cmbDPI
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(312, 40)
        resources.ApplyResources(Me.LayoutControlItem1, "LayoutControlItem1")
        Me.LayoutControlItem1.TextLocation = DevExpress.Utils.Locations.Left
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(48, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.cmbCor
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 40)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(312, 40)
        resources.ApplyResources(Me.LayoutControlItem3, "LayoutControlItem3")
        Me.LayoutControlItem3.TextLocation = DevExpress.Utils.Locations.Left
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(48, 13)
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.txtOkCancel
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 120)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(312, 61)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.editZoom
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 80)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(312, 40)
        resources.ApplyResources(Me.LayoutControlItem4, "LayoutControlItem4")
        Me.LayoutControlItem4.TextLocation = DevExpress.Utils.Locations.Left
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(48, 13)
        '
        'DefinicoesScannerForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LayoutControl1)
        Me.IconOptions.ShowIcon = False
        Me.IconOptions.SvgImage = CType(resources.GetObject("DefinicoesScannerForm.IconOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Name = "DefinicoesScannerForm"
        Me.ShowInTaskbar = False
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.editZoom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbCor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MySearchlookUpEdit2View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbDPI.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MySearchlookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents txtOkCancel As OkCancelOperation
    Friend WithEvents cmbCor As RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit
    Friend WithEvents MySearchlookUpEdit2View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents cmbDPI As RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit
    Friend WithEvents MySearchlookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents editZoom As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
End Class
