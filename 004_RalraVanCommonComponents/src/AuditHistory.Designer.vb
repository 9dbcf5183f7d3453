<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AuditHistory
    Inherits DevExpress.XtraEditors.XtraUserControl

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AuditHistory))
        Me.txtImageButtons = New DevExpress.Utils.ImageCollection(Me.components)
        Me.txtDefaultToolTipController = New DevExpress.Utils.DefaultToolTipController(Me.components)
        Me.txtFlowLayout = New System.Windows.Forms.FlowLayoutPanel()
        Me.txtTableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtIP = New DevExpress.XtraEditors.TextEdit()
        Me.txtReason = New DevExpress.XtraEditors.MemoEdit()
        Me.lblMachineName = New DevExpress.XtraEditors.LabelControl()
        Me.txtMachineName = New DevExpress.XtraEditors.TextEdit()
        Me.lblDomainName = New DevExpress.XtraEditors.LabelControl()
        Me.txtDomainName = New DevExpress.XtraEditors.TextEdit()
        Me.lblUserAccount = New DevExpress.XtraEditors.LabelControl()
        Me.txtUserAccount = New DevExpress.XtraEditors.TextEdit()
        Me.lblKeys = New DevExpress.XtraEditors.LabelControl()
        Me.txtKeys = New DevExpress.XtraEditors.TextEdit()
        Me.lblIp = New DevExpress.XtraEditors.LabelControl()
        Me.txtPanelControl = New DevExpress.XtraEditors.PanelControl()
        Me.txtData = New System.Windows.Forms.WebBrowser()
        Me.txtShowAccesses = New DevExpress.XtraEditors.CheckEdit()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.grdAudits = New DevExpress.XtraGrid.GridControl()
        Me.grdAuditsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colOperation = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDescription = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.txtTabControl = New DevExpress.XtraTab.XtraTabControl()
        Me.tabDiferences2 = New DevExpress.XtraTab.XtraTabPage()
        Me.tabChanges = New DevExpress.XtraTab.XtraTabPage()
        Me.tabDiferences = New DevExpress.XtraTab.XtraTabPage()
        Me.btnPosData = New DevExpress.XtraEditors.SimpleButton()
        Me.btnPreData = New DevExpress.XtraEditors.SimpleButton()
        Me.txtKeyFilter = New DevExpress.XtraEditors.TextEdit()
        Me.txtReasonFilter = New DevExpress.XtraEditors.TextEdit()
        Me.txtConfiguration = New DevExpress.XtraEditors.LookUpEdit()
        Me.btnPesquisar = New DevExpress.XtraEditors.SimpleButton()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SplitterItem1 = New DevExpress.XtraLayout.SplitterItem()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lcBtnPesquisar = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.txtImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.txtOperations = New DevExpress.Utils.ImageCollection(Me.components)
        CType(Me.txtImageButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.txtTableLayoutPanel1.SuspendLayout()
        CType(Me.txtIP.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReason.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMachineName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDomainName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserAccount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKeys.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPanelControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.txtPanelControl.SuspendLayout()
        CType(Me.txtShowAccesses.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.grdAudits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdAuditsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTabControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.txtTabControl.SuspendLayout()
        Me.tabDiferences2.SuspendLayout()
        Me.tabChanges.SuspendLayout()
        Me.tabDiferences.SuspendLayout()
        CType(Me.txtKeyFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReasonFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConfiguration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitterItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcBtnPesquisar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOperations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtImageButtons
        '
        resources.ApplyResources(Me.txtImageButtons, "txtImageButtons")
        Me.txtImageButtons.ImageStream = CType(resources.GetObject("txtImageButtons.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.txtImageButtons.InsertGalleryImage("checkbox_32x32.png", "images/content/checkbox_32x32.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/content/checkbox_32x32.png"), 0)
        Me.txtImageButtons.Images.SetKeyName(0, "checkbox_32x32.png")
        Me.txtImageButtons.InsertGalleryImage("show_32x32.png", "images/actions/show_32x32.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/actions/show_32x32.png"), 1)
        Me.txtImageButtons.Images.SetKeyName(1, "show_32x32.png")
        '
        'txtFlowLayout
        '
        Me.txtDefaultToolTipController.SetAllowHtmlText(Me.txtFlowLayout, CType(resources.GetObject("txtFlowLayout.AllowHtmlText"), DevExpress.Utils.DefaultBoolean))
        resources.ApplyResources(Me.txtFlowLayout, "txtFlowLayout")
        Me.txtFlowLayout.Name = "txtFlowLayout"
        '
        'txtTableLayoutPanel1
        '
        Me.txtDefaultToolTipController.SetAllowHtmlText(Me.txtTableLayoutPanel1, CType(resources.GetObject("txtTableLayoutPanel1.AllowHtmlText"), DevExpress.Utils.DefaultBoolean))
        resources.ApplyResources(Me.txtTableLayoutPanel1, "txtTableLayoutPanel1")
        Me.txtTableLayoutPanel1.Controls.Add(Me.txtIP, 0, 4)
        Me.txtTableLayoutPanel1.Controls.Add(Me.txtReason, 0, 0)
        Me.txtTableLayoutPanel1.Controls.Add(Me.lblMachineName, 0, 1)
        Me.txtTableLayoutPanel1.Controls.Add(Me.txtMachineName, 0, 2)
        Me.txtTableLayoutPanel1.Controls.Add(Me.lblDomainName, 1, 1)
        Me.txtTableLayoutPanel1.Controls.Add(Me.txtDomainName, 1, 2)
        Me.txtTableLayoutPanel1.Controls.Add(Me.lblUserAccount, 2, 1)
        Me.txtTableLayoutPanel1.Controls.Add(Me.txtUserAccount, 2, 2)
        Me.txtTableLayoutPanel1.Controls.Add(Me.lblKeys, 1, 3)
        Me.txtTableLayoutPanel1.Controls.Add(Me.txtKeys, 1, 4)
        Me.txtTableLayoutPanel1.Controls.Add(Me.lblIp, 0, 3)
        Me.txtTableLayoutPanel1.Name = "txtTableLayoutPanel1"
        '
        'txtIP
        '
        resources.ApplyResources(Me.txtIP, "txtIP")
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Properties.ReadOnly = True
        '
        'txtReason
        '
        resources.ApplyResources(Me.txtReason, "txtReason")
        Me.txtTableLayoutPanel1.SetColumnSpan(Me.txtReason, 3)
        Me.txtReason.Name = "txtReason"
        Me.txtReason.Properties.ReadOnly = True
        '
        'lblMachineName
        '
        resources.ApplyResources(Me.lblMachineName, "lblMachineName")
        Me.lblMachineName.Name = "lblMachineName"
        '
        'txtMachineName
        '
        resources.ApplyResources(Me.txtMachineName, "txtMachineName")
        Me.txtMachineName.Name = "txtMachineName"
        Me.txtMachineName.Properties.ReadOnly = True
        '
        'lblDomainName
        '
        resources.ApplyResources(Me.lblDomainName, "lblDomainName")
        Me.lblDomainName.Name = "lblDomainName"
        '
        'txtDomainName
        '
        resources.ApplyResources(Me.txtDomainName, "txtDomainName")
        Me.txtDomainName.Name = "txtDomainName"
        Me.txtDomainName.Properties.ReadOnly = True
        '
        'lblUserAccount
        '
        resources.ApplyResources(Me.lblUserAccount, "lblUserAccount")
        Me.lblUserAccount.Name = "lblUserAccount"
        '
        'txtUserAccount
        '
        resources.ApplyResources(Me.txtUserAccount, "txtUserAccount")
        Me.txtUserAccount.Name = "txtUserAccount"
        Me.txtUserAccount.Properties.ReadOnly = True
        '
        'lblKeys
        '
        resources.ApplyResources(Me.lblKeys, "lblKeys")
        Me.lblKeys.Name = "lblKeys"
        '
        'txtKeys
        '
        Me.txtTableLayoutPanel1.SetColumnSpan(Me.txtKeys, 2)
        resources.ApplyResources(Me.txtKeys, "txtKeys")
        Me.txtKeys.Name = "txtKeys"
        Me.txtKeys.Properties.ReadOnly = True
        '
        'lblIp
        '
        resources.ApplyResources(Me.lblIp, "lblIp")
        Me.lblIp.Name = "lblIp"
        '
        'txtPanelControl
        '
        Me.txtDefaultToolTipController.SetAllowHtmlText(Me.txtPanelControl, CType(resources.GetObject("txtPanelControl.AllowHtmlText"), DevExpress.Utils.DefaultBoolean))
        resources.ApplyResources(Me.txtPanelControl, "txtPanelControl")
        Me.txtPanelControl.Controls.Add(Me.txtData)
        Me.txtPanelControl.Name = "txtPanelControl"
        '
        'txtData
        '
        Me.txtDefaultToolTipController.SetAllowHtmlText(Me.txtData, CType(resources.GetObject("txtData.AllowHtmlText"), DevExpress.Utils.DefaultBoolean))
        resources.ApplyResources(Me.txtData, "txtData")
        Me.txtData.Name = "txtData"
        '
        'txtShowAccesses
        '
        resources.ApplyResources(Me.txtShowAccesses, "txtShowAccesses")
        Me.txtShowAccesses.Name = "txtShowAccesses"
        Me.txtShowAccesses.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.txtShowAccesses.Properties.Caption = resources.GetString("txtShowAccesses.Properties.Caption")
        Me.txtShowAccesses.StyleController = Me.LayoutControl1
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.grdAudits)
        Me.LayoutControl1.Controls.Add(Me.txtTabControl)
        Me.LayoutControl1.Controls.Add(Me.txtKeyFilter)
        Me.LayoutControl1.Controls.Add(Me.txtReasonFilter)
        Me.LayoutControl1.Controls.Add(Me.txtConfiguration)
        Me.LayoutControl1.Controls.Add(Me.txtShowAccesses)
        Me.LayoutControl1.Controls.Add(Me.btnPesquisar)
        resources.ApplyResources(Me.LayoutControl1, "LayoutControl1")
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        '
        'grdAudits
        '
        resources.ApplyResources(Me.grdAudits, "grdAudits")
        Me.grdAudits.MainView = Me.grdAuditsView
        Me.grdAudits.Name = "grdAudits"
        Me.grdAudits.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdAuditsView})
        '
        'grdAuditsView
        '
        Me.grdAuditsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colOperation, Me.colDescription, Me.colDate})
        Me.grdAuditsView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus
        Me.grdAuditsView.GridControl = Me.grdAudits
        Me.grdAuditsView.Name = "grdAuditsView"
        Me.grdAuditsView.OptionsBehavior.Editable = False
        Me.grdAuditsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.grdAuditsView.OptionsView.RowAutoHeight = True
        Me.grdAuditsView.OptionsView.ShowAutoFilterRow = True
        Me.grdAuditsView.OptionsView.ShowColumnHeaders = False
        Me.grdAuditsView.OptionsView.ShowGroupPanel = False
        Me.grdAuditsView.OptionsView.ShowIndicator = False
        Me.grdAuditsView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.grdAuditsView.RowHeight = 24
        '
        'colOperation
        '
        resources.ApplyResources(Me.colOperation, "colOperation")
        Me.colOperation.FieldName = "Operation"
        Me.colOperation.MaxWidth = 24
        Me.colOperation.MinWidth = 24
        Me.colOperation.Name = "colOperation"
        '
        'colDescription
        '
        resources.ApplyResources(Me.colDescription, "colDescription")
        Me.colDescription.FieldName = "Description"
        Me.colDescription.Name = "colDescription"
        '
        'colDate
        '
        resources.ApplyResources(Me.colDate, "colDate")
        Me.colDate.FieldName = "Date"
        Me.colDate.MaxWidth = 150
        Me.colDate.MinWidth = 100
        Me.colDate.Name = "colDate"
        '
        'txtTabControl
        '
        resources.ApplyResources(Me.txtTabControl, "txtTabControl")
        Me.txtTabControl.Name = "txtTabControl"
        Me.txtTabControl.SelectedTabPage = Me.tabDiferences2
        Me.txtTabControl.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tabChanges, Me.tabDiferences, Me.tabDiferences2})
        '
        'tabDiferences2
        '
        Me.tabDiferences2.Controls.Add(Me.txtFlowLayout)
        Me.tabDiferences2.ImageOptions.Image = CType(resources.GetObject("tabDiferences2.ImageOptions.Image"), System.Drawing.Image)
        Me.tabDiferences2.Name = "tabDiferences2"
        resources.ApplyResources(Me.tabDiferences2, "tabDiferences2")
        '
        'tabChanges
        '
        Me.tabChanges.Controls.Add(Me.txtTableLayoutPanel1)
        Me.tabChanges.ImageOptions.Image = CType(resources.GetObject("tabChanges.ImageOptions.Image"), System.Drawing.Image)
        Me.tabChanges.Name = "tabChanges"
        resources.ApplyResources(Me.tabChanges, "tabChanges")
        '
        'tabDiferences
        '
        Me.tabDiferences.Controls.Add(Me.txtPanelControl)
        Me.tabDiferences.Controls.Add(Me.btnPosData)
        Me.tabDiferences.Controls.Add(Me.btnPreData)
        Me.tabDiferences.ImageOptions.Image = CType(resources.GetObject("tabDiferences.ImageOptions.Image"), System.Drawing.Image)
        Me.tabDiferences.Name = "tabDiferences"
        resources.ApplyResources(Me.tabDiferences, "tabDiferences")
        '
        'btnPosData
        '
        resources.ApplyResources(Me.btnPosData, "btnPosData")
        Me.btnPosData.ImageOptions.ImageIndex = CType(resources.GetObject("btnPosData.ImageOptions.ImageIndex"), Integer)
        Me.btnPosData.ImageOptions.ImageList = Me.txtImageButtons
        Me.btnPosData.Name = "btnPosData"
        '
        'btnPreData
        '
        resources.ApplyResources(Me.btnPreData, "btnPreData")
        Me.btnPreData.ImageOptions.ImageIndex = CType(resources.GetObject("btnPreData.ImageOptions.ImageIndex"), Integer)
        Me.btnPreData.ImageOptions.ImageList = Me.txtImageButtons
        Me.btnPreData.Name = "btnPreData"
        '
        'txtKeyFilter
        '
        resources.ApplyResources(Me.txtKeyFilter, "txtKeyFilter")
        Me.txtKeyFilter.Name = "txtKeyFilter"
        Me.txtKeyFilter.StyleController = Me.LayoutControl1
        '
        'txtReasonFilter
        '
        resources.ApplyResources(Me.txtReasonFilter, "txtReasonFilter")
        Me.txtReasonFilter.Name = "txtReasonFilter"
        Me.txtReasonFilter.StyleController = Me.LayoutControl1
        '
        'txtConfiguration
        '
        resources.ApplyResources(Me.txtConfiguration, "txtConfiguration")
        Me.txtConfiguration.Name = "txtConfiguration"
        Me.txtConfiguration.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("txtConfiguration.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.txtConfiguration.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("txtConfiguration.Properties.Columns"), resources.GetString("txtConfiguration.Properties.Columns1"))})
        Me.txtConfiguration.Properties.NullText = resources.GetString("txtConfiguration.Properties.NullText")
        Me.txtConfiguration.Properties.PopupSizeable = False
        Me.txtConfiguration.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.txtConfiguration.StyleController = Me.LayoutControl1
        '
        'btnPesquisar
        '
        Me.btnPesquisar.ImageOptions.SvgImage = CType(resources.GetObject("btnPesquisar.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPesquisar.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        resources.ApplyResources(Me.btnPesquisar, "btnPesquisar")
        Me.btnPesquisar.Name = "btnPesquisar"
        Me.btnPesquisar.StyleController = Me.LayoutControl1
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem6, Me.SplitterItem1, Me.LayoutControlGroup1, Me.LayoutControlGroup2})
        Me.Root.Name = "Root"
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(1113, 603)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.txtTabControl
        Me.LayoutControlItem6.Location = New System.Drawing.Point(374, 87)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(739, 516)
        Me.LayoutControlItem6.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem6.TextVisible = False
        '
        'SplitterItem1
        '
        Me.SplitterItem1.AllowHotTrack = True
        Me.SplitterItem1.Location = New System.Drawing.Point(364, 0)
        Me.SplitterItem1.Name = "SplitterItem1"
        Me.SplitterItem1.Size = New System.Drawing.Size(10, 603)
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem3, Me.LayoutControlItem5, Me.LayoutControlItem4, Me.lcBtnPesquisar})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(374, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(739, 87)
        resources.ApplyResources(Me.LayoutControlGroup1, "LayoutControlGroup1")
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.txtConfiguration
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(191, 42)
        resources.ApplyResources(Me.LayoutControlItem3, "LayoutControlItem3")
        Me.LayoutControlItem3.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(123, 13)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.txtKeyFilter
        Me.LayoutControlItem5.Location = New System.Drawing.Point(385, 0)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(174, 42)
        resources.ApplyResources(Me.LayoutControlItem5, "LayoutControlItem5")
        Me.LayoutControlItem5.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(123, 13)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.txtReasonFilter
        Me.LayoutControlItem4.Location = New System.Drawing.Point(191, 0)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(194, 42)
        resources.ApplyResources(Me.LayoutControlItem4, "LayoutControlItem4")
        Me.LayoutControlItem4.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(123, 13)
        '
        'lcBtnPesquisar
        '
        Me.lcBtnPesquisar.Control = Me.btnPesquisar
        Me.lcBtnPesquisar.Location = New System.Drawing.Point(559, 0)
        Me.lcBtnPesquisar.MaxSize = New System.Drawing.Size(156, 42)
        Me.lcBtnPesquisar.MinSize = New System.Drawing.Size(156, 42)
        Me.lcBtnPesquisar.Name = "lcBtnPesquisar"
        Me.lcBtnPesquisar.Size = New System.Drawing.Size(156, 42)
        Me.lcBtnPesquisar.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        resources.ApplyResources(Me.lcBtnPesquisar, "lcBtnPesquisar")
        Me.lcBtnPesquisar.TextLocation = DevExpress.Utils.Locations.Top
        Me.lcBtnPesquisar.TextSize = New System.Drawing.Size(123, 13)
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem7, Me.LayoutControlItem2})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(364, 603)
        resources.ApplyResources(Me.LayoutControlGroup2, "LayoutControlGroup2")
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.grdAudits
        Me.LayoutControlItem7.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(340, 534)
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem7.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.txtShowAccesses
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 534)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(340, 24)
        resources.ApplyResources(Me.LayoutControlItem2, "LayoutControlItem2")
        Me.LayoutControlItem2.TextLocation = DevExpress.Utils.Locations.Top
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'txtImageCollection
        '
        Me.txtImageCollection.ImageStream = CType(resources.GetObject("txtImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.txtImageCollection.InsertGalleryImage("add_16x16.png", "images/actions/add_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/actions/add_16x16.png"), 0)
        Me.txtImageCollection.Images.SetKeyName(0, "add_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("edit_16x16.png", "images/edit/edit_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/edit/edit_16x16.png"), 1)
        Me.txtImageCollection.Images.SetKeyName(1, "edit_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("delete_16x16.png", "images/edit/delete_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/edit/delete_16x16.png"), 2)
        Me.txtImageCollection.Images.SetKeyName(2, "delete_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("show_16x16.png", "images/actions/show_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/actions/show_16x16.png"), 3)
        Me.txtImageCollection.Images.SetKeyName(3, "show_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("print_16x16.png", "images/print/print_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/print/print_16x16.png"), 4)
        Me.txtImageCollection.Images.SetKeyName(4, "print_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("deletelist_16x16.png", "images/actions/deletelist_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/actions/deletelist_16x16.png"), 5)
        Me.txtImageCollection.Images.SetKeyName(5, "deletelist_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("find_16x16.png", "images/find/find_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/find/find_16x16.png"), 6)
        Me.txtImageCollection.Images.SetKeyName(6, "find_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("index_16x16.png", "images/support/index_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/support/index_16x16.png"), 7)
        Me.txtImageCollection.Images.SetKeyName(7, "index_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("mail_16x16.png", "images/mail/mail_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/mail/mail_16x16.png"), 8)
        Me.txtImageCollection.Images.SetKeyName(8, "mail_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("apply_16x16.png", "images/actions/apply_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/actions/apply_16x16.png"), 9)
        Me.txtImageCollection.Images.SetKeyName(9, "apply_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("notes_16x16.png", "images/content/notes_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/content/notes_16x16.png"), 10)
        Me.txtImageCollection.Images.SetKeyName(10, "notes_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("customer_16x16.png", "images/people/customer_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/people/customer_16x16.png"), 11)
        Me.txtImageCollection.Images.SetKeyName(11, "customer_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("employee_16x16.png", "images/people/employee_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/people/employee_16x16.png"), 12)
        Me.txtImageCollection.Images.SetKeyName(12, "employee_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("template_16x16.png", "images/support/template_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/support/template_16x16.png"), 13)
        Me.txtImageCollection.Images.SetKeyName(13, "template_16x16.png")
        Me.txtImageCollection.InsertGalleryImage("deletelist2_16x16.png", "images/actions/deletelist2_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/actions/deletelist2_16x16.png"), 14)
        Me.txtImageCollection.Images.SetKeyName(14, "deletelist2_16x16.png")
        '
        'txtOperations
        '
        Me.txtOperations.ImageStream = CType(resources.GetObject("txtOperations.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.txtOperations.InsertGalleryImage("add_16x16.png", "images/actions/add_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/actions/add_16x16.png"), 0)
        Me.txtOperations.Images.SetKeyName(0, "add_16x16.png")
        Me.txtOperations.InsertGalleryImage("delete_16x16.png", "images/edit/delete_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/edit/delete_16x16.png"), 1)
        Me.txtOperations.Images.SetKeyName(1, "delete_16x16.png")
        Me.txtOperations.InsertGalleryImage("edit_16x16.png", "images/edit/edit_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/edit/edit_16x16.png"), 2)
        Me.txtOperations.Images.SetKeyName(2, "edit_16x16.png")
        '
        'AuditHistory
        '
        Me.txtDefaultToolTipController.SetAllowHtmlText(Me, CType(resources.GetObject("$this.AllowHtmlText"), DevExpress.Utils.DefaultBoolean))
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LayoutControl1)
        Me.Name = "AuditHistory"
        CType(Me.txtImageButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.txtTableLayoutPanel1.ResumeLayout(False)
        Me.txtTableLayoutPanel1.PerformLayout()
        CType(Me.txtIP.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtReason.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMachineName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDomainName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserAccount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKeys.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPanelControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.txtPanelControl.ResumeLayout(False)
        CType(Me.txtShowAccesses.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.grdAudits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdAuditsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTabControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.txtTabControl.ResumeLayout(False)
        Me.tabDiferences2.ResumeLayout(False)
        Me.tabChanges.ResumeLayout(False)
        Me.tabDiferences.ResumeLayout(False)
        CType(Me.txtKeyFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtReasonFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConfiguration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitterItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcBtnPesquisar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOperations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents txtImageCollection As DevExpress.Utils.ImageCollection
    Friend WithEvents txtImageButtons As DevExpress.Utils.ImageCollection
    Friend WithEvents txtShowAccesses As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents txtDefaultToolTipController As DevExpress.Utils.DefaultToolTipController
    Friend WithEvents txtOperations As DevExpress.Utils.ImageCollection
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents txtConfiguration As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents txtReasonFilter As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents grdAudits As DevExpress.XtraGrid.GridControl
    Friend WithEvents grdAuditsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colOperation As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents txtTabControl As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabDiferences2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents txtFlowLayout As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents tabChanges As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents txtTableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtIP As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtReason As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents lblMachineName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtMachineName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblDomainName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtDomainName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblUserAccount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtUserAccount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblKeys As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtKeys As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblIp As DevExpress.XtraEditors.LabelControl
    Friend WithEvents tabDiferences As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents txtPanelControl As DevExpress.XtraEditors.PanelControl
    Friend WithEvents txtData As System.Windows.Forms.WebBrowser
    Friend WithEvents btnPosData As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPreData As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtKeyFilter As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents SplitterItem1 As DevExpress.XtraLayout.SplitterItem
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents btnPesquisar As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lcBtnPesquisar As DevExpress.XtraLayout.LayoutControlItem
End Class
