Namespace Scheduler
Partial Class Schedule
    Inherits DevExpress.XtraEditors.XtraUserControl

    Friend WithEvents BarDockControl6 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl7 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl8 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents popupMenuSector As DevExpress.XtraBars.PopupMenu
    Friend WithEvents btnAllSector As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnNoneSector As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barManagerSector As DevExpress.XtraBars.BarManager
    Friend WithEvents BarSubItem3 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents pnlTypes As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents DockPanel7_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents txtAreas As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents BarDockControl9 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl10 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl11 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl12 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barManagerArea As DevExpress.XtraBars.BarManager
    Friend WithEvents BarSubItem4 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents btnAllArea As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnNoneArea As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents popupMenuArea As DevExpress.XtraBars.PopupMenu
    Private WithEvents btnRefresh As DevExpress.XtraEditors.SimpleButton
    Private WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtAutoRefresh As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents txtStatus_Id As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents txtRefresh As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents grdEmployees As RalraVan.CommonComponents.MyDXGrid
    Friend WithEvents grdEmployeesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents cmbUsers As DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit
    Friend WithEvents cmbUsersView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents cmbUnit As DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit
    Friend WithEvents RepositoryItemSearchLookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Private WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ComboBoxEdit1 As DevExpress.XtraEditors.ComboBoxEdit
    Private WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComboBoxEdit2 As DevExpress.XtraEditors.ComboBoxEdit
    Private WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Private WithEvents SimpleButton3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ComboBoxEdit3 As DevExpress.XtraEditors.ComboBoxEdit
    Private WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComboBoxEdit4 As DevExpress.XtraEditors.ComboBoxEdit
    Private WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Private WithEvents labelSubject As DevExpress.XtraEditors.LabelControl
    Private WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtSubject As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtDescription As DevExpress.XtraEditors.TextEdit
    Private WithEvents SimpleButton4 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ComboBoxEdit5 As DevExpress.XtraEditors.ComboBoxEdit
    Private WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComboBoxEdit6 As DevExpress.XtraEditors.ComboBoxEdit
    Private WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnSaveFilter As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnFilter As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton6 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtDateNavigator As DevExpress.XtraScheduler.DateNavigator
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl

    Public Event ScheduleContextMenuOpeningEvent As ScheduleContextMenuOpeningEventEventHandler
End Class
End Namespace
