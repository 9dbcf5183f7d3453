<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Dictionary
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dictionary))
        Me.grdDictionaries = New RalraVan.CommonComponents.MyDXGrid()
        Me.grdDictionariesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.cmbUsers = New DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit()
        Me.cmbUnit = New DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit()
        Me.RepositoryItemSearchLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.txtOkCancelOperation = New RalraVan.CommonComponents.OkCancelOperation()
        Me.LabelLinguaPredefinida = New DevExpress.XtraEditors.LabelControl()
        Me.comboLinguas = New RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit()
        Me.txtGroupView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.txtSugereUtilizadorAtual = New DevExpress.XtraEditors.CheckEdit()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.grdDictionaries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdDictionariesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbUnit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboLinguas.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.txtSugereUtilizadorAtual.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdDictionaries
        '
        Me.grdDictionaries.AllowDelete = False
        Me.grdDictionaries.AllowFilter = False
        Me.grdDictionaries.AllowGroup = False
        Me.grdDictionaries.AllowNew = False
        Me.grdDictionaries.AllowSummaries = False
        Me.grdDictionaries.AllowUpdate = False
        resources.ApplyResources(Me.grdDictionaries, "grdDictionaries")
        Me.grdDictionaries.EnableAppearanceHotTrackedRow = True
        Me.grdDictionaries.EntradaId = ""
        Me.grdDictionaries.HasAdvancedFilters = True
        Me.grdDictionaries.HasColumnsAutoWidth = False
        Me.grdDictionaries.HasContextMenu = False
        Me.grdDictionaries.HasRowFilter = False
        Me.grdDictionaries.MainView = Me.grdDictionariesView
        Me.grdDictionaries.Name = "grdDictionaries"
        Me.grdDictionaries.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.cmbUsers, Me.cmbUnit})
        Me.grdDictionaries.ShowConditionalFormattingItem = True
        Me.grdDictionaries.ShowFindPanel = True
        Me.grdDictionaries.ShowGroupSummaryEditorItem = True
        Me.grdDictionaries.ShowIndicator = False
        Me.grdDictionaries.ShowScrollbarAnnotations = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdDictionaries.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdDictionaries.StConnection = ""
        Me.grdDictionaries.TipoExportacaoExcel = False
        Me.grdDictionaries.UtilizadorId = 0
        Me.grdDictionaries.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdDictionariesView})
        '
        'grdDictionariesView
        '
        Me.grdDictionariesView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus
        Me.grdDictionariesView.GridControl = Me.grdDictionaries
        Me.grdDictionariesView.Name = "grdDictionariesView"
        Me.grdDictionariesView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdDictionariesView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdDictionariesView.OptionsFind.AlwaysVisible = True
        Me.grdDictionariesView.OptionsFind.Behavior = DevExpress.XtraEditors.FindPanelBehavior.Search
        Me.grdDictionariesView.OptionsFind.FindPanelLocation = DevExpress.XtraGrid.Views.Grid.GridFindPanelLocation.Panel
        Me.grdDictionariesView.OptionsMenu.ShowConditionalFormattingItem = True
        Me.grdDictionariesView.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.grdDictionariesView.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdDictionariesView.OptionsScrollAnnotations.ShowErrors = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdDictionariesView.OptionsScrollAnnotations.ShowFocusedRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdDictionariesView.OptionsScrollAnnotations.ShowSelectedRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdDictionariesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.grdDictionariesView.OptionsSelection.MultiSelect = True
        Me.grdDictionariesView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.grdDictionariesView.OptionsView.RowAutoHeight = True
        Me.grdDictionariesView.OptionsView.ShowAutoFilterRow = True
        Me.grdDictionariesView.OptionsView.ShowGroupPanel = False
        Me.grdDictionariesView.OptionsView.ShowIndicator = False
        Me.grdDictionariesView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdDictionariesView.RowHeight = 24
        '
        'cmbUsers
        '
        resources.ApplyResources(Me.cmbUsers, "cmbUsers")
        Me.cmbUsers.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("cmbUsers.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.cmbUsers.Name = "cmbUsers"
        '
        'cmbUnit
        '
        resources.ApplyResources(Me.cmbUnit, "cmbUnit")
        Me.cmbUnit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("cmbUnit.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.cmbUnit.Name = "cmbUnit"
        Me.cmbUnit.PopupView = Me.RepositoryItemSearchLookUpEdit1View
        '
        'RepositoryItemSearchLookUpEdit1View
        '
        Me.RepositoryItemSearchLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.RepositoryItemSearchLookUpEdit1View.Name = "RepositoryItemSearchLookUpEdit1View"
        Me.RepositoryItemSearchLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.RepositoryItemSearchLookUpEdit1View.OptionsView.ShowGroupPanel = False
        '
        'txtOkCancelOperation
        '
        Me.txtOkCancelOperation.BackColor = System.Drawing.Color.Transparent
        Me.txtOkCancelOperation.CancelIcon = CType(resources.GetObject("txtOkCancelOperation.CancelIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.CancelText = "Cancelar"
        Me.txtOkCancelOperation.ConfirmOnCancel = False
        Me.txtOkCancelOperation.HasCalcelButton = True
        Me.txtOkCancelOperation.HasSaveAndNew = False
        Me.txtOkCancelOperation.HasSaveButton = True
        resources.ApplyResources(Me.txtOkCancelOperation, "txtOkCancelOperation")
        Me.txtOkCancelOperation.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Normal
        Me.txtOkCancelOperation.Name = "txtOkCancelOperation"
        Me.txtOkCancelOperation.SaveAndNewIcon = CType(resources.GetObject("txtOkCancelOperation.SaveAndNewIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveAndNewText = "Guardar e Novo"
        Me.txtOkCancelOperation.SaveIcon = CType(resources.GetObject("txtOkCancelOperation.SaveIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveText = "Gravar"
        '
        'LabelLinguaPredefinida
        '
        resources.ApplyResources(Me.LabelLinguaPredefinida, "LabelLinguaPredefinida")
        Me.LabelLinguaPredefinida.Name = "LabelLinguaPredefinida"
        '
        'comboLinguas
        '
        Me.comboLinguas.Atributo = Nothing
        Me.comboLinguas.BError = Nothing
        Me.comboLinguas.CampoObrigatorio = False
        Me.comboLinguas.EmConsulta = False
        Me.comboLinguas.EmPesquisa = False
        Me.comboLinguas.Entidade = Nothing
        Me.comboLinguas.EntradaId = ""
        Me.comboLinguas.HasReloadOption = False
        resources.ApplyResources(Me.comboLinguas, "comboLinguas")
        Me.comboLinguas.ModuleInput = ""
        Me.comboLinguas.ModuleLinkAction = Lanletia.GalveTor.Shared.Libraries.BUtils.enCorrelationLinkOptions.Nenhum
        Me.comboLinguas.ModuleModuloID = 0
        Me.comboLinguas.ModuleName = Nothing
        Me.comboLinguas.Name = "comboLinguas"
        Me.comboLinguas.Pesquisa = False
        Me.comboLinguas.Properties.AdvancedModeOptions.Label = resources.GetString("comboLinguas.Properties.AdvancedModeOptions.Label")
        Me.comboLinguas.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("comboLinguas.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.comboLinguas.Properties.PopupView = Me.txtGroupView
        Me.comboLinguas.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.comboLinguas.State = True
        Me.comboLinguas.StConnection = ""
        Me.comboLinguas.StyleController = Me.LayoutControl1
        Me.comboLinguas.TipoCampo = TpCampos.Texto
        Me.comboLinguas.UtilizadorId = 0
        Me.comboLinguas.ValorDefeito = Nothing
        Me.comboLinguas.Value = Nothing
        '
        'txtGroupView
        '
        Me.txtGroupView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.txtGroupView.Name = "txtGroupView"
        Me.txtGroupView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.txtGroupView.OptionsView.ShowGroupPanel = False
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.txtSugereUtilizadorAtual)
        Me.LayoutControl1.Controls.Add(Me.comboLinguas)
        Me.LayoutControl1.Controls.Add(Me.grdDictionaries)
        Me.LayoutControl1.Controls.Add(Me.txtOkCancelOperation)
        resources.ApplyResources(Me.LayoutControl1, "LayoutControl1")
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        '
        'txtSugereUtilizadorAtual
        '
        resources.ApplyResources(Me.txtSugereUtilizadorAtual, "txtSugereUtilizadorAtual")
        Me.txtSugereUtilizadorAtual.Name = "txtSugereUtilizadorAtual"
        Me.txtSugereUtilizadorAtual.Properties.Caption = resources.GetString("txtSugereUtilizadorAtual.Properties.Caption")
        Me.txtSugereUtilizadorAtual.StyleController = Me.LayoutControl1
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4})
        Me.Root.Name = "Root"
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(855, 508)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.ContentHorzAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem1.ContentVertAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.LayoutControlItem1.Control = Me.txtOkCancelOperation
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 477)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(855, 31)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.grdDictionaries
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 38)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(855, 439)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.comboLinguas
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(675, 38)
        resources.ApplyResources(Me.LayoutControlItem3, "LayoutControlItem3")
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LayoutControlItem4.Control = Me.txtSugereUtilizadorAtual
        Me.LayoutControlItem4.Location = New System.Drawing.Point(675, 0)
        Me.LayoutControlItem4.MaxSize = New System.Drawing.Size(180, 24)
        Me.LayoutControlItem4.MinSize = New System.Drawing.Size(180, 24)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(180, 38)
        Me.LayoutControlItem4.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem4.TextVisible = False
        '
        'Dictionary
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LayoutControl1)
        Me.Controls.Add(Me.LabelLinguaPredefinida)
        Me.Name = "Dictionary"
        CType(Me.grdDictionaries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdDictionariesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbUnit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboLinguas.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.txtSugereUtilizadorAtual.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grdDictionaries As MyDXGrid
    Friend WithEvents grdDictionariesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents cmbUsers As DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit
    Friend WithEvents cmbUnit As DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit
    Friend WithEvents RepositoryItemSearchLookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents txtOkCancelOperation As OkCancelOperation
    Friend WithEvents LabelLinguaPredefinida As DevExpress.XtraEditors.LabelControl
    Friend WithEvents comboLinguas As RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit
    Friend WithEvents txtGroupView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents txtSugereUtilizadorAtual As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
End Class
