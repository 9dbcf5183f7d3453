<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdicionarColunaSQLForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdicionarColunaSQLForm))
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.editNomeColuna = New DevExpress.XtraEditors.TextEdit()
        Me.OkCancelOperation1 = New OkCancelOperation()
        Me.grdCampos = New MyDXGrid()
        Me.grdCamposView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.editSqlQuery = New DevExpress.XtraEditors.MemoEdit()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup3 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.editRecarregarAutomaticamente = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.editNomeColuna.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdCampos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdCamposView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.editSqlQuery.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.editRecarregarAutomaticamente.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.editRecarregarAutomaticamente)
        Me.LayoutControl1.Controls.Add(Me.editNomeColuna)
        Me.LayoutControl1.Controls.Add(Me.OkCancelOperation1)
        Me.LayoutControl1.Controls.Add(Me.grdCampos)
        Me.LayoutControl1.Controls.Add(Me.editSqlQuery)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(807, 505)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'editNomeColuna
        '
        Me.editNomeColuna.Location = New System.Drawing.Point(24, 45)
        Me.editNomeColuna.Name = "editNomeColuna"
        Me.editNomeColuna.Properties.AdvancedModeOptions.Label = "Nome da coluna"
        Me.editNomeColuna.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.editNomeColuna.Size = New System.Drawing.Size(562, 34)
        Me.editNomeColuna.StyleController = Me.LayoutControl1
        Me.editNomeColuna.TabIndex = 7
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
        Me.OkCancelOperation1.Location = New System.Drawing.Point(12, 460)
        Me.OkCancelOperation1.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Edit
        Me.OkCancelOperation1.Name = "OkCancelOperation1"
        Me.OkCancelOperation1.SaveAndNewIcon = CType(resources.GetObject("OkCancelOperation1.SaveAndNewIcon"), System.Drawing.Image)
        Me.OkCancelOperation1.SaveAndNewText = "Guardar e Novo"
        Me.OkCancelOperation1.SaveIcon = CType(resources.GetObject("OkCancelOperation1.SaveIcon"), System.Drawing.Image)
        Me.OkCancelOperation1.SaveText = "OK"
        Me.OkCancelOperation1.Size = New System.Drawing.Size(783, 33)
        Me.OkCancelOperation1.TabIndex = 6
        '
        'grdCampos
        '
        Me.grdCampos.AllowDelete = False
        Me.grdCampos.AllowFilter = False
        Me.grdCampos.AllowGroup = False
        Me.grdCampos.AllowNew = False
        Me.grdCampos.AllowSummaries = False
        Me.grdCampos.AllowUpdate = False
        Me.grdCampos.EnableAppearanceHotTrackedRow = True
        Me.grdCampos.EntradaId = ""
        Me.grdCampos.HasAdvancedFilters = True
        Me.grdCampos.HasColumnsAutoWidth = False
        Me.grdCampos.HasContextMenu = False
        Me.grdCampos.HasRowFilter = False
        Me.grdCampos.Location = New System.Drawing.Point(24, 128)
        Me.grdCampos.MainView = Me.grdCamposView
        Me.grdCampos.Name = "grdCampos"
        Me.grdCampos.ShowConditionalFormattingItem = True
        Me.grdCampos.ShowFindPanel = True
        Me.grdCampos.ShowGroupSummaryEditorItem = True
        Me.grdCampos.ShowIndicator = False
        Me.grdCampos.ShowScrollbarAnnotations = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdCampos.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdCampos.Size = New System.Drawing.Size(181, 316)
        Me.grdCampos.StConnection = ""
        Me.grdCampos.TabIndex = 5
        Me.grdCampos.TipoExportacaoExcel = False
        Me.grdCampos.UtilizadorId = 0
        Me.grdCampos.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdCamposView})
        '
        'grdCamposView
        '
        Me.grdCamposView.GridControl = Me.grdCampos
        Me.grdCamposView.Name = "grdCamposView"
        Me.grdCamposView.OptionsFind.AlwaysVisible = True
        Me.grdCamposView.OptionsFind.Behavior = DevExpress.XtraEditors.FindPanelBehavior.Search
        Me.grdCamposView.OptionsFind.FindPanelLocation = DevExpress.XtraGrid.Views.Grid.GridFindPanelLocation.Panel
        Me.grdCamposView.OptionsMenu.ShowConditionalFormattingItem = True
        Me.grdCamposView.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.grdCamposView.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdCamposView.OptionsScrollAnnotations.ShowErrors = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdCamposView.OptionsScrollAnnotations.ShowFocusedRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdCamposView.OptionsScrollAnnotations.ShowSelectedRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdCamposView.OptionsView.ShowIndicator = False
        Me.grdCamposView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        '
        'editSqlQuery
        '
        Me.editSqlQuery.Location = New System.Drawing.Point(233, 128)
        Me.editSqlQuery.Name = "editSqlQuery"
        Me.editSqlQuery.Properties.AdvancedModeOptions.Label = "Query SQL"
        Me.editSqlQuery.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.editSqlQuery.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.editSqlQuery.Size = New System.Drawing.Size(550, 316)
        Me.editSqlQuery.StyleController = Me.LayoutControl1
        Me.editSqlQuery.TabIndex = 4
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem3, Me.LayoutControlGroup1, Me.LayoutControlGroup2, Me.LayoutControlGroup3})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(807, 505)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.OkCancelOperation1
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 448)
        Me.LayoutControlItem3.MaxSize = New System.Drawing.Size(0, 37)
        Me.LayoutControlItem3.MinSize = New System.Drawing.Size(212, 37)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(787, 37)
        Me.LayoutControlItem3.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem2})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 83)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(209, 365)
        Me.LayoutControlGroup1.Text = "Campos"
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.grdCampos
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(185, 320)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(209, 83)
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(578, 365)
        Me.LayoutControlGroup2.Text = "Query"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.editSqlQuery
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(554, 320)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlGroup3
        '
        Me.LayoutControlGroup3.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem4, Me.LayoutControlItem5})
        Me.LayoutControlGroup3.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup3.Name = "LayoutControlGroup3"
        Me.LayoutControlGroup3.Size = New System.Drawing.Size(787, 83)
        Me.LayoutControlGroup3.Text = "Geral"
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.editNomeColuna
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(566, 38)
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = False
        '
        'editRecarregarAutomaticamente
        '
        Me.editRecarregarAutomaticamente.Location = New System.Drawing.Point(590, 61)
        Me.editRecarregarAutomaticamente.Name = "editRecarregarAutomaticamente"
        Me.editRecarregarAutomaticamente.Properties.OffText = "Recarregar automaticamente"
        Me.editRecarregarAutomaticamente.Properties.OnText = "Recarregar automaticamente"
        Me.editRecarregarAutomaticamente.Size = New System.Drawing.Size(193, 18)
        Me.editRecarregarAutomaticamente.StyleController = Me.LayoutControl1
        Me.editRecarregarAutomaticamente.TabIndex = 8
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.ContentVertAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.LayoutControlItem5.Control = Me.editRecarregarAutomaticamente
        Me.LayoutControlItem5.Location = New System.Drawing.Point(566, 0)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(197, 38)
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem5.TextVisible = False
        '
        'AdicionarColunaSQLForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(807, 505)
        Me.Controls.Add(Me.LayoutControl1)
        Me.IconOptions.ShowIcon = False
        Me.Name = "AdicionarColunaSQLForm"
        Me.Text = "Configurar nova coluna SQL"
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.editNomeColuna.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdCampos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdCamposView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.editSqlQuery.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.editRecarregarAutomaticamente.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents editSqlQuery As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents grdCampos As MyDXGrid
    Friend WithEvents grdCamposView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents OkCancelOperation1 As OkCancelOperation
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents editNomeColuna As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlGroup3 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents editRecarregarAutomaticamente As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
End Class
