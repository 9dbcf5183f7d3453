<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddContactsForm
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
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(AddContactsForm))
        Me.grdContacts = New RalraVan.CommonComponents.MyDXGrid()
        Me.grdContactView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.txtOkCancelOperation = New RalraVan.CommonComponents.OkCancelOperation()
        Me.btnTo = New DevExpress.XtraEditors.CheckButton()
        Me.txtTo = New DevExpress.XtraEditors.TextEdit()
        Me.txtCC = New DevExpress.XtraEditors.TextEdit()
        Me.btnCC = New DevExpress.XtraEditors.CheckButton()
        Me.txtBCC = New DevExpress.XtraEditors.TextEdit()
        Me.btnBCC = New DevExpress.XtraEditors.CheckButton()
        CType(Me.grdContacts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdContactView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCC.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBCC.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdContacts
        '
        Me.grdContacts.AllowDelete = False
        Me.grdContacts.AllowFilter = False
        Me.grdContacts.AllowGroup = False
        Me.grdContacts.AllowNew = False
        Me.grdContacts.AllowSummaries = False
        Me.grdContacts.AllowUpdate = False
        '
        '
        '
        Me.grdContacts.EmbeddedNavigator.AllowHtmlTextInToolTip = CType(resources.GetObject("grdContacts.EmbeddedNavigator.AllowHtmlTextInToolTip"), DevExpress.Utils.DefaultBoolean)
        Me.grdContacts.EmbeddedNavigator.Anchor = CType(resources.GetObject("grdContacts.EmbeddedNavigator.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.grdContacts.EmbeddedNavigator.BackgroundImageLayout = CType(resources.GetObject("grdContacts.EmbeddedNavigator.BackgroundImageLayout"), System.Windows.Forms.ImageLayout)
        Me.grdContacts.EmbeddedNavigator.ImeMode = CType(resources.GetObject("grdContacts.EmbeddedNavigator.ImeMode"), System.Windows.Forms.ImeMode)
        Me.grdContacts.EmbeddedNavigator.TextLocation = CType(resources.GetObject("grdContacts.EmbeddedNavigator.TextLocation"), DevExpress.XtraEditors.NavigatorButtonsTextLocation)
        Me.grdContacts.EmbeddedNavigator.ToolTipIconType = CType(resources.GetObject("grdContacts.EmbeddedNavigator.ToolTipIconType"), DevExpress.Utils.ToolTipIconType)
        Me.grdContacts.EntradaId = "0"
        Me.grdContacts.HasAdvancedFilters = True
        Me.grdContacts.HasColumnsAutoWidth = False
        Me.grdContacts.HasContextMenu = False
        Me.grdContacts.HasRowFilter = False
        resources.ApplyResources(Me.grdContacts, "grdContacts")
        Me.grdContacts.MainView = Me.grdContactView
        Me.grdContacts.Name = "grdContacts"
        Me.grdContacts.ShowIndicator = False
        Me.grdContacts.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdContacts.StConnection = ""
        Me.grdContacts.UtilizadorId = 0
        Me.grdContacts.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdContactView})
        '
        'grdContactView
        '
        Me.grdContactView.GridControl = Me.grdContacts
        Me.grdContactView.Name = "grdContactView"
        Me.grdContactView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.grdContactView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.grdContactView.OptionsBehavior.Editable = False
        Me.grdContactView.OptionsView.ShowGroupPanel = False
        Me.grdContactView.OptionsView.ShowIndicator = False
        Me.grdContactView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        '
        'txtOkCancelOperation
        '
        resources.ApplyResources(Me.txtOkCancelOperation, "txtOkCancelOperation")
        Me.txtOkCancelOperation.BackColor = System.Drawing.Color.Transparent
        Me.txtOkCancelOperation.CancelIcon = CType(resources.GetObject("txtOkCancelOperation.CancelIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.CancelText = "Cancelar"
        Me.txtOkCancelOperation.ConfirmOnCancel = True
        Me.txtOkCancelOperation.HasCalcelButton = True
        Me.txtOkCancelOperation.HasSaveButton = True
        Me.txtOkCancelOperation.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Edit
        Me.txtOkCancelOperation.Name = "txtOkCancelOperation"
        Me.txtOkCancelOperation.SaveIcon = CType(resources.GetObject("txtOkCancelOperation.SaveIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveText = "OK"
        '
        'btnTo
        '
        Me.btnTo.GroupIndex = 1
        resources.ApplyResources(Me.btnTo, "btnFrom")
        Me.btnTo.Name = "btnFrom"
        Me.btnTo.TabStop = False
        '
        'txtTo
        '
        resources.ApplyResources(Me.txtTo, "txtFrom")
        Me.txtTo.Name = "txtFrom"
        '
        'txtCC
        '
        resources.ApplyResources(Me.txtCC, "txtCC")
        Me.txtCC.Name = "txtCC"
        '
        'btnCC
        '
        Me.btnCC.GroupIndex = 1
        resources.ApplyResources(Me.btnCC, "btnCC")
        Me.btnCC.Name = "btnCC"
        Me.btnCC.TabStop = False
        '
        'txtBCC
        '
        resources.ApplyResources(Me.txtBCC, "txtBCC")
        Me.txtBCC.Name = "txtBCC"
        '
        'btnBCC
        '
        Me.btnBCC.GroupIndex = 1
        resources.ApplyResources(Me.btnBCC, "btnBCC")
        Me.btnBCC.Name = "btnBCC"
        Me.btnBCC.TabStop = False
        '
        'AddContactsForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtBCC)
        Me.Controls.Add(Me.btnBCC)
        Me.Controls.Add(Me.txtCC)
        Me.Controls.Add(Me.btnCC)
        Me.Controls.Add(Me.txtTo)
        Me.Controls.Add(Me.btnTo)
        Me.Controls.Add(Me.txtOkCancelOperation)
        Me.Controls.Add(Me.grdContacts)
        Me.Name = "AddContactsForm"
        Me.ShowInTaskbar = False
        CType(Me.grdContacts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdContactView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCC.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBCC.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


    Friend WithEvents grdContacts As RalraVan.CommonComponents.MyDXGrid
    Friend WithEvents grdContactView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents txtOkCancelOperation As OkCancelOperation
    Friend WithEvents btnTo As DevExpress.XtraEditors.CheckButton
    Friend WithEvents txtTo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtCC As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnCC As DevExpress.XtraEditors.CheckButton
    Friend WithEvents txtBCC As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnBCC As DevExpress.XtraEditors.CheckButton
End Class
