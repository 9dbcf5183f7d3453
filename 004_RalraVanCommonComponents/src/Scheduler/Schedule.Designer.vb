Namespace Scheduler
Partial Class Schedule
    Inherits DevExpress.XtraEditors.XtraUserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Schedule))
        Dim TimeRuler1 As DevExpress.XtraScheduler.TimeRuler = New DevExpress.XtraScheduler.TimeRuler()
        Dim TimeRuler2 As DevExpress.XtraScheduler.TimeRuler = New DevExpress.XtraScheduler.TimeRuler()
        Dim DockingContainer1 As DevExpress.XtraBars.Docking2010.Views.Tabbed.DockingContainer = New DevExpress.XtraBars.Docking2010.Views.Tabbed.DockingContainer()
        Me.DocumentGroup1 = New DevExpress.XtraBars.Docking2010.Views.Tabbed.DocumentGroup(Me.components)
        Me.dockPanel4Document = New DevExpress.XtraBars.Docking2010.Views.Tabbed.Document(Me.components)
        Me.schedulerControl = New DevExpress.XtraScheduler.SchedulerControl()
        Me.schedulerStorage = New DevExpress.XtraScheduler.SchedulerStorage(Me.components)
        Me.barManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarSubItem1 = New DevExpress.XtraBars.BarSubItem()
        Me.txtMenuAll = New DevExpress.XtraBars.BarButtonItem()
        Me.txtMenuNone = New DevExpress.XtraBars.BarButtonItem()
        Me.txtEmployees = New DevExpress.XtraScheduler.UI.ResourcesCheckedListBoxControl()
        Me.lblView = New DevExpress.XtraEditors.LabelControl()
        Me.lblGroup = New DevExpress.XtraEditors.LabelControl()
        Me.cbGrouping = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cbView = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.dockManager = New DevExpress.XtraBars.Docking.DockManager(Me.components)
        Me.hideContainerLeft = New DevExpress.XtraBars.Docking.AutoHideContainer()
        Me.pnlResponsibilities = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel5_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.txtResponsabilities = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.pnlSectors = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel6_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.txtSectors = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.panelContainer1 = New DevExpress.XtraBars.Docking.DockPanel()
        Me.pnlUsers = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel1_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.grdEmployees = New MyDXGrid()
        Me.grdEmployeesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.cmbUsers = New DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit()
        Me.cmbUsersView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.cmbUnit = New DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit()
        Me.RepositoryItemSearchLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.pnlDate = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel2_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.txtDateNavigator = New DevExpress.XtraScheduler.DateNavigator()
        Me.pnlTypes = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel7_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.txtAreas = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.pnlOptions = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel3_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.txtDescription = New DevExpress.XtraEditors.TextEdit()
        Me.txtSubject = New DevExpress.XtraEditors.TextEdit()
        Me.lblLastSync = New DevExpress.XtraEditors.LabelControl()
        Me.txtRefresh = New DevExpress.XtraEditors.SpinEdit()
        Me.txtSynchProgress = New DevExpress.XtraEditors.ProgressBarControl()
        Me.txtAutoRefresh = New DevExpress.XtraEditors.CheckEdit()
        Me.btnSynchronize = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.labelSubject = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.btnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSaveFilter = New DevExpress.XtraEditors.SimpleButton()
        Me.DockPanel4 = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel4_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.documentManager = New DevExpress.XtraBars.Docking2010.DocumentManager(Me.components)
        Me.TabbedView1 = New DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView(Me.components)
        Me.popupMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.popupMenuResp = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.btnAllResp = New DevExpress.XtraBars.BarButtonItem()
        Me.btnNoneResp = New DevExpress.XtraBars.BarButtonItem()
        Me.barManagerResp = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarDockControl1 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl2 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl3 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl4 = New DevExpress.XtraBars.BarDockControl()
        Me.BarSubItem2 = New DevExpress.XtraBars.BarSubItem()
        Me.popupMenuSector = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.btnAllSector = New DevExpress.XtraBars.BarButtonItem()
        Me.btnNoneSector = New DevExpress.XtraBars.BarButtonItem()
        Me.barManagerSector = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarDockControl5 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl6 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl7 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl8 = New DevExpress.XtraBars.BarDockControl()
        Me.BarSubItem3 = New DevExpress.XtraBars.BarSubItem()
        Me.barManagerArea = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarDockControl9 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl10 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl11 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl12 = New DevExpress.XtraBars.BarDockControl()
        Me.BarSubItem4 = New DevExpress.XtraBars.BarSubItem()
        Me.btnAllArea = New DevExpress.XtraBars.BarButtonItem()
        Me.btnNoneArea = New DevExpress.XtraBars.BarButtonItem()
        Me.popupMenuArea = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.txtStatus_Id = New DevExpress.XtraEditors.LookUpEdit()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.ComboBoxEdit1 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.ComboBoxEdit2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.SimpleButton3 = New DevExpress.XtraEditors.SimpleButton()
        Me.ComboBoxEdit3 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.ComboBoxEdit4 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.SimpleButton4 = New DevExpress.XtraEditors.SimpleButton()
        Me.ComboBoxEdit5 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.ComboBoxEdit6 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.btnFilter = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton6 = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DocumentGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dockPanel4Document, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.schedulerControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.schedulerStorage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.barManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEmployees, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbGrouping.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbView.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dockManager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.hideContainerLeft.SuspendLayout()
        Me.pnlResponsibilities.SuspendLayout()
        Me.DockPanel5_Container.SuspendLayout()
        CType(Me.txtResponsabilities, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSectors.SuspendLayout()
        Me.DockPanel6_Container.SuspendLayout()
        CType(Me.txtSectors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelContainer1.SuspendLayout()
        Me.pnlUsers.SuspendLayout()
        Me.DockPanel1_Container.SuspendLayout()
        CType(Me.grdEmployees, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdEmployeesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbUsersView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbUnit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDate.SuspendLayout()
        Me.DockPanel2_Container.SuspendLayout()
        CType(Me.txtDateNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDateNavigator.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTypes.SuspendLayout()
        Me.DockPanel7_Container.SuspendLayout()
        CType(Me.txtAreas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOptions.SuspendLayout()
        Me.DockPanel3_Container.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.txtDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRefresh.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSynchProgress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAutoRefresh.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        Me.DockPanel4.SuspendLayout()
        Me.DockPanel4_Container.SuspendLayout()
        CType(Me.documentManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TabbedView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupMenuResp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.barManagerResp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupMenuSector, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.barManagerSector, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.barManagerArea, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupMenuArea, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatus_Id.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEdit2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEdit3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEdit4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEdit5.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxEdit6.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DocumentGroup1
        '
        Me.DocumentGroup1.Items.AddRange(New DevExpress.XtraBars.Docking2010.Views.Tabbed.Document() {Me.dockPanel4Document})
        resources.ApplyResources(Me.dockPanel4Document, "dockPanel4Document")
        Me.dockPanel4Document.ControlName = "DockPanel4"
        Me.dockPanel4Document.FloatLocation = New System.Nullable(Of System.Drawing.Point)(New System.Drawing.Point(0, 0))
        Me.dockPanel4Document.FloatSize = New System.Nullable(Of System.Drawing.Size)(New System.Drawing.Size(200, 200))
        Me.dockPanel4Document.Properties.AllowClose = DevExpress.Utils.DefaultBoolean.[False]
        Me.dockPanel4Document.Properties.AllowFloat = DevExpress.Utils.DefaultBoolean.[True]
        Me.dockPanel4Document.Properties.AllowFloatOnDoubleClick = DevExpress.Utils.DefaultBoolean.[True]
        Me.dockPanel4Document.Properties.ShowPinButton = DevExpress.Utils.DefaultBoolean.[True]
        '
        'schedulerControl
        '
        Me.schedulerControl.ActiveViewType = DevExpress.XtraScheduler.SchedulerViewType.WorkWeek
        Me.schedulerControl.DataStorage = Me.schedulerStorage
        resources.ApplyResources(Me.schedulerControl, "schedulerControl")
        Me.schedulerControl.MenuManager = Me.barManager
        Me.schedulerControl.Name = "schedulerControl"
        Me.schedulerControl.OptionsView.ResourceHeaders.Height = 16
        Me.schedulerControl.Start = New Date(2013, 10, 28, 0, 0, 0, 0)
        Me.schedulerControl.Views.DayView.AppointmentDisplayOptions.AppointmentAutoHeight = True
        Me.schedulerControl.Views.DayView.AppointmentDisplayOptions.AppointmentHeight = 25
        Me.schedulerControl.Views.DayView.AppointmentDisplayOptions.ContinueArrowDisplayType = DevExpress.XtraScheduler.AppointmentContinueArrowDisplayType.Arrow
        Me.schedulerControl.Views.DayView.TimeRulers.Add(TimeRuler1)
        Me.schedulerControl.Views.GanttView.Enabled = False
        Me.schedulerControl.Views.WorkWeekView.TimeRulers.Add(TimeRuler2)
        Me.schedulerControl.Views.YearView.UseOptimizedScrolling = False
        '
        'schedulerStorage
        '
        '
        'barManager
        '
        Me.barManager.DockControls.Add(Me.barDockControlTop)
        Me.barManager.DockControls.Add(Me.barDockControlBottom)
        Me.barManager.DockControls.Add(Me.barDockControlLeft)
        Me.barManager.DockControls.Add(Me.barDockControlRight)
        Me.barManager.Form = Me
        Me.barManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarSubItem1, Me.txtMenuAll, Me.txtMenuNone})
        Me.barManager.MaxItemId = 3
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        resources.ApplyResources(Me.barDockControlTop, "barDockControlTop")
        Me.barDockControlTop.Manager = Me.barManager
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        resources.ApplyResources(Me.barDockControlBottom, "barDockControlBottom")
        Me.barDockControlBottom.Manager = Me.barManager
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        resources.ApplyResources(Me.barDockControlLeft, "barDockControlLeft")
        Me.barDockControlLeft.Manager = Me.barManager
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        resources.ApplyResources(Me.barDockControlRight, "barDockControlRight")
        Me.barDockControlRight.Manager = Me.barManager
        '
        'BarSubItem1
        '
        resources.ApplyResources(Me.BarSubItem1, "BarSubItem1")
        Me.BarSubItem1.Id = 0
        Me.BarSubItem1.Name = "BarSubItem1"
        '
        'txtMenuAll
        '
        resources.ApplyResources(Me.txtMenuAll, "txtMenuAll")
        Me.txtMenuAll.Id = 1
        Me.txtMenuAll.Name = "txtMenuAll"
        '
        'txtMenuNone
        '
        resources.ApplyResources(Me.txtMenuNone, "txtMenuNone")
        Me.txtMenuNone.Id = 2
        Me.txtMenuNone.Name = "txtMenuNone"
        '
        'txtEmployees
        '
        Me.txtEmployees.CheckOnClick = True
        resources.ApplyResources(Me.txtEmployees, "txtEmployees")
        Me.txtEmployees.Name = "txtEmployees"
        Me.txtEmployees.SchedulerControl = Me.schedulerControl
        '
        'lblView
        '
        resources.ApplyResources(Me.lblView, "lblView")
        Me.lblView.Name = "lblView"
        '
        'lblGroup
        '
        resources.ApplyResources(Me.lblGroup, "lblGroup")
        Me.lblGroup.Name = "lblGroup"
        '
        'cbGrouping
        '
        resources.ApplyResources(Me.cbGrouping, "cbGrouping")
        Me.cbGrouping.Name = "cbGrouping"
        Me.cbGrouping.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("cbGrouping.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.cbGrouping.Properties.Items.AddRange(New Object() {resources.GetObject("cbGrouping.Properties.Items"), resources.GetObject("cbGrouping.Properties.Items1"), resources.GetObject("cbGrouping.Properties.Items2")})
        Me.cbGrouping.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'cbView
        '
        resources.ApplyResources(Me.cbView, "cbView")
        Me.cbView.Name = "cbView"
        Me.cbView.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("cbView.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.cbView.Properties.Items.AddRange(New Object() {resources.GetObject("cbView.Properties.Items"), resources.GetObject("cbView.Properties.Items1"), resources.GetObject("cbView.Properties.Items2"), resources.GetObject("cbView.Properties.Items3"), resources.GetObject("cbView.Properties.Items4")})
        Me.cbView.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'dockManager
        '
        Me.dockManager.AutoHideContainers.AddRange(New DevExpress.XtraBars.Docking.AutoHideContainer() {Me.hideContainerLeft})
        Me.dockManager.Form = Me
        Me.dockManager.RootPanels.AddRange(New DevExpress.XtraBars.Docking.DockPanel() {Me.panelContainer1, Me.DockPanel4})
        Me.dockManager.TopZIndexControls.AddRange(New String() {"DevExpress.XtraBars.BarDockControl", "DevExpress.XtraBars.StandaloneBarDockControl", "System.Windows.Forms.StatusBar", "System.Windows.Forms.MenuStrip", "System.Windows.Forms.StatusStrip", "DevExpress.XtraBars.Ribbon.RibbonStatusBar", "DevExpress.XtraBars.Ribbon.RibbonControl"})
        '
        'hideContainerLeft
        '
        Me.hideContainerLeft.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.hideContainerLeft.Controls.Add(Me.pnlResponsibilities)
        Me.hideContainerLeft.Controls.Add(Me.pnlSectors)
        Me.hideContainerLeft.Controls.Add(Me.pnlTypes)
        Me.hideContainerLeft.Controls.Add(Me.pnlOptions)
        resources.ApplyResources(Me.hideContainerLeft, "hideContainerLeft")
        Me.hideContainerLeft.Name = "hideContainerLeft"
        '
        'pnlResponsibilities
        '
        Me.pnlResponsibilities.Controls.Add(Me.DockPanel5_Container)
        Me.pnlResponsibilities.Dock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.pnlResponsibilities.FloatVertical = True
        Me.pnlResponsibilities.ID = New System.Guid("2de7d539-dd23-43c0-88a2-fe92bb5fcd95")
        resources.ApplyResources(Me.pnlResponsibilities, "pnlResponsibilities")
        Me.pnlResponsibilities.Name = "pnlResponsibilities"
        Me.pnlResponsibilities.Options.ShowCloseButton = False
        Me.pnlResponsibilities.Options.ShowMaximizeButton = False
        Me.pnlResponsibilities.OriginalSize = New System.Drawing.Size(350, 162)
        Me.pnlResponsibilities.SavedDock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.pnlResponsibilities.SavedIndex = 0
        Me.pnlResponsibilities.Visibility = DevExpress.XtraBars.Docking.DockVisibility.AutoHide
        '
        'DockPanel5_Container
        '
        Me.DockPanel5_Container.Controls.Add(Me.txtResponsabilities)
        resources.ApplyResources(Me.DockPanel5_Container, "DockPanel5_Container")
        Me.DockPanel5_Container.Name = "DockPanel5_Container"
        '
        'txtResponsabilities
        '
        Me.txtResponsabilities.CheckOnClick = True
        resources.ApplyResources(Me.txtResponsabilities, "txtResponsabilities")
        Me.txtResponsabilities.Name = "txtResponsabilities"
        '
        'pnlSectors
        '
        Me.pnlSectors.Controls.Add(Me.DockPanel6_Container)
        Me.pnlSectors.Dock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.pnlSectors.ID = New System.Guid("be015b2a-e2a6-4151-9c36-42c380ab6727")
        resources.ApplyResources(Me.pnlSectors, "pnlSectors")
        Me.pnlSectors.Name = "pnlSectors"
        Me.pnlSectors.Options.ShowCloseButton = False
        Me.pnlSectors.OriginalSize = New System.Drawing.Size(350, 200)
        Me.pnlSectors.SavedDock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.pnlSectors.SavedIndex = 1
        Me.pnlSectors.SavedParent = Me.panelContainer1
        Me.pnlSectors.Visibility = DevExpress.XtraBars.Docking.DockVisibility.AutoHide
        '
        'DockPanel6_Container
        '
        Me.DockPanel6_Container.Controls.Add(Me.txtSectors)
        resources.ApplyResources(Me.DockPanel6_Container, "DockPanel6_Container")
        Me.DockPanel6_Container.Name = "DockPanel6_Container"
        '
        'txtSectors
        '
        Me.txtSectors.CheckOnClick = True
        resources.ApplyResources(Me.txtSectors, "txtSectors")
        Me.txtSectors.Name = "txtSectors"
        '
        'panelContainer1
        '
        Me.panelContainer1.Controls.Add(Me.pnlUsers)
        Me.panelContainer1.Controls.Add(Me.pnlDate)
        Me.panelContainer1.Dock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.panelContainer1.ID = New System.Guid("664ccfee-4661-47ce-88fd-670f8560237e")
        resources.ApplyResources(Me.panelContainer1, "panelContainer1")
        Me.panelContainer1.Name = "panelContainer1"
        Me.panelContainer1.OriginalSize = New System.Drawing.Size(254, 200)
        '
        'pnlUsers
        '
        Me.pnlUsers.Controls.Add(Me.DockPanel1_Container)
        Me.pnlUsers.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.pnlUsers.ID = New System.Guid("bb5ec82c-b7bb-4e87-8331-52fa6269f6cb")
        resources.ApplyResources(Me.pnlUsers, "pnlUsers")
        Me.pnlUsers.Name = "pnlUsers"
        Me.pnlUsers.Options.ShowCloseButton = False
        Me.pnlUsers.Options.ShowMaximizeButton = False
        Me.pnlUsers.OriginalSize = New System.Drawing.Size(254, 196)
        '
        'DockPanel1_Container
        '
        Me.DockPanel1_Container.Controls.Add(Me.grdEmployees)
        Me.DockPanel1_Container.Controls.Add(Me.txtEmployees)
        resources.ApplyResources(Me.DockPanel1_Container, "DockPanel1_Container")
        Me.DockPanel1_Container.Name = "DockPanel1_Container"
        '
        'grdEmployees
        '
        Me.grdEmployees.AllowDelete = False
        Me.grdEmployees.AllowFilter = False
        Me.grdEmployees.AllowGroup = False
        Me.grdEmployees.AllowNew = False
        Me.grdEmployees.AllowSummaries = False
        Me.grdEmployees.AllowUpdate = False
        resources.ApplyResources(Me.grdEmployees, "grdEmployees")
        Me.grdEmployees.EnableAppearanceHotTrackedRow = True
        Me.grdEmployees.EntradaId = ""
        Me.grdEmployees.HasAdvancedFilters = True
        Me.grdEmployees.HasColumnsAutoWidth = False
        Me.grdEmployees.HasContextMenu = False
        Me.grdEmployees.HasRowFilter = False
        Me.grdEmployees.MainView = Me.grdEmployeesView
        Me.grdEmployees.Name = "grdEmployees"
        Me.grdEmployees.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.cmbUsers, Me.cmbUnit})
        Me.grdEmployees.ShowConditionalFormattingItem = True
        Me.grdEmployees.ShowFindPanel = True
        Me.grdEmployees.ShowGroupSummaryEditorItem = True
        Me.grdEmployees.ShowIndicator = False
        Me.grdEmployees.ShowScrollbarAnnotations = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdEmployees.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdEmployees.StConnection = ""
        Me.grdEmployees.UtilizadorId = 0
        Me.grdEmployees.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdEmployeesView})
        '
        'grdEmployeesView
        '
        Me.grdEmployeesView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus
        Me.grdEmployeesView.GridControl = Me.grdEmployees
        Me.grdEmployeesView.Name = "grdEmployeesView"
        Me.grdEmployeesView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdEmployeesView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdEmployeesView.OptionsFind.AlwaysVisible = True
        Me.grdEmployeesView.OptionsFind.Behavior = DevExpress.XtraEditors.FindPanelBehavior.Search
        Me.grdEmployeesView.OptionsFind.FindPanelLocation = DevExpress.XtraGrid.Views.Grid.GridFindPanelLocation.Panel
        Me.grdEmployeesView.OptionsMenu.ShowConditionalFormattingItem = True
        Me.grdEmployeesView.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.grdEmployeesView.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdEmployeesView.OptionsScrollAnnotations.ShowErrors = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdEmployeesView.OptionsScrollAnnotations.ShowFocusedRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdEmployeesView.OptionsScrollAnnotations.ShowSelectedRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdEmployeesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.grdEmployeesView.OptionsSelection.MultiSelect = True
        Me.grdEmployeesView.OptionsView.ColumnAutoWidth = False
        Me.grdEmployeesView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.grdEmployeesView.OptionsView.RowAutoHeight = True
        Me.grdEmployeesView.OptionsView.ShowGroupPanel = False
        Me.grdEmployeesView.OptionsView.ShowIndicator = False
        Me.grdEmployeesView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdEmployeesView.RowHeight = 24
        '
        'cmbUsers
        '
        resources.ApplyResources(Me.cmbUsers, "cmbUsers")
        Me.cmbUsers.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("cmbUsers.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.cmbUsers.Name = "cmbUsers"
        Me.cmbUsers.PopupView = Me.cmbUsersView
        '
        'cmbUsersView
        '
        Me.cmbUsersView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.cmbUsersView.Name = "cmbUsersView"
        Me.cmbUsersView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.cmbUsersView.OptionsView.ShowGroupPanel = False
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
        Me.RepositoryItemSearchLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.RepositoryItemSearchLookUpEdit1View.Name = "RepositoryItemSearchLookUpEdit1View"
        Me.RepositoryItemSearchLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.RepositoryItemSearchLookUpEdit1View.OptionsView.ShowGroupPanel = False
        '
        'pnlDate
        '
        Me.pnlDate.Controls.Add(Me.DockPanel2_Container)
        Me.pnlDate.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.pnlDate.FloatVertical = True
        Me.pnlDate.ID = New System.Guid("39a2cccf-7fc4-4968-a93c-4156a7054565")
        resources.ApplyResources(Me.pnlDate, "pnlDate")
        Me.pnlDate.Name = "pnlDate"
        Me.pnlDate.Options.ShowCloseButton = False
        Me.pnlDate.Options.ShowMaximizeButton = False
        Me.pnlDate.OriginalSize = New System.Drawing.Size(254, 169)
        '
        'DockPanel2_Container
        '
        Me.DockPanel2_Container.Controls.Add(Me.txtDateNavigator)
        resources.ApplyResources(Me.DockPanel2_Container, "DockPanel2_Container")
        Me.DockPanel2_Container.Name = "DockPanel2_Container"
        '
        'txtDateNavigator
        '
        Me.txtDateNavigator.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("txtDateNavigator.CalendarTimeProperties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.txtDateNavigator.CellPadding = New System.Windows.Forms.Padding(2)
        Me.txtDateNavigator.DateTime = New Date(2013, 10, 28, 0, 0, 0, 0)
        resources.ApplyResources(Me.txtDateNavigator, "txtDateNavigator")
        Me.txtDateNavigator.FirstDayOfWeek = System.DayOfWeek.Sunday
        Me.txtDateNavigator.Name = "txtDateNavigator"
        Me.txtDateNavigator.SchedulerControl = Me.schedulerControl
        '
        'pnlTypes
        '
        Me.pnlTypes.Controls.Add(Me.DockPanel7_Container)
        Me.pnlTypes.Dock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.pnlTypes.ID = New System.Guid("93b18c9a-0dcd-4acc-a984-5346c621702b")
        resources.ApplyResources(Me.pnlTypes, "pnlTypes")
        Me.pnlTypes.Name = "pnlTypes"
        Me.pnlTypes.OriginalSize = New System.Drawing.Size(350, 200)
        Me.pnlTypes.SavedDock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.pnlTypes.SavedIndex = 0
        Me.pnlTypes.Visibility = DevExpress.XtraBars.Docking.DockVisibility.AutoHide
        '
        'DockPanel7_Container
        '
        Me.DockPanel7_Container.Controls.Add(Me.txtAreas)
        resources.ApplyResources(Me.DockPanel7_Container, "DockPanel7_Container")
        Me.DockPanel7_Container.Name = "DockPanel7_Container"
        '
        'txtAreas
        '
        Me.txtAreas.CheckOnClick = True
        resources.ApplyResources(Me.txtAreas, "txtAreas")
        Me.txtAreas.Name = "txtAreas"
        '
        'pnlOptions
        '
        Me.pnlOptions.Controls.Add(Me.DockPanel3_Container)
        Me.pnlOptions.Dock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.pnlOptions.ID = New System.Guid("9f8652fe-4f1e-4452-8ed9-b7d5ade4e86b")
        resources.ApplyResources(Me.pnlOptions, "pnlOptions")
        Me.pnlOptions.Name = "pnlOptions"
        Me.pnlOptions.Options.ShowCloseButton = False
        Me.pnlOptions.OriginalSize = New System.Drawing.Size(300, 300)
        Me.pnlOptions.SavedDock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.pnlOptions.SavedIndex = 1
        Me.pnlOptions.SavedParent = Me.panelContainer1
        Me.pnlOptions.Visibility = DevExpress.XtraBars.Docking.DockVisibility.AutoHide
        '
        'DockPanel3_Container
        '
        Me.DockPanel3_Container.Controls.Add(Me.GroupControl2)
        Me.DockPanel3_Container.Controls.Add(Me.GroupControl1)
        resources.ApplyResources(Me.DockPanel3_Container, "DockPanel3_Container")
        Me.DockPanel3_Container.Name = "DockPanel3_Container"
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.lblView)
        Me.GroupControl2.Controls.Add(Me.lblLastSync)
        Me.GroupControl2.Controls.Add(Me.cbView)
        Me.GroupControl2.Controls.Add(Me.txtRefresh)
        Me.GroupControl2.Controls.Add(Me.cbGrouping)
        Me.GroupControl2.Controls.Add(Me.txtSynchProgress)
        Me.GroupControl2.Controls.Add(Me.txtAutoRefresh)
        Me.GroupControl2.Controls.Add(Me.btnSynchronize)
        Me.GroupControl2.Controls.Add(Me.lblGroup)
        resources.ApplyResources(Me.GroupControl2, "GroupControl2")
        Me.GroupControl2.Name = "GroupControl2"
        '
        'txtDescription
        '
        resources.ApplyResources(Me.txtDescription, "txtDescription")
        Me.txtDescription.Name = "txtDescription"
        '
        'txtSubject
        '
        resources.ApplyResources(Me.txtSubject, "txtSubject")
        Me.txtSubject.Name = "txtSubject"
        '
        'lblLastSync
        '
        resources.ApplyResources(Me.lblLastSync, "lblLastSync")
        Me.lblLastSync.Name = "lblLastSync"
        '
        'txtRefresh
        '
        resources.ApplyResources(Me.txtRefresh, "txtRefresh")
        Me.txtRefresh.Name = "txtRefresh"
        Me.txtRefresh.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("txtRefresh.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.txtRefresh.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.[Default]
        Me.txtRefresh.Properties.IsFloatValue = False
        Me.txtRefresh.Properties.Mask.EditMask = resources.GetString("txtRefresh.Properties.Mask.EditMask")
        Me.txtRefresh.Properties.MaxValue = New Decimal(New Integer() {99, 0, 0, 0})
        Me.txtRefresh.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtRefresh.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'txtSynchProgress
        '
        resources.ApplyResources(Me.txtSynchProgress, "txtSynchProgress")
        Me.txtSynchProgress.MenuManager = Me.barManager
        Me.txtSynchProgress.Name = "txtSynchProgress"
        Me.txtSynchProgress.Properties.ShowTitle = True
        '
        'txtAutoRefresh
        '
        resources.ApplyResources(Me.txtAutoRefresh, "txtAutoRefresh")
        Me.txtAutoRefresh.Name = "txtAutoRefresh"
        Me.txtAutoRefresh.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.txtAutoRefresh.Properties.Caption = resources.GetString("txtAutoRefresh.Properties.Caption")
        '
        'btnSynchronize
        '
        Me.btnSynchronize.ImageOptions.Image = CType(resources.GetObject("btnSynchronize.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSynchronize.ImageOptions.ImageIndex = CType(resources.GetObject("btnSynchronize.ImageOptions.ImageIndex"), Integer)
        resources.ApplyResources(Me.btnSynchronize, "btnSynchronize")
        Me.btnSynchronize.Name = "btnSynchronize"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.labelSubject)
        Me.GroupControl1.Controls.Add(Me.txtDescription)
        Me.GroupControl1.Controls.Add(Me.LabelControl8)
        Me.GroupControl1.Controls.Add(Me.txtSubject)
        Me.GroupControl1.Controls.Add(Me.btnRefresh)
        Me.GroupControl1.Controls.Add(Me.btnSaveFilter)
        resources.ApplyResources(Me.GroupControl1, "GroupControl1")
        Me.GroupControl1.Name = "GroupControl1"
        '
        'labelSubject
        '
        resources.ApplyResources(Me.labelSubject, "labelSubject")
        Me.labelSubject.Name = "labelSubject"
        '
        'LabelControl8
        '
        resources.ApplyResources(Me.LabelControl8, "LabelControl8")
        Me.LabelControl8.Name = "LabelControl8"
        '
        'btnRefresh
        '
        Me.btnRefresh.ImageOptions.Image = CType(resources.GetObject("btnRefresh.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageOptions.ImageIndex = CType(resources.GetObject("btnRefresh.ImageOptions.ImageIndex"), Integer)
        resources.ApplyResources(Me.btnRefresh, "btnRefresh")
        Me.btnRefresh.Name = "btnRefresh"
        '
        'btnSaveFilter
        '
        Me.btnSaveFilter.ImageOptions.Image = CType(resources.GetObject("btnSaveFilter.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSaveFilter.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btnSaveFilter.ImageOptions.ImageToTextIndent = 0
        resources.ApplyResources(Me.btnSaveFilter, "btnSaveFilter")
        Me.btnSaveFilter.Name = "btnSaveFilter"
        '
        'DockPanel4
        '
        Me.DockPanel4.Controls.Add(Me.DockPanel4_Container)
        Me.DockPanel4.DockedAsTabbedDocument = True
        Me.DockPanel4.ID = New System.Guid("16793350-f89e-4fa3-bcec-b65427287733")
        Me.DockPanel4.Name = "DockPanel4"
        Me.DockPanel4.Options.ShowCloseButton = False
        Me.DockPanel4.OriginalSize = New System.Drawing.Size(300, 300)
        resources.ApplyResources(Me.DockPanel4, "DockPanel4")
        '
        'DockPanel4_Container
        '
        Me.DockPanel4_Container.Controls.Add(Me.schedulerControl)
        resources.ApplyResources(Me.DockPanel4_Container, "DockPanel4_Container")
        Me.DockPanel4_Container.Name = "DockPanel4_Container"
        '
        'documentManager
        '
        Me.documentManager.ContainerControl = Me
        Me.documentManager.View = Me.TabbedView1
        Me.documentManager.ViewCollection.AddRange(New DevExpress.XtraBars.Docking2010.Views.BaseView() {Me.TabbedView1})
        '
        'TabbedView1
        '
        Me.TabbedView1.DocumentGroups.AddRange(New DevExpress.XtraBars.Docking2010.Views.Tabbed.DocumentGroup() {Me.DocumentGroup1})
        Me.TabbedView1.Documents.AddRange(New DevExpress.XtraBars.Docking2010.Views.BaseDocument() {Me.dockPanel4Document})
        DockingContainer1.Element = Me.DocumentGroup1
        Me.TabbedView1.RootContainer.Nodes.AddRange(New DevExpress.XtraBars.Docking2010.Views.Tabbed.DockingContainer() {DockingContainer1})
        '
        'popupMenu
        '
        Me.popupMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.txtMenuAll), New DevExpress.XtraBars.LinkPersistInfo(Me.txtMenuNone)})
        Me.popupMenu.Manager = Me.barManager
        Me.popupMenu.Name = "popupMenu"
        '
        'popupMenuResp
        '
        Me.popupMenuResp.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btnAllResp), New DevExpress.XtraBars.LinkPersistInfo(Me.btnNoneResp)})
        Me.popupMenuResp.Manager = Me.barManagerResp
        Me.popupMenuResp.Name = "popupMenuResp"
        '
        'btnAllResp
        '
        resources.ApplyResources(Me.btnAllResp, "btnAllResp")
        Me.btnAllResp.Id = 1
        Me.btnAllResp.Name = "btnAllResp"
        '
        'btnNoneResp
        '
        resources.ApplyResources(Me.btnNoneResp, "btnNoneResp")
        Me.btnNoneResp.Id = 2
        Me.btnNoneResp.Name = "btnNoneResp"
        '
        'barManagerResp
        '
        Me.barManagerResp.DockControls.Add(Me.BarDockControl1)
        Me.barManagerResp.DockControls.Add(Me.BarDockControl2)
        Me.barManagerResp.DockControls.Add(Me.BarDockControl3)
        Me.barManagerResp.DockControls.Add(Me.BarDockControl4)
        Me.barManagerResp.Form = Me
        Me.barManagerResp.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarSubItem2, Me.btnAllResp, Me.btnNoneResp})
        Me.barManagerResp.MaxItemId = 3
        '
        'BarDockControl1
        '
        Me.BarDockControl1.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl1, "BarDockControl1")
        Me.BarDockControl1.Manager = Me.barManagerResp
        '
        'BarDockControl2
        '
        Me.BarDockControl2.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl2, "BarDockControl2")
        Me.BarDockControl2.Manager = Me.barManagerResp
        '
        'BarDockControl3
        '
        Me.BarDockControl3.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl3, "BarDockControl3")
        Me.BarDockControl3.Manager = Me.barManagerResp
        '
        'BarDockControl4
        '
        Me.BarDockControl4.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl4, "BarDockControl4")
        Me.BarDockControl4.Manager = Me.barManagerResp
        '
        'BarSubItem2
        '
        resources.ApplyResources(Me.BarSubItem2, "BarSubItem2")
        Me.BarSubItem2.Id = 0
        Me.BarSubItem2.Name = "BarSubItem2"
        '
        'popupMenuSector
        '
        Me.popupMenuSector.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btnAllSector), New DevExpress.XtraBars.LinkPersistInfo(Me.btnNoneSector)})
        Me.popupMenuSector.Manager = Me.barManagerSector
        Me.popupMenuSector.Name = "popupMenuSector"
        '
        'btnAllSector
        '
        resources.ApplyResources(Me.btnAllSector, "btnAllSector")
        Me.btnAllSector.Id = 1
        Me.btnAllSector.Name = "btnAllSector"
        '
        'btnNoneSector
        '
        resources.ApplyResources(Me.btnNoneSector, "btnNoneSector")
        Me.btnNoneSector.Id = 2
        Me.btnNoneSector.Name = "btnNoneSector"
        '
        'barManagerSector
        '
        Me.barManagerSector.DockControls.Add(Me.BarDockControl5)
        Me.barManagerSector.DockControls.Add(Me.BarDockControl6)
        Me.barManagerSector.DockControls.Add(Me.BarDockControl7)
        Me.barManagerSector.DockControls.Add(Me.BarDockControl8)
        Me.barManagerSector.Form = Me
        Me.barManagerSector.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarSubItem3, Me.btnAllSector, Me.btnNoneSector})
        Me.barManagerSector.MaxItemId = 3
        '
        'BarDockControl5
        '
        Me.BarDockControl5.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl5, "BarDockControl5")
        Me.BarDockControl5.Manager = Me.barManagerSector
        '
        'BarDockControl6
        '
        Me.BarDockControl6.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl6, "BarDockControl6")
        Me.BarDockControl6.Manager = Me.barManagerSector
        '
        'BarDockControl7
        '
        Me.BarDockControl7.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl7, "BarDockControl7")
        Me.BarDockControl7.Manager = Me.barManagerSector
        '
        'BarDockControl8
        '
        Me.BarDockControl8.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl8, "BarDockControl8")
        Me.BarDockControl8.Manager = Me.barManagerSector
        '
        'BarSubItem3
        '
        resources.ApplyResources(Me.BarSubItem3, "BarSubItem3")
        Me.BarSubItem3.Id = 0
        Me.BarSubItem3.Name = "BarSubItem3"
        '
        'barManagerArea
        '
        Me.barManagerArea.DockControls.Add(Me.BarDockControl9)
        Me.barManagerArea.DockControls.Add(Me.BarDockControl10)
        Me.barManagerArea.DockControls.Add(Me.BarDockControl11)
        Me.barManagerArea.DockControls.Add(Me.BarDockControl12)
        Me.barManagerArea.Form = Me
        Me.barManagerArea.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarSubItem4, Me.btnAllArea, Me.btnNoneArea})
        Me.barManagerArea.MaxItemId = 3
        '
        'BarDockControl9
        '
        Me.BarDockControl9.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl9, "BarDockControl9")
        Me.BarDockControl9.Manager = Me.barManagerArea
        '
        'BarDockControl10
        '
        Me.BarDockControl10.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl10, "BarDockControl10")
        Me.BarDockControl10.Manager = Me.barManagerArea
        '
        'BarDockControl11
        '
        Me.BarDockControl11.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl11, "BarDockControl11")
        Me.BarDockControl11.Manager = Me.barManagerArea
        '
        'BarDockControl12
        '
        Me.BarDockControl12.CausesValidation = False
        resources.ApplyResources(Me.BarDockControl12, "BarDockControl12")
        Me.BarDockControl12.Manager = Me.barManagerArea
        '
        'BarSubItem4
        '
        resources.ApplyResources(Me.BarSubItem4, "BarSubItem4")
        Me.BarSubItem4.Id = 0
        Me.BarSubItem4.Name = "BarSubItem4"
        '
        'btnAllArea
        '
        resources.ApplyResources(Me.btnAllArea, "btnAllArea")
        Me.btnAllArea.Id = 1
        Me.btnAllArea.Name = "btnAllArea"
        '
        'btnNoneArea
        '
        resources.ApplyResources(Me.btnNoneArea, "btnNoneArea")
        Me.btnNoneArea.Id = 2
        Me.btnNoneArea.Name = "btnNoneArea"
        '
        'popupMenuArea
        '
        Me.popupMenuArea.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btnAllArea), New DevExpress.XtraBars.LinkPersistInfo(Me.btnNoneArea)})
        Me.popupMenuArea.Manager = Me.barManagerArea
        Me.popupMenuArea.Name = "popupMenuArea"
        '
        'SimpleButton1
        '
        Me.SimpleButton1.ImageOptions.Image = CType(resources.GetObject("SimpleButton1.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton1.ImageOptions.ImageIndex = CType(resources.GetObject("SimpleButton1.ImageOptions.ImageIndex"), Integer)
        resources.ApplyResources(Me.SimpleButton1, "SimpleButton1")
        Me.SimpleButton1.Name = "SimpleButton1"
        '
        'txtStatus_Id
        '
        resources.ApplyResources(Me.txtStatus_Id, "txtStatus_Id")
        Me.txtStatus_Id.Name = "txtStatus_Id"
        Me.txtStatus_Id.Properties.BestFitMode = DevExpress.XtraEditors.Controls.BestFitMode.BestFitResizePopup
        Me.txtStatus_Id.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("txtStatus_Id.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.txtStatus_Id.Properties.CloseUpKey = New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.F12)
        Me.txtStatus_Id.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("txtStatus_Id.Properties.Columns"), resources.GetString("txtStatus_Id.Properties.Columns1")), New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("txtStatus_Id.Properties.Columns2"), resources.GetString("txtStatus_Id.Properties.Columns3"))})
        Me.txtStatus_Id.Properties.NullText = resources.GetString("txtStatus_Id.Properties.NullText")
        '
        'SimpleButton2
        '
        Me.SimpleButton2.ImageOptions.Image = CType(resources.GetObject("SimpleButton2.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton2.ImageOptions.ImageIndex = CType(resources.GetObject("SimpleButton2.ImageOptions.ImageIndex"), Integer)
        resources.ApplyResources(Me.SimpleButton2, "SimpleButton2")
        Me.SimpleButton2.Name = "SimpleButton2"
        '
        'ComboBoxEdit1
        '
        resources.ApplyResources(Me.ComboBoxEdit1, "ComboBoxEdit1")
        Me.ComboBoxEdit1.Name = "ComboBoxEdit1"
        Me.ComboBoxEdit1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("ComboBoxEdit1.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ComboBoxEdit1.Properties.Items.AddRange(New Object() {resources.GetObject("ComboBoxEdit1.Properties.Items"), resources.GetObject("ComboBoxEdit1.Properties.Items1"), resources.GetObject("ComboBoxEdit1.Properties.Items2")})
        Me.ComboBoxEdit1.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'LabelControl1
        '
        resources.ApplyResources(Me.LabelControl1, "LabelControl1")
        Me.LabelControl1.Name = "LabelControl1"
        '
        'ComboBoxEdit2
        '
        resources.ApplyResources(Me.ComboBoxEdit2, "ComboBoxEdit2")
        Me.ComboBoxEdit2.Name = "ComboBoxEdit2"
        Me.ComboBoxEdit2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("ComboBoxEdit2.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ComboBoxEdit2.Properties.Items.AddRange(New Object() {resources.GetObject("ComboBoxEdit2.Properties.Items"), resources.GetObject("ComboBoxEdit2.Properties.Items1"), resources.GetObject("ComboBoxEdit2.Properties.Items2"), resources.GetObject("ComboBoxEdit2.Properties.Items3"), resources.GetObject("ComboBoxEdit2.Properties.Items4")})
        Me.ComboBoxEdit2.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'LabelControl2
        '
        resources.ApplyResources(Me.LabelControl2, "LabelControl2")
        Me.LabelControl2.Name = "LabelControl2"
        '
        'SimpleButton3
        '
        Me.SimpleButton3.ImageOptions.Image = CType(resources.GetObject("SimpleButton3.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton3.ImageOptions.ImageIndex = CType(resources.GetObject("SimpleButton3.ImageOptions.ImageIndex"), Integer)
        resources.ApplyResources(Me.SimpleButton3, "SimpleButton3")
        Me.SimpleButton3.Name = "SimpleButton3"
        '
        'ComboBoxEdit3
        '
        resources.ApplyResources(Me.ComboBoxEdit3, "ComboBoxEdit3")
        Me.ComboBoxEdit3.Name = "ComboBoxEdit3"
        Me.ComboBoxEdit3.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("ComboBoxEdit3.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ComboBoxEdit3.Properties.Items.AddRange(New Object() {resources.GetObject("ComboBoxEdit3.Properties.Items"), resources.GetObject("ComboBoxEdit3.Properties.Items1"), resources.GetObject("ComboBoxEdit3.Properties.Items2")})
        Me.ComboBoxEdit3.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'LabelControl3
        '
        resources.ApplyResources(Me.LabelControl3, "LabelControl3")
        Me.LabelControl3.Name = "LabelControl3"
        '
        'ComboBoxEdit4
        '
        resources.ApplyResources(Me.ComboBoxEdit4, "ComboBoxEdit4")
        Me.ComboBoxEdit4.Name = "ComboBoxEdit4"
        Me.ComboBoxEdit4.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("ComboBoxEdit4.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ComboBoxEdit4.Properties.Items.AddRange(New Object() {resources.GetObject("ComboBoxEdit4.Properties.Items"), resources.GetObject("ComboBoxEdit4.Properties.Items1"), resources.GetObject("ComboBoxEdit4.Properties.Items2"), resources.GetObject("ComboBoxEdit4.Properties.Items3"), resources.GetObject("ComboBoxEdit4.Properties.Items4")})
        Me.ComboBoxEdit4.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'LabelControl4
        '
        resources.ApplyResources(Me.LabelControl4, "LabelControl4")
        Me.LabelControl4.Name = "LabelControl4"
        '
        'SimpleButton4
        '
        Me.SimpleButton4.ImageOptions.Image = CType(resources.GetObject("SimpleButton4.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton4.ImageOptions.ImageIndex = CType(resources.GetObject("SimpleButton4.ImageOptions.ImageIndex"), Integer)
        resources.ApplyResources(Me.SimpleButton4, "SimpleButton4")
        Me.SimpleButton4.Name = "SimpleButton4"
        '
        'ComboBoxEdit5
        '
        resources.ApplyResources(Me.ComboBoxEdit5, "ComboBoxEdit5")
        Me.ComboBoxEdit5.Name = "ComboBoxEdit5"
        Me.ComboBoxEdit5.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("ComboBoxEdit5.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ComboBoxEdit5.Properties.Items.AddRange(New Object() {resources.GetObject("ComboBoxEdit5.Properties.Items"), resources.GetObject("ComboBoxEdit5.Properties.Items1"), resources.GetObject("ComboBoxEdit5.Properties.Items2")})
        Me.ComboBoxEdit5.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'LabelControl5
        '
        resources.ApplyResources(Me.LabelControl5, "LabelControl5")
        Me.LabelControl5.Name = "LabelControl5"
        '
        'ComboBoxEdit6
        '
        resources.ApplyResources(Me.ComboBoxEdit6, "ComboBoxEdit6")
        Me.ComboBoxEdit6.Name = "ComboBoxEdit6"
        Me.ComboBoxEdit6.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("ComboBoxEdit6.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ComboBoxEdit6.Properties.Items.AddRange(New Object() {resources.GetObject("ComboBoxEdit6.Properties.Items"), resources.GetObject("ComboBoxEdit6.Properties.Items1"), resources.GetObject("ComboBoxEdit6.Properties.Items2"), resources.GetObject("ComboBoxEdit6.Properties.Items3"), resources.GetObject("ComboBoxEdit6.Properties.Items4")})
        Me.ComboBoxEdit6.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'LabelControl6
        '
        resources.ApplyResources(Me.LabelControl6, "LabelControl6")
        Me.LabelControl6.Name = "LabelControl6"
        '
        'btnFilter
        '
        Me.btnFilter.ImageOptions.Image = CType(resources.GetObject("btnFilter.ImageOptions.Image"), System.Drawing.Image)
        Me.btnFilter.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btnFilter.ImageOptions.ImageToTextIndent = 0
        resources.ApplyResources(Me.btnFilter, "btnFilter")
        Me.btnFilter.Name = "btnFilter"
        '
        'SimpleButton6
        '
        Me.SimpleButton6.ImageOptions.Image = CType(resources.GetObject("SimpleButton6.ImageOptions.Image"), System.Drawing.Image)
        Me.SimpleButton6.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.SimpleButton6.ImageOptions.ImageToTextIndent = 0
        resources.ApplyResources(Me.SimpleButton6, "SimpleButton6")
        Me.SimpleButton6.Name = "SimpleButton6"
        '
        'Schedule
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CausesValidation = False
        Me.Controls.Add(Me.panelContainer1)
        Me.Controls.Add(Me.hideContainerLeft)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Controls.Add(Me.BarDockControl3)
        Me.Controls.Add(Me.BarDockControl4)
        Me.Controls.Add(Me.BarDockControl2)
        Me.Controls.Add(Me.BarDockControl1)
        Me.Controls.Add(Me.BarDockControl7)
        Me.Controls.Add(Me.BarDockControl8)
        Me.Controls.Add(Me.BarDockControl6)
        Me.Controls.Add(Me.BarDockControl5)
        Me.Controls.Add(Me.BarDockControl11)
        Me.Controls.Add(Me.BarDockControl12)
        Me.Controls.Add(Me.BarDockControl10)
        Me.Controls.Add(Me.BarDockControl9)
        Me.Name = "Schedule"
        CType(Me.DocumentGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dockPanel4Document, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.schedulerControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.schedulerStorage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.barManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEmployees, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbGrouping.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbView.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dockManager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.hideContainerLeft.ResumeLayout(False)
        Me.pnlResponsibilities.ResumeLayout(False)
        Me.DockPanel5_Container.ResumeLayout(False)
        CType(Me.txtResponsabilities, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSectors.ResumeLayout(False)
        Me.DockPanel6_Container.ResumeLayout(False)
        CType(Me.txtSectors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelContainer1.ResumeLayout(False)
        Me.pnlUsers.ResumeLayout(False)
        Me.DockPanel1_Container.ResumeLayout(False)
        CType(Me.grdEmployees, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdEmployeesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbUsersView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbUnit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDate.ResumeLayout(False)
        Me.DockPanel2_Container.ResumeLayout(False)
        CType(Me.txtDateNavigator.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDateNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTypes.ResumeLayout(False)
        Me.DockPanel7_Container.ResumeLayout(False)
        CType(Me.txtAreas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOptions.ResumeLayout(False)
        Me.DockPanel3_Container.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.txtDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRefresh.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSynchProgress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAutoRefresh.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.DockPanel4.ResumeLayout(False)
        Me.DockPanel4_Container.ResumeLayout(False)
        CType(Me.documentManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabbedView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupMenuResp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.barManagerResp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupMenuSector, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.barManagerSector, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.barManagerArea, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupMenuArea, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatus_Id.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEdit2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEdit3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEdit4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEdit5.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxEdit6.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
