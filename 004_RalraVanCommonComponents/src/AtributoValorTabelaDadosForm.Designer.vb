<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AtributoValorTabelaDadosForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AtributoValorTabelaDadosForm))
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.txtOkCancelOperation = New RalraVan.CommonComponents.OkCancelOperation()
        Me.grdTabelaDados = New RalraVan.CommonComponents.MyDXGrid()
        Me.grdTabelaDadosView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BehaviorManager1 = New DevExpress.Utils.Behaviors.BehaviorManager(Me.components)
        Me.DragDropEvents1 = New DevExpress.Utils.DragDrop.DragDropEvents(Me.components)
        Me.txtNrMaximo = New DevExpress.XtraEditors.TextEdit()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.grdTabelaDados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdTabelaDadosView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNrMaximo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.txtOkCancelOperation)
        Me.LayoutControl1.Controls.Add(Me.grdTabelaDados)
        Me.LayoutControl1.Controls.Add(Me.txtNrMaximo)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(800, 450)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'txtOkCancelOperation
        '
        Me.txtOkCancelOperation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOkCancelOperation.BackColor = System.Drawing.Color.Transparent
        Me.txtOkCancelOperation.CancelIcon = CType(resources.GetObject("txtOkCancelOperation.CancelIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.CancelText = "Cancelar"
        Me.txtOkCancelOperation.ConfirmOnCancel = False
        Me.txtOkCancelOperation.HasCalcelButton = True
        Me.txtOkCancelOperation.HasSaveAndNew = False
        Me.txtOkCancelOperation.HasSaveButton = True
        Me.txtOkCancelOperation.Location = New System.Drawing.Point(174, 404)
        Me.txtOkCancelOperation.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Normal
        Me.txtOkCancelOperation.Name = "txtOkCancelOperation"
        Me.txtOkCancelOperation.SaveAndNewIcon = CType(resources.GetObject("txtOkCancelOperation.SaveAndNewIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveAndNewText = "Guardar e Novo"
        Me.txtOkCancelOperation.SaveIcon = CType(resources.GetObject("txtOkCancelOperation.SaveIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveText = "OK"
        Me.txtOkCancelOperation.Size = New System.Drawing.Size(614, 34)
        Me.txtOkCancelOperation.TabIndex = 5
        '
        'grdTabelaDados
        '
        Me.grdTabelaDados.AllowDelete = False
        Me.grdTabelaDados.AllowFilter = False
        Me.grdTabelaDados.AllowGroup = False
        Me.grdTabelaDados.AllowNew = False
        Me.grdTabelaDados.AllowSummaries = False
        Me.grdTabelaDados.AllowUpdate = False
        Me.grdTabelaDados.EnableAppearanceHotTrackedRow = True
        Me.grdTabelaDados.EntradaId = ""
        Me.grdTabelaDados.HasAdvancedFilters = True
        Me.grdTabelaDados.HasColumnsAutoWidth = False
        Me.grdTabelaDados.HasContextMenu = False
        Me.grdTabelaDados.HasRowFilter = False
        Me.grdTabelaDados.Location = New System.Drawing.Point(12, 12)
        Me.grdTabelaDados.MainView = Me.grdTabelaDadosView
        Me.grdTabelaDados.Name = "grdTabelaDados"
        Me.grdTabelaDados.ShowConditionalFormattingItem = True
        Me.grdTabelaDados.ShowFindPanel = True
        Me.grdTabelaDados.ShowGroupSummaryEditorItem = True
        Me.grdTabelaDados.ShowIndicator = False
        Me.grdTabelaDados.ShowScrollbarAnnotations = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdTabelaDados.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdTabelaDados.Size = New System.Drawing.Size(776, 388)
        Me.grdTabelaDados.StConnection = ""
        Me.grdTabelaDados.TabIndex = 4
        Me.grdTabelaDados.TipoExportacaoExcel = False
        Me.grdTabelaDados.UtilizadorId = 0
        Me.grdTabelaDados.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdTabelaDadosView})
        Me.BehaviorManager1.SetBehaviors(Me.grdTabelaDadosView, New DevExpress.Utils.Behaviors.Behavior() {DevExpress.Utils.DragDrop.DragDropBehavior.Create(GetType(DevExpress.XtraGrid.Extensions.ColumnViewDragDropSource), True, True, True, True, Me.DragDropEvents1)})
        '
        'grdTabelaDadosView
        '
        Me.grdTabelaDadosView.GridControl = Me.grdTabelaDados
        Me.grdTabelaDadosView.Name = "grdTabelaDadosView"
        Me.grdTabelaDadosView.OptionsFind.AlwaysVisible = True
        Me.grdTabelaDadosView.OptionsFind.Behavior = DevExpress.XtraEditors.FindPanelBehavior.Search
        Me.grdTabelaDadosView.OptionsFind.FindPanelLocation = DevExpress.XtraGrid.Views.Grid.GridFindPanelLocation.Panel
        Me.grdTabelaDadosView.OptionsMenu.ShowConditionalFormattingItem = True
        Me.grdTabelaDadosView.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.grdTabelaDadosView.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdTabelaDadosView.OptionsScrollAnnotations.ShowErrors = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdTabelaDadosView.OptionsScrollAnnotations.ShowFocusedRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdTabelaDadosView.OptionsScrollAnnotations.ShowSelectedRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdTabelaDadosView.OptionsView.ShowIndicator = False
        Me.grdTabelaDadosView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(800, 450)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.grdTabelaDados
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(780, 392)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.txtOkCancelOperation
        Me.LayoutControlItem2.Location = New System.Drawing.Point(162, 392)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(618, 38)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'txtNrMaximo
        '
        Me.txtNrMaximo.Enabled = False
        Me.txtNrMaximo.Location = New System.Drawing.Point(12, 404)
        Me.txtNrMaximo.Name = "txtNrMaximo"
        Me.txtNrMaximo.Properties.AdvancedModeOptions.Label = "Número Máximo de Linhas"
        Me.txtNrMaximo.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtNrMaximo.Size = New System.Drawing.Size(158, 34)
        Me.txtNrMaximo.StyleController = Me.LayoutControl1
        Me.txtNrMaximo.TabIndex = 6
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.txtNrMaximo
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 392)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(162, 38)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        '
        'AtributoValorTabelaDadosForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.LayoutControl1)
        Me.IconOptions.ShowIcon = False
        Me.Name = "AtributoValorTabelaDadosForm"
        Me.Text = "AtributoValorTabelaDadosForm"
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.grdTabelaDados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdTabelaDadosView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNrMaximo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents grdTabelaDados As MyDXGrid
    Friend WithEvents grdTabelaDadosView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents txtOkCancelOperation As OkCancelOperation
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BehaviorManager1 As DevExpress.Utils.Behaviors.BehaviorManager
    Friend WithEvents DragDropEvents1 As DevExpress.Utils.DragDrop.DragDropEvents
    Friend WithEvents txtNrMaximo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
End Class
