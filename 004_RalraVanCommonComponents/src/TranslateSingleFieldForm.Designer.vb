<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TranslateSingleFieldForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TranslateSingleFieldForm))
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.dgTraducoes = New RalraVan.CommonComponents.MyDXGrid()
        Me.GridViewTraducoes = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.dgTraducoes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewTraducoes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnSave.ImageOptions.Image = CType(resources.GetObject("btnSave.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSave.Name = "btnSave"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImageOptions.Image = CType(resources.GetObject("btnCancel.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCancel.Name = "btnCancel"
        '
        'dgTraducoes
        '
        Me.dgTraducoes.AllowDelete = False
        Me.dgTraducoes.AllowFilter = False
        Me.dgTraducoes.AllowGroup = False
        Me.dgTraducoes.AllowNew = False
        Me.dgTraducoes.AllowSummaries = False
        Me.dgTraducoes.AllowUpdate = False
        resources.ApplyResources(Me.dgTraducoes, "dgTraducoes")
        Me.dgTraducoes.EnableAppearanceHotTrackedRow = True
        Me.dgTraducoes.EntradaId = ""
        Me.dgTraducoes.HasAdvancedFilters = True
        Me.dgTraducoes.HasColumnsAutoWidth = False
        Me.dgTraducoes.HasContextMenu = False
        Me.dgTraducoes.HasRowFilter = False
        Me.dgTraducoes.MainView = Me.GridViewTraducoes
        Me.dgTraducoes.Name = "dgTraducoes"
        Me.dgTraducoes.ShowConditionalFormattingItem = True
        Me.dgTraducoes.ShowFindPanel = True
        Me.dgTraducoes.ShowGroupSummaryEditorItem = True
        Me.dgTraducoes.ShowIndicator = False
        Me.dgTraducoes.ShowScrollbarAnnotations = DevExpress.Utils.DefaultBoolean.[False]
        Me.dgTraducoes.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.dgTraducoes.StConnection = ""
        Me.dgTraducoes.TipoExportacaoExcel = False
        Me.dgTraducoes.UtilizadorId = 0
        Me.dgTraducoes.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewTraducoes})
        '
        'GridViewTraducoes
        '
        Me.GridViewTraducoes.GridControl = Me.dgTraducoes
        Me.GridViewTraducoes.Name = "GridViewTraducoes"
        Me.GridViewTraducoes.OptionsFind.AlwaysVisible = True
        Me.GridViewTraducoes.OptionsFind.Behavior = DevExpress.XtraEditors.FindPanelBehavior.Filter
        Me.GridViewTraducoes.OptionsFind.FindPanelLocation = DevExpress.XtraGrid.Views.Grid.GridFindPanelLocation.Top
        Me.GridViewTraducoes.OptionsMenu.ShowConditionalFormattingItem = True
        Me.GridViewTraducoes.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.GridViewTraducoes.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridViewTraducoes.OptionsScrollAnnotations.ShowErrors = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridViewTraducoes.OptionsScrollAnnotations.ShowFocusedRow = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridViewTraducoes.OptionsScrollAnnotations.ShowSelectedRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridViewTraducoes.OptionsView.ShowGroupPanel = False
        Me.GridViewTraducoes.OptionsView.ShowIndicator = False
        Me.GridViewTraducoes.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        '
        'TranslateSingleFieldForm
        '
        Me.AcceptButton = Me.btnSave
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dgTraducoes)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.ShowIcon = False
        Me.Name = "TranslateSingleFieldForm"
        CType(Me.dgTraducoes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewTraducoes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents dgTraducoes As MyDXGrid
    Friend WithEvents GridViewTraducoes As DevExpress.XtraGrid.Views.Grid.GridView
End Class
