' Declares the callback and event delegates used by the Schedule control, plus three of its menu
' actions: printing the week view, duplicating an appointment and raising a notification for the
' selected appointment. It also holds SearchFilter, a plain container for the criteria used to
' filter and refresh the scheduler.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.iCalendar
Imports Lanletia.Shared.Libraries
Imports Lanletia.GalveTor.Shared
Imports Lanletia.Shared.Libraries.Scheduler
Imports RalraVan.CommonComponents.Scheduler.Models
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.XtraScheduler.Native
Imports DevExpress.XtraScheduler.UI
Imports System.Threading
Imports Lanletia.QuavaTia.Dictionary.Libraries
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.QuavaTia.OfficeTools.Word
Imports RalraVan.CommonComponents.ImportExport.Globals
Imports Newtonsoft.Json
Imports DevExpress.XtraScheduler.Printing
Imports DevExpress.XtraReports.UI

Namespace Scheduler
    Partial Public Class Schedule
        Inherits DevExpress.XtraEditors.XtraUserControl

        ''' <summary>
        ''' The handler sets opened ByRef, so the caller can tell whether the module actually
        ''' opened.
        ''' </summary>
        Public Delegate Sub OpenModule(moduleId As Integer, moduleEntry As String, recordId As String, ByRef opened As Boolean)

        Public Delegate Sub MsgErro(message As BError)

        Public Delegate Sub MsgErroStr(message As String)

        Public Delegate Sub MsgInfo(message As String)

        Public Delegate Sub ScheduleAppointmentChangingEventEventHandler()

        Public Delegate Sub ScheduleAppointmentDeletingEventEventHandler()

        Public Delegate Sub ScheduleAppointmentInsertingEventEventHandler()

        Public Delegate Sub ScheduleContextMenuOpeningEventEventHandler()

        Public Delegate Sub ScheduleContextNotificationEventEventHandler(appoitId As String)

        Public Delegate Sub ScheduleInitNewAppointmentEventEventHandler()






        Private Sub PrintWeekView()
            ' The timer is stopped first so an auto-refresh cannot reload the scheduler while the
            ' preview is open.
            Timer.Stop()

            Dim printStyle = TryCast(schedulerControl.PrintStyles(SchedulerPrintStyleKind.Weekly), WeeklyPrintStyle)
            printStyle.CalendarHeaderVisible = True
            printStyle.ResourceOptions.PrintAllResourcesOnOnePage = True
            Dim selIndexes = txtEmployees.CheckedIndices

            ' Each checked index selects an entry in Resources, and that entry's Id is added to
            ' the filter, so only checked employees are printed.
            For Each sel As Object In selIndexes
                Filter.Resources.Add(Resources(CInt(sel.ToString())).Id)
            Next

            schedulerControl.ShowPrintPreview(printStyle)

            ' The resources added for printing are removed again, and the filter is marked changed
            ' so ReLoad applies the restored filter.
            Filter.Resources.RemoveRange(0, Filter.Resources.Count)
            IsFilterChanged = True
            ReLoad()
            ' The timer restarts only when auto-refresh is checked, so the earlier Stop is not
            ' undone otherwise.
            If txtAutoRefresh.Checked Then Timer.Start()
        End Sub

        Private Sub DuplicateAppointment()
            ' The flag is set before CreateNewAppointment, so it is already true while the new
            ' appointment is created.
            IsInDuplicateMode = True
            schedulerControl.CreateNewAppointment()
        End Sub

        Private Sub NotifySelectedAppointment()
            ' At least one appointment must be selected; only the first selected appointment's Id
            ' is sent.
            RaiseEvent ScheduleContextNotificationEvent(CStr(schedulerControl.SelectedAppointments(0).Id))
        End Sub

        Public Class SearchFilter

            Public Property LastFetchedIntervalStart As Date

            Public Property LastFetchedIntervalEnd As Date

            Public Property Subject As String

            Public Property Description As String

            ''' <summary>
            ''' The lists start empty, so they are not Nothing on a new filter.
            ''' </summary>
            Public Property Users As New List(Of Integer)

            Public Property AreasSelecionadas As New List(Of String)

            Public Property Areas As New List(Of Integer)

            Public Property View As Object

            Public Property Grouping As Object

            Public Property Refresh As String

            Public Property AutoRefresh As Boolean

        End Class

    End Class

End Namespace
