<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExtensibilitySQL
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExtensibilitySQL))
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.txtConnStr = New RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.cmbValor = New RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit()
        Me.MySearchlookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.chkLimitaLista = New DevExpress.XtraEditors.ToggleSwitch()
        Me.txtSQL = New DevExpress.XtraEditors.MemoEdit()
        Me.grdResultados = New RalraVan.CommonComponents.MyDXGrid()
        Me.grdResultadosView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.cmbDescricao = New RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit()
        Me.MySearchlookUpEdit1View1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.btnTestar = New DevExpress.XtraEditors.SimpleButton()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.txtConnStr.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbValor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MySearchlookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkLimitaLista.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQL.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdResultados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdResultadosView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbDescricao.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MySearchlookUpEdit1View1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.txtConnStr)
        Me.LayoutControl1.Controls.Add(Me.cmbValor)
        Me.LayoutControl1.Controls.Add(Me.chkLimitaLista)
        Me.LayoutControl1.Controls.Add(Me.txtSQL)
        Me.LayoutControl1.Controls.Add(Me.grdResultados)
        Me.LayoutControl1.Controls.Add(Me.cmbDescricao)
        Me.LayoutControl1.Controls.Add(Me.btnTestar)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(886, 57, 650, 400)
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(800, 320)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'txtConnStr
        '
        Me.txtConnStr.Atributo = Nothing
        Me.txtConnStr.BError = Nothing
        Me.txtConnStr.CampoObrigatorio = False
        Me.txtConnStr.EmConsulta = False
        Me.txtConnStr.EmPesquisa = False
        Me.txtConnStr.Entidade = Nothing
        Me.txtConnStr.EntradaId = ""
        Me.txtConnStr.HasReloadOption = False
        Me.txtConnStr.Location = New System.Drawing.Point(12, 128)
        Me.txtConnStr.ModuleInput = ""
        Me.txtConnStr.ModuleLinkAction = Lanletia.GalveTor.Shared.Libraries.BUtils.enCorrelationLinkOptions.Novo
        Me.txtConnStr.ModuleModuloID = 0
        Me.txtConnStr.ModuleName = Nothing
        Me.txtConnStr.Name = "txtConnStr"
        Me.txtConnStr.Pesquisa = False
        Me.txtConnStr.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txtConnStr.Properties.PopupView = Me.GridView1
        Me.txtConnStr.Size = New System.Drawing.Size(398, 20)
        Me.txtConnStr.State = True
        Me.txtConnStr.StConnection = ""
        Me.txtConnStr.StyleController = Me.LayoutControl1
        Me.txtConnStr.TabIndex = 9
        Me.txtConnStr.TipoCampo = RalraVan.CommonComponents.TpCampos.Texto
        Me.txtConnStr.UtilizadorId = 0
        Me.txtConnStr.ValorDefeito = Nothing
        Me.txtConnStr.Value = Nothing
        '
        'GridView1
        '
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'cmbValor
        '
        Me.cmbValor.Atributo = Nothing
        Me.cmbValor.BError = Nothing
        Me.cmbValor.CampoObrigatorio = False
        Me.cmbValor.EmConsulta = False
        Me.cmbValor.EmPesquisa = False
        Me.cmbValor.Entidade = Nothing
        Me.cmbValor.EntradaId = ""
        Me.cmbValor.HasReloadOption = False
        Me.cmbValor.Location = New System.Drawing.Point(12, 88)
        Me.cmbValor.ModuleInput = ""
        Me.cmbValor.ModuleLinkAction = Lanletia.GalveTor.Shared.Libraries.BUtils.enCorrelationLinkOptions.Novo
        Me.cmbValor.ModuleModuloID = 0
        Me.cmbValor.ModuleName = Nothing
        Me.cmbValor.Name = "cmbValor"
        Me.cmbValor.Pesquisa = False
        Me.cmbValor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbValor.Properties.PopupView = Me.MySearchlookUpEdit1View
        Me.cmbValor.Size = New System.Drawing.Size(171, 20)
        Me.cmbValor.State = True
        Me.cmbValor.StConnection = ""
        Me.cmbValor.StyleController = Me.LayoutControl1
        Me.cmbValor.TabIndex = 7
        Me.cmbValor.TipoCampo = RalraVan.CommonComponents.TpCampos.Texto
        Me.cmbValor.UtilizadorId = 0
        Me.cmbValor.ValorDefeito = Nothing
        Me.cmbValor.Value = Nothing
        '
        'MySearchlookUpEdit1View
        '
        Me.MySearchlookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.MySearchlookUpEdit1View.Name = "MySearchlookUpEdit1View"
        Me.MySearchlookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.MySearchlookUpEdit1View.OptionsView.ShowGroupPanel = False
        '
        'chkLimitaLista
        '
        Me.chkLimitaLista.Location = New System.Drawing.Point(414, 89)
        Me.chkLimitaLista.Name = "chkLimitaLista"
        Me.chkLimitaLista.Properties.OffText = "Pode introduzir outros dados"
        Me.chkLimitaLista.Properties.OnText = "Só permite selecionar dados da lista"
        Me.chkLimitaLista.Properties.ShowText = False
        Me.chkLimitaLista.Size = New System.Drawing.Size(374, 18)
        Me.chkLimitaLista.StyleController = Me.LayoutControl1
        Me.chkLimitaLista.TabIndex = 6
        '
        'txtSQL
        '
        Me.txtSQL.Location = New System.Drawing.Point(12, 28)
        Me.txtSQL.Name = "txtSQL"
        Me.txtSQL.Size = New System.Drawing.Size(776, 40)
        Me.txtSQL.StyleController = Me.LayoutControl1
        Me.txtSQL.TabIndex = 5
        '
        'grdResultados
        '
        Me.grdResultados.AllowDelete = False
        Me.grdResultados.AllowFilter = False
        Me.grdResultados.AllowGroup = False
        Me.grdResultados.AllowNew = False
        Me.grdResultados.AllowSummaries = False
        Me.grdResultados.AllowUpdate = False
        Me.grdResultados.EnableAppearanceHotTrackedRow = True
        Me.grdResultados.EntradaId = ""
        Me.grdResultados.HasAdvancedFilters = True
        Me.grdResultados.HasColumnsAutoWidth = False
        Me.grdResultados.HasContextMenu = False
        Me.grdResultados.HasRowFilter = False
        Me.grdResultados.Location = New System.Drawing.Point(12, 168)
        Me.grdResultados.MainView = Me.grdResultadosView
        Me.grdResultados.Name = "grdResultados"
        Me.grdResultados.ShowConditionalFormattingItem = True
        Me.grdResultados.ShowFindPanel = False
        Me.grdResultados.ShowGroupSummaryEditorItem = True
        Me.grdResultados.ShowIndicator = False
        Me.grdResultados.ShowScrollbarAnnotations = DevExpress.Utils.DefaultBoolean.[Default]
        Me.grdResultados.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdResultados.Size = New System.Drawing.Size(776, 140)
        Me.grdResultados.StConnection = ""
        Me.grdResultados.TabIndex = 4
        Me.grdResultados.UtilizadorId = 0
        Me.grdResultados.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdResultadosView})
        '
        'grdResultadosView
        '
        Me.grdResultadosView.GridControl = Me.grdResultados
        Me.grdResultadosView.Name = "grdResultadosView"
        Me.grdResultadosView.OptionsFind.AllowFindPanel = False
        Me.grdResultadosView.OptionsFind.Behavior = DevExpress.XtraEditors.FindPanelBehavior.Search
        Me.grdResultadosView.OptionsFind.FindPanelLocation = DevExpress.XtraGrid.Views.Grid.GridFindPanelLocation.Panel
        Me.grdResultadosView.OptionsMenu.ShowConditionalFormattingItem = True
        Me.grdResultadosView.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.grdResultadosView.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdResultadosView.OptionsView.ShowGroupPanel = False
        Me.grdResultadosView.OptionsView.ShowIndicator = False
        Me.grdResultadosView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        '
        'cmbDescricao
        '
        Me.cmbDescricao.Atributo = Nothing
        Me.cmbDescricao.BError = Nothing
        Me.cmbDescricao.CampoObrigatorio = False
        Me.cmbDescricao.EmConsulta = False
        Me.cmbDescricao.EmPesquisa = False
        Me.cmbDescricao.Entidade = Nothing
        Me.cmbDescricao.EntradaId = ""
        Me.cmbDescricao.HasReloadOption = False
        Me.cmbDescricao.Location = New System.Drawing.Point(187, 88)
        Me.cmbDescricao.ModuleInput = ""
        Me.cmbDescricao.ModuleLinkAction = Lanletia.GalveTor.Shared.Libraries.BUtils.enCorrelationLinkOptions.Novo
        Me.cmbDescricao.ModuleModuloID = 0
        Me.cmbDescricao.ModuleName = Nothing
        Me.cmbDescricao.Name = "cmbDescricao"
        Me.cmbDescricao.Pesquisa = False
        Me.cmbDescricao.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbDescricao.Properties.PopupView = Me.MySearchlookUpEdit1View1
        Me.cmbDescricao.Size = New System.Drawing.Size(223, 20)
        Me.cmbDescricao.State = True
        Me.cmbDescricao.StConnection = ""
        Me.cmbDescricao.StyleController = Me.LayoutControl1
        Me.cmbDescricao.TabIndex = 7
        Me.cmbDescricao.TipoCampo = RalraVan.CommonComponents.TpCampos.Texto
        Me.cmbDescricao.UtilizadorId = 0
        Me.cmbDescricao.ValorDefeito = Nothing
        Me.cmbDescricao.Value = Nothing
        '
        'MySearchlookUpEdit1View1
        '
        Me.MySearchlookUpEdit1View1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.MySearchlookUpEdit1View1.Name = "MySearchlookUpEdit1View1"
        Me.MySearchlookUpEdit1View1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.MySearchlookUpEdit1View1.OptionsView.ShowGroupPanel = False
        '
        'btnTestar
        '
        Me.btnTestar.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.btnTestar.ImageOptions.SvgImage = CType(resources.GetObject("btnTestar.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnTestar.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnTestar.Location = New System.Drawing.Point(669, 112)
        Me.btnTestar.Name = "btnTestar"
        Me.btnTestar.Size = New System.Drawing.Size(119, 36)
        Me.btnTestar.StyleController = Me.LayoutControl1
        Me.btnTestar.TabIndex = 8
        Me.btnTestar.Text = "Testar"
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem6, Me.LayoutControlItem7, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.LayoutControlItem5, Me.EmptySpaceItem1, Me.LayoutControlItem2})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(800, 320)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.grdResultados
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 140)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(780, 160)
        Me.LayoutControlItem1.Text = "Resultados"
        Me.LayoutControlItem1.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(171, 13)
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.txtSQL
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(780, 60)
        Me.LayoutControlItem2.Text = "SQL"
        Me.LayoutControlItem2.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(171, 13)
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.btnTestar
        Me.LayoutControlItem6.Location = New System.Drawing.Point(657, 100)
        Me.LayoutControlItem6.MaxSize = New System.Drawing.Size(0, 40)
        Me.LayoutControlItem6.MinSize = New System.Drawing.Size(60, 40)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(123, 40)
        Me.LayoutControlItem6.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem6.TextVisible = False
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.txtConnStr
        Me.LayoutControlItem7.Location = New System.Drawing.Point(0, 100)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(402, 40)
        Me.LayoutControlItem7.Text = "Base de Dados"
        Me.LayoutControlItem7.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(171, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.cmbValor
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 60)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(175, 40)
        Me.LayoutControlItem3.Text = "Coluna Valor"
        Me.LayoutControlItem3.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(171, 13)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.cmbDescricao
        Me.LayoutControlItem4.ControlAlignment = System.Drawing.ContentAlignment.TopLeft
        Me.LayoutControlItem4.CustomizationFormText = "Coluna Valor"
        Me.LayoutControlItem4.Location = New System.Drawing.Point(175, 60)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(227, 40)
        Me.LayoutControlItem4.Text = "Coluna Descrição"
        Me.LayoutControlItem4.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(171, 13)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LayoutControlItem5.Control = Me.chkLimitaLista
        Me.LayoutControlItem5.Location = New System.Drawing.Point(402, 60)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(378, 40)
        Me.LayoutControlItem5.Text = "Só permite selecionar dados da lista"
        Me.LayoutControlItem5.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(171, 13)
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(402, 100)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(255, 40)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'ExtensibilitySQL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LayoutControl1)
        Me.MinimumSize = New System.Drawing.Size(800, 320)
        Me.Name = "ExtensibilitySQL"
        Me.Size = New System.Drawing.Size(800, 320)
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.txtConnStr.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbValor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MySearchlookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkLimitaLista.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQL.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdResultados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdResultadosView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbDescricao.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MySearchlookUpEdit1View1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents cmbValor As RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit
    Friend WithEvents MySearchlookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents chkLimitaLista As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents txtSQL As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents grdResultados As MyDXGrid
    Friend WithEvents grdResultadosView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents cmbDescricao As RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit
    Friend WithEvents MySearchlookUpEdit1View1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents btnTestar As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents txtConnStr As RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
End Class
