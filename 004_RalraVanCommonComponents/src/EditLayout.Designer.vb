<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditLayout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditLayout))
        Me.txtOkCancelOperation = New RalraVan.CommonComponents.OkCancelOperation()
        Me.txtDescription = New DevExpress.XtraEditors.TextEdit()
        Me.grdUsers = New RalraVan.CommonComponents.MyDXGrid()
        Me.grdUsersView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.editPredefinido = New DevExpress.XtraEditors.ToggleSwitch()
        Me.editPartilharComTodos = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        CType(Me.txtDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdUsersView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.editPredefinido.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.editPartilharComTodos.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtOkCancelOperation
        '
        resources.ApplyResources(Me.txtOkCancelOperation, "txtOkCancelOperation")
        Me.txtOkCancelOperation.BackColor = System.Drawing.Color.Transparent
        Me.txtOkCancelOperation.CancelIcon = CType(resources.GetObject("txtOkCancelOperation.CancelIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.CancelText = "Cancelar"
        Me.txtOkCancelOperation.ConfirmOnCancel = True
        Me.txtOkCancelOperation.HasCalcelButton = True
        Me.txtOkCancelOperation.HasSaveAndNew = False
        Me.txtOkCancelOperation.HasSaveButton = True
        Me.txtOkCancelOperation.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Normal
        Me.txtOkCancelOperation.Name = "txtOkCancelOperation"
        Me.txtOkCancelOperation.SaveAndNewIcon = CType(resources.GetObject("txtOkCancelOperation.SaveAndNewIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveAndNewText = "Guardar e Novo"
        Me.txtOkCancelOperation.SaveIcon = CType(resources.GetObject("txtOkCancelOperation.SaveIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveText = "OK"
        '
        'txtDescription
        '
        resources.ApplyResources(Me.txtDescription, "txtDescription")
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Properties.AdvancedModeOptions.Label = resources.GetString("txtDescription.Properties.AdvancedModeOptions.Label")
        Me.txtDescription.Properties.NullText = resources.GetString("txtDescription.Properties.NullText")
        Me.txtDescription.Properties.ShowNullValuePrompt = DevExpress.XtraEditors.ShowNullValuePromptOptions.EmptyValue Or DevExpress.XtraEditors.ShowNullValuePromptOptions.EditorFocused
        Me.txtDescription.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtDescription.StyleController = Me.LayoutControl1
        '
        'grdUsers
        '
        Me.grdUsers.AllowDelete = False
        Me.grdUsers.AllowFilter = False
        Me.grdUsers.AllowGroup = False
        Me.grdUsers.AllowNew = False
        Me.grdUsers.AllowSummaries = False
        Me.grdUsers.AllowUpdate = False
        resources.ApplyResources(Me.grdUsers, "grdUsers")
        Me.grdUsers.EnableAppearanceHotTrackedRow = True
        Me.grdUsers.EntradaId = "0"
        Me.grdUsers.HasAdvancedFilters = True
        Me.grdUsers.HasColumnsAutoWidth = False
        Me.grdUsers.HasContextMenu = False
        Me.grdUsers.HasRowFilter = False
        Me.grdUsers.MainView = Me.grdUsersView
        Me.grdUsers.Name = "grdUsers"
        Me.grdUsers.ShowConditionalFormattingItem = True
        Me.grdUsers.ShowFindPanel = False
        Me.grdUsers.ShowGroupSummaryEditorItem = False
        Me.grdUsers.ShowIndicator = False
        Me.grdUsers.ShowScrollbarAnnotations = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdUsers.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdUsers.StConnection = ""
        Me.grdUsers.TipoExportacaoExcel = False
        Me.grdUsers.UtilizadorId = 0
        Me.grdUsers.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdUsersView})
        '
        'grdUsersView
        '
        Me.grdUsersView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus
        Me.grdUsersView.GridControl = Me.grdUsers
        Me.grdUsersView.Name = "grdUsersView"
        Me.grdUsersView.OptionsBehavior.Editable = False
        Me.grdUsersView.OptionsFind.AlwaysVisible = True
        Me.grdUsersView.OptionsFind.Behavior = DevExpress.XtraEditors.FindPanelBehavior.Search
        Me.grdUsersView.OptionsFind.FindPanelLocation = DevExpress.XtraGrid.Views.Grid.GridFindPanelLocation.Panel
        Me.grdUsersView.OptionsMenu.ShowConditionalFormattingItem = True
        Me.grdUsersView.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.grdUsersView.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdUsersView.OptionsScrollAnnotations.ShowErrors = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdUsersView.OptionsScrollAnnotations.ShowFocusedRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdUsersView.OptionsScrollAnnotations.ShowSelectedRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdUsersView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.grdUsersView.OptionsView.RowAutoHeight = True
        Me.grdUsersView.OptionsView.ShowGroupPanel = False
        Me.grdUsersView.OptionsView.ShowIndicator = False
        Me.grdUsersView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdUsersView.RowHeight = 32
        '
        'editPredefinido
        '
        resources.ApplyResources(Me.editPredefinido, "editPredefinido")
        Me.editPredefinido.Name = "editPredefinido"
        Me.editPredefinido.Properties.OffText = resources.GetString("editPredefinido.Properties.OffText")
        Me.editPredefinido.Properties.OnText = resources.GetString("editPredefinido.Properties.OnText")
        Me.editPredefinido.StyleController = Me.LayoutControl1
        '
        'editPartilharComTodos
        '
        resources.ApplyResources(Me.editPartilharComTodos, "editPartilharComTodos")
        Me.editPartilharComTodos.Name = "editPartilharComTodos"
        Me.editPartilharComTodos.Properties.OffText = resources.GetString("editPartilharComTodos.Properties.OffText")
        Me.editPartilharComTodos.Properties.OnText = resources.GetString("editPartilharComTodos.Properties.OnText")
        Me.editPartilharComTodos.StyleController = Me.LayoutControl1
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.txtOkCancelOperation)
        Me.LayoutControl1.Controls.Add(Me.grdUsers)
        Me.LayoutControl1.Controls.Add(Me.editPredefinido)
        Me.LayoutControl1.Controls.Add(Me.editPartilharComTodos)
        Me.LayoutControl1.Controls.Add(Me.txtDescription)
        resources.ApplyResources(Me.LayoutControl1, "LayoutControl1")
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem5, Me.LayoutControlGroup1, Me.LayoutControlGroup2})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(487, 605)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.txtDescription
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(443, 38)
        resources.ApplyResources(Me.LayoutControlItem1, "LayoutControlItem1")
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.editPartilharComTodos
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 38)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(221, 22)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.editPredefinido
        Me.LayoutControlItem3.Location = New System.Drawing.Point(221, 38)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(222, 22)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.grdUsers
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(443, 399)
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = False
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.txtOkCancelOperation
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 549)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(467, 36)
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem5.TextVisible = False
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem4})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 105)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(467, 444)
        resources.ApplyResources(Me.LayoutControlGroup1, "LayoutControlGroup1")
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem3, Me.LayoutControlItem2})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(467, 105)
        resources.ApplyResources(Me.LayoutControlGroup2, "LayoutControlGroup2")
        '
        'EditLayout
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LayoutControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.ShowIcon = False
        Me.Name = "EditLayout"
        CType(Me.txtDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdUsersView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.editPredefinido.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.editPartilharComTodos.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents txtOkCancelOperation As OkCancelOperation
    Friend WithEvents txtDescription As DevExpress.XtraEditors.TextEdit
    Friend WithEvents grdUsers As MyDXGrid
    Friend WithEvents grdUsersView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents editPredefinido As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents editPartilharComTodos As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup

End Class
