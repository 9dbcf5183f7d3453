Namespace Scheduler
Partial Class Schedule
    Inherits DevExpress.XtraEditors.XtraUserControl

    Friend WithEvents schedulerControl As DevExpress.XtraScheduler.SchedulerControl
    Friend WithEvents schedulerStorage As DevExpress.XtraScheduler.SchedulerStorage
    Friend WithEvents txtEmployees As DevExpress.XtraScheduler.UI.ResourcesCheckedListBoxControl
    Private WithEvents lblView As DevExpress.XtraEditors.LabelControl
    Private WithEvents lblGroup As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cbGrouping As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cbView As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents dockManager As DevExpress.XtraBars.Docking.DockManager
    Friend WithEvents pnlOptions As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents DockPanel3_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents pnlDate As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents DockPanel2_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents pnlUsers As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents DockPanel1_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents DockPanel4 As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents DockPanel4_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents documentManager As DevExpress.XtraBars.Docking2010.DocumentManager
    Friend WithEvents TabbedView1 As DevExpress.XtraBars.Docking2010.Views.Tabbed.TabbedView
    Friend WithEvents DocumentGroup1 As DevExpress.XtraBars.Docking2010.Views.Tabbed.DocumentGroup
    Friend WithEvents dockPanel4Document As DevExpress.XtraBars.Docking2010.Views.Tabbed.Document
    Friend WithEvents barManager As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarSubItem1 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents txtMenuAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents txtMenuNone As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents popupMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents pnlResponsibilities As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents DockPanel5_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents txtResponsabilities As DevExpress.XtraEditors.CheckedListBoxControl
    Private WithEvents btnSynchronize As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtSynchProgress As DevExpress.XtraEditors.ProgressBarControl
    Private WithEvents lblLastSync As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BarDockControl1 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl2 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl3 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl4 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents popupMenuResp As DevExpress.XtraBars.PopupMenu
    Friend WithEvents btnAllResp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnNoneResp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barManagerResp As DevExpress.XtraBars.BarManager
    Friend WithEvents BarSubItem2 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents panelContainer1 As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents hideContainerLeft As DevExpress.XtraBars.Docking.AutoHideContainer
    Friend WithEvents txtSectors As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents pnlSectors As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents DockPanel6_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents BarDockControl5 As DevExpress.XtraBars.BarDockControl
End Class
End Namespace
