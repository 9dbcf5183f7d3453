' Public surface of the Schedule user control, which wraps a DevExpress SchedulerControl: it
' declares events for appointment insert, change, delete and notifications, holds settings such as
' the connection string and ids, and offers methods to show, hide or close the side panels,
' preselect employees in the employee grid, refresh the storage and open an appointment by id.
' Both FilterUser overloads set AInicializarFiltros to True while they edit the grid and set it
' back to False afterward. Grid selection changes sit between BeginSelection and EndSelection so
' the grid handles them as one batch.
Imports System.ComponentModel
Imports Lanletia.GalveTor.InnovBlock
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Helpers
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.Localization
Imports DevExpress.XtraBars

Namespace Scheduler
Partial Public Class Schedule
    Inherits XtraUserControl

    Public Event ScheduleAppointmentInsertingEvent As ScheduleAppointmentInsertingEventEventHandler

    Public Event ScheduleInitNewAppointmentEvent As ScheduleInitNewAppointmentEventEventHandler

    Public Event ScheduleAppointmentChangingEvent As ScheduleAppointmentChangingEventEventHandler

    Public Event ScheduleAppointmentDeletingEvent As ScheduleAppointmentDeletingEventEventHandler

    Public Event ScheduleContextNotificationEvent As ScheduleContextNotificationEventEventHandler

    Private Property Colors As New List(Of String)

    Public Event MsgErroEvent As MsgErro
    Public Event MsgErroStrEvent As MsgErroStr
    Public Event MsgInfoEvent As MsgInfo
    Public Event OpenModuleEvent As OpenModule
    Public Property MenuItems As New Dictionary(Of String, Action(Of Integer))
    Public Property EmployeeId As Integer
    Public Property UserId As Integer
    Public Property StConnection As String
    Public Property Input As String
    Public Property ModuleId As Integer
    Public Property ScheduleControl As SchedulerControl
    Public Property AtivaTemporizador As Boolean = True
    Public Property FazReloadNoLoad As Boolean = True
    Private Property Responsibilities As List(Of Lanletia.Shared.Libraries.Scheduler.Responsibility)
    Private Property Sectors As List(Of Lanletia.Shared.Libraries.Scheduler.Sector)
    Private Property Resources As BindingList(Of Models.ResourceView)
    Private Property Areas As List(Of Lanletia.Shared.Libraries.Scheduler.Area)
    Private Property Filter As Lanletia.Shared.Libraries.Scheduler.Filter
    Private Property Appointments As List(Of Lanletia.Shared.Libraries.Scheduler.Appointment)
    ''' <summary>
    ''' Ticks every 60000 ms, once per minute; WithEvents lets its events be handled through Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents Timer As Timer = New Timer With {.Interval = 60000}
    Private Property formAdditionalFields As AdditionalFieldsForm

    ''' <summary>
    ''' Runs InitializeComponent first, then keeps the entry parameter in Input.
    ''' </summary>
    Public Sub New(ParEntrada As String)
        InitializeComponent()
        Input = ParEntrada
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' CloseAllPanels, HideAllPanels and ShowAllPanels act on the same five panels in the same
    ''' order, so a new panel needs adding to all three.
    ''' </summary>
    Public Sub CloseAllPanels()
        pnlOptions.Close()
        pnlResponsibilities.Close()
        pnlSectors.Close()
        pnlTypes.Close()
        pnlUsers.Close()
    End Sub

    Public Sub HideAllPanels()
        pnlOptions.Hide()
        pnlResponsibilities.Hide()
        pnlSectors.Hide()
        pnlTypes.Hide()
        pnlUsers.Hide()
    End Sub

    Public Sub ShowAllPanels()
        pnlOptions.Show()
        pnlResponsibilities.Show()
        pnlSectors.Show()
        pnlTypes.Show()
        pnlUsers.Show()
    End Sub

    ''' <summary>
    ''' Clears the selection, then selects only the first data row whose Id text equals userId and
    ''' whose row is an Employee ResourceView. If no row matches, the grid is left with nothing
    ''' selected.
    ''' </summary>
    Public Sub FilterUser(userId As Integer)
        AInicializarFiltros = True
        grdEmployeesView.ClearSelection()
        grdEmployeesView.BeginSelection()
        For i As Integer = 0 To grdEmployeesView.DataRowCount - 1
            If grdEmployeesView.GetRowCellValue(i, "Id").ToString() = CStr(userId) Then
                Dim resource As Models.ResourceView = CType(grdEmployeesView.GetRow(i), Models.ResourceView)
                If resource IsNot Nothing AndAlso resource.Type = Lanletia.Shared.Libraries.Scheduler.ResourceType.Employee Then
                    ' The True, False, True and select, unselect, select sequences take the row
                    ' through the opposite state first, so a row that was already checked still
                    ' goes through a change and ends checked, selected and focused.
                    grdEmployeesView.SetRowCellValue(i, "DataGridChecked", True)
                    grdEmployeesView.SetRowCellValue(i, "DataGridChecked", False)
                    grdEmployeesView.SetRowCellValue(i, "DataGridChecked", True)
                    grdEmployeesView.SelectRow(i)
                    grdEmployeesView.UnselectRow(i)
                    grdEmployeesView.SelectRow(i)
                    grdEmployeesView.FocusedRowHandle = i
                    Exit For
                End If
            End If
        Next
        grdEmployeesView.EndSelection()
        AInicializarFiltros = False
    End Sub

    ''' <summary>
    ''' Unlike the single-id overload, this one neither checks the resource type nor moves the
    ''' focused row.
    ''' </summary>
    Public Sub FilterUser(users As List(Of Integer))
        AInicializarFiltros = True
        grdEmployeesView.ClearSelection()
        ChangeUsersSelectionById(users.Select(Function(u) CStr(u)).ToList(), True)
        AInicializarFiltros = False
    End Sub

    ''' <summary>
    ''' Checks every row against each id, so the cost grows as ids times rows. Only rows whose
    ''' DataGridChecked value differs from selection are touched. For ids {"5"} with selection True,
    ''' an unchecked row with Id 5 becomes checked and selected, while an already checked one is
    ''' left alone. A duplicate id finds its row already in the target state and does nothing.
    ''' </summary>
    Private Sub ChangeUsersSelectionById(users As List(Of String), selection As Boolean)
        grdEmployeesView.BeginSelection()
        For Each user As String In users
            For i As Integer = 0 To grdEmployeesView.DataRowCount - 1
                If grdEmployeesView.GetRowCellValue(i, "Id").ToString() = user AndAlso selection <> BUtils.ACBool(grdEmployeesView.GetRowCellValue(i, "DataGridChecked")) Then
                    grdEmployeesView.SetRowCellValue(i, "DataGridChecked", selection)
                    If selection Then
                        grdEmployeesView.SelectRow(i)
                    Else
                        grdEmployeesView.UnselectRow(i)
                    End If
                End If
            Next
        Next
        grdEmployeesView.EndSelection()
    End Sub

    ''' <summary>
    ''' Setting Date also moves txtDateNavigator to the same value.
    ''' </summary>
    Public Property [Date] As Date
        Get
            Return _Date
        End Get
        Set(value As Date)
            _Date = value
            txtDateNavigator.DateTime = _Date
        End Set
    End Property

    Public Property _SearchFilter As New Schedule.SearchFilter

    'Variável global que controla a pesquisa

    Public Sub ReLoad()
        ' Does nothing once the control is disposed, or while the scheduler state does not allow a
        ' data refresh.
        If Not IsDisposed Then
            If (schedulerControl.Services.SchedulerState.IsDataRefreshAllowed) Then
                schedulerStorage.RefreshData()
                schedulerControl.Update()
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the id is not in storage and a data source is bound, the appointment is fetched and
    ''' appended to the List(Of Appointment) inside the storage's BindingSource. ResetBindings then
    ''' makes the storage see the new item. This needs the data source to be a BindingSource over
    ''' that list type. The lookup is repeated afterward, and the edit form opens only if the id is
    ''' now found. For an unknown id with no data source, nothing happens.
    ''' </summary>
    Public Sub OpenAppointment(Id As String)
        If schedulerStorage.Appointments.GetAppointmentById(Id) Is Nothing AndAlso schedulerStorage.Appointments.DataSource IsNot Nothing Then
            Dim newAppointment As Lanletia.Shared.Libraries.Scheduler.Appointment = Nothing
            newAppointment = Lanletia.Shared.Libraries.Scheduler.GetAppointment(StConnection, EmployeeId, UserId, Id)
            CType(CType(schedulerStorage.Appointments.DataSource, BindingSource).DataSource, List(Of Lanletia.Shared.Libraries.Scheduler.Appointment)).Add(newAppointment)
            CType(schedulerStorage.Appointments.DataSource, BindingSource).ResetBindings(True)
            CType(schedulerStorage.Appointments.DataSource, BindingSource).ResumeBinding()
        End If
        If schedulerStorage.Appointments.GetAppointmentById(Id) IsNot Nothing Then
            schedulerControl.ShowEditAppointmentForm(schedulerStorage.Appointments.GetAppointmentById(Id))
        End If
    End Sub


    Private lastFetchedInterval As New TimeInterval()

End Class
End Namespace
