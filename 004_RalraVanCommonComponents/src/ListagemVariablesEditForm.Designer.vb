<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ListagemVariablesEditForm
    Inherits RalraVan.CommonComponents.APopUpForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ListagemVariablesEditForm))
        Me.grdVariables = New RalraVan.CommonComponents.MyDXGrid()
        Me.grdVariablesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.txtTimeout = New DevExpress.XtraEditors.TextEdit()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.txtOkCancelOperation = New RalraVan.CommonComponents.OkCancelOperation()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciTimeout = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.grdVariables, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdVariablesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTimeout.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdVariables
        '
        Me.grdVariables.AllowDelete = False
        Me.grdVariables.AllowFilter = False
        Me.grdVariables.AllowGroup = False
        Me.grdVariables.AllowNew = False
        Me.grdVariables.AllowSummaries = False
        Me.grdVariables.AllowUpdate = False
        resources.ApplyResources(Me.grdVariables, "grdVariables")
        Me.grdVariables.EnableAppearanceHotTrackedRow = True
        Me.grdVariables.EntradaId = "0"
        Me.grdVariables.HasAdvancedFilters = True
        Me.grdVariables.HasColumnsAutoWidth = False
        Me.grdVariables.HasContextMenu = False
        Me.grdVariables.HasRowFilter = False
        Me.grdVariables.MainView = Me.grdVariablesView
        Me.grdVariables.Name = "grdVariables"
        Me.grdVariables.ShowConditionalFormattingItem = True
        Me.grdVariables.ShowFindPanel = True
        Me.grdVariables.ShowGroupSummaryEditorItem = True
        Me.grdVariables.ShowIndicator = False
        Me.grdVariables.ShowScrollbarAnnotations = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdVariables.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdVariables.StConnection = ""
        Me.grdVariables.TipoExportacaoExcel = False
        Me.grdVariables.UtilizadorId = 0
        Me.grdVariables.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdVariablesView})
        '
        'grdVariablesView
        '
        Me.grdVariablesView.GridControl = Me.grdVariables
        Me.grdVariablesView.Name = "grdVariablesView"
        Me.grdVariablesView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.grdVariablesView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.grdVariablesView.OptionsBehavior.Editable = False
        Me.grdVariablesView.OptionsFind.AlwaysVisible = True
        Me.grdVariablesView.OptionsFind.Behavior = DevExpress.XtraEditors.FindPanelBehavior.Search
        Me.grdVariablesView.OptionsFind.FindPanelLocation = DevExpress.XtraGrid.Views.Grid.GridFindPanelLocation.Bottom
        Me.grdVariablesView.OptionsMenu.ShowConditionalFormattingItem = True
        Me.grdVariablesView.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.grdVariablesView.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdVariablesView.OptionsScrollAnnotations.ShowErrors = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdVariablesView.OptionsScrollAnnotations.ShowFocusedRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdVariablesView.OptionsScrollAnnotations.ShowSelectedRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdVariablesView.OptionsView.ShowGroupPanel = False
        Me.grdVariablesView.OptionsView.ShowIndicator = False
        Me.grdVariablesView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        '
        'txtTimeout
        '
        resources.ApplyResources(Me.txtTimeout, "txtTimeout")
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Properties.AdvancedModeOptions.Label = resources.GetString("txtTimeout.Properties.AdvancedModeOptions.Label")
        Me.txtTimeout.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtTimeout.StyleController = Me.LayoutControl1
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.txtOkCancelOperation)
        Me.LayoutControl1.Controls.Add(Me.txtTimeout)
        Me.LayoutControl1.Controls.Add(Me.grdVariables)
        resources.ApplyResources(Me.LayoutControl1, "LayoutControl1")
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        '
        'txtOkCancelOperation
        '
        Me.txtOkCancelOperation.BackColor = System.Drawing.Color.Transparent
        Me.txtOkCancelOperation.CancelIcon = CType(resources.GetObject("txtOkCancelOperation.CancelIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.CancelText = "Cancelar"
        Me.txtOkCancelOperation.ConfirmOnCancel = True
        Me.txtOkCancelOperation.HasCalcelButton = True
        Me.txtOkCancelOperation.HasSaveAndNew = False
        Me.txtOkCancelOperation.HasSaveButton = True
        resources.ApplyResources(Me.txtOkCancelOperation, "txtOkCancelOperation")
        Me.txtOkCancelOperation.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Edit
        Me.txtOkCancelOperation.Name = "txtOkCancelOperation"
        Me.txtOkCancelOperation.SaveAndNewIcon = CType(resources.GetObject("txtOkCancelOperation.SaveAndNewIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveAndNewText = "Guardar e Novo"
        Me.txtOkCancelOperation.SaveIcon = CType(resources.GetObject("txtOkCancelOperation.SaveIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveText = "OK"
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.lciTimeout})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(559, 529)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.grdVariables
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(539, 471)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'lciTimeout
        '
        Me.lciTimeout.Control = Me.txtTimeout
        Me.lciTimeout.Location = New System.Drawing.Point(0, 471)
        Me.lciTimeout.MaxSize = New System.Drawing.Size(113, 38)
        Me.lciTimeout.MinSize = New System.Drawing.Size(113, 38)
        Me.lciTimeout.Name = "lciTimeout"
        Me.lciTimeout.Size = New System.Drawing.Size(113, 38)
        Me.lciTimeout.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciTimeout.TextSize = New System.Drawing.Size(0, 0)
        Me.lciTimeout.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.txtOkCancelOperation
        Me.LayoutControlItem2.Location = New System.Drawing.Point(113, 471)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(426, 38)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'ListagemVariablesEditForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.LayoutControl1)
        Me.IconOptions.ShowIcon = False
        Me.Name = "ListagemVariablesEditForm"
        CType(Me.grdVariables, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdVariablesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTimeout.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grdVariables As MyDXGrid
    Friend WithEvents grdVariablesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents txtTimeout As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lciTimeout As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents txtOkCancelOperation As OkCancelOperation
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
End Class
