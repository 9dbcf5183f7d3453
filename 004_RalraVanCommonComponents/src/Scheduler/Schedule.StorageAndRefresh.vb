' Keeps the scheduler's appointment storage in step with the database and drives its refresh,
' label and employee-filter behaviour. When the storage inserts, changes or deletes an
' appointment, the DevExpress object is turned into a SharedScheduler.Appointment, sent to
' SharedScheduler, and the storage operation is cancelled if that call reports an error. Fetches
' load the visible range plus seven days on each side and skip reloading while the view stays
' inside that window, unless IsFilterChanged forces a reload. The refresh button and the timer set
' that flag. IsInitialized and AInicializarFiltros suppress fetching until set up.
Imports Lanletia.QuavaTia.Controls.Base
Imports Lanletia.QuavaTia.Controls.Base.LayoutFilter
Imports Lanletia.QuavaTia.Controls.FilterControls
Imports Lanletia.QuavaTia.Dictionary.Libraries
Imports Lanletia.QuavaTia.OfficeTools.Models.Scheduler
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Configurations
Imports DevExpress.Data
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.UI
Imports System.ComponentModel
Imports SharedScheduler = Lanletia.Shared.Libraries.Scheduler

Namespace Scheduler
    Partial Public Class Schedule
        Inherits DevExpress.XtraEditors.XtraUserControl

#Region " Controls "

#End Region

#Region " Events "

#End Region

#Region " Vars"

        ''' <summary>
        ''' Until this is True, FetchAppointments returns at once, and txtRefresh_EditValueChanged
        ''' will not restart the timer.
        ''' </summary>
        Private Property IsInitialized As Boolean
            Get
                Return _IsInitialized
            End Get
            Set(value As Boolean)
                _IsInitialized = value
            End Set
        End Property

        ''' <summary>
        ''' True forces the next FetchAppointments to reload even when the requested range is
        ''' already covered. The refresh button and timer tick set it, and a successful load clears
        ''' it.
        ''' </summary>
        Private Property IsFilterChanged As Boolean
            Get
                Return _IsFilterChanged
            End Get
            Set(value As Boolean)
                _IsFilterChanged = value
            End Set
        End Property

        ''' <summary>
        ''' While True, FetchAppointments does nothing, and grdEmployeesView_SelectionChanged
        ''' neither suspends nor resumes schedulerControl updates.
        ''' </summary>
        Private Property AInicializarFiltros As Boolean
            Get
                Return _AInicializarFiltros
            End Get
            Set(value As Boolean)
                _AInicializarFiltros = value
            End Set
        End Property

#End Region

#Region " Save & Delete Events"

        ''' <summary>
        ''' Builds the SharedScheduler.Appointment that the insert, change and delete handlers
        ''' persist. It reads the alert values and external resources from an AppointmentForm that
        ''' matches the appointment being saved.
        ''' </summary>
        Private Function GetAppointment(e As PersistentObjectCancelEventArgs) As SharedScheduler.Appointment

            ' The 200-character cut is written back onto the storage's own appointment, so the
            ' scheduler also keeps the shortened subject.
            DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).Subject = Strings.Left(DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).Subject, 200)

            Dim resourceIds As New List(Of String)
            Dim lstExternalResources = New List(Of String)

            If DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).ResourceIds IsNot Nothing Then
                For Each id In DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).ResourceIds.ToArray
                    ' EmptyResourceId entries are skipped, so an appointment with no real resource
                    ' produces an empty Resources list, not a blank id.
                    If Not TypeOf id Is EmptyResourceId Then
                        resourceIds.Add(BUtils.ACStr(id))
                    End If
                Next
            End If

            ' The cached form is reused only when its AppointmentId matches this appointment.
            ' Otherwise the old form is disposed and a fresh one is built, so that external
            ' resources and alert fields come from the right appointment.
            If Me.AppointmentForm Is Nothing OrElse BUtils.ACInt(DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).Id) <> Me.AppointmentForm.AppointmentId Then
                If Me.AppointmentForm IsNot Nothing Then
                    Me.AppointmentForm.Dispose()
                End If
                Me.AppointmentForm = New AppointmentForm(schedulerControl, DirectCast(e.Object, DevExpress.XtraScheduler.Appointment), EmployeeId, StConnection)
            End If

            If Me.AppointmentForm IsNot Nothing Then
                lstExternalResources = Me.AppointmentForm.GetExternalResouces
            End If

            Dim tipoAlerta As Integer? = Nothing
            Dim valorAlerta As Integer? = Nothing

            If Me.AppointmentForm IsNot Nothing Then
                tipoAlerta = BUtils.ACIntNullable(Me.AppointmentForm.editAlertaTipo.EditValue)
                valorAlerta = BUtils.ACIntNullable(Me.AppointmentForm.editAlertaValor.EditValue)
            End If

            Dim obj As New SharedScheduler.Appointment With {
                .Id = CStr(DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).Id),
                .Subject = DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).Subject,
                .Location = DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).Location,
                .LabelId = CInt(DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).LabelKey),
                .StartDate = DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).Start,
                .EndDate = DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).End,
                .AllDayEvent = DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).AllDay,
                .ShowAs = CInt(DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).StatusKey),
                .Description = DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).Description,
                .AlertaTipo = tipoAlerta,
                .AlertaValor = valorAlerta
            }

            ' Each non-empty resource id becomes one Resource entry. Two assigned resources, for
            ' example, give two entries.
            obj.Resources = resourceIds.Select(Function(r) New SharedScheduler.Appointment.Resource With {.ResourceId = r}).ToList

            obj.ExternalResources = lstExternalResources.Select(Function(r) New SharedScheduler.Appointment.ExternalResource(r)).ToList


            Return obj
        End Function

        ''' <summary>
        ''' An edit made in the scheduler is saved straight to the database. If saving fails,
        ''' e.Cancel makes the storage reject the change.
        ''' </summary>
        Private Sub schedulerStorage_AppointmentChanging(sender As Object, e As PersistentObjectCancelEventArgs) Handles schedulerStorage.AppointmentChanging
            RaiseEvent ScheduleAppointmentChangingEvent()

            Dim obj As SharedScheduler.Appointment = GetAppointment(e)
            ' Notify is asked once per save, so in Question mode the user is prompted on every
            ' change.
            obj.Notify = Notify()

            Dim err As BError = SharedScheduler.SetAppointment(StConnection, EmployeeId, UserId, obj)
            If err.HasErrors = False Then
                ' The id returned by the save is written into the storage object, so later edits
                ' or deletes of it carry the database id.
                schedulerStorage.SetAppointmentId(DirectCast(e.Object, DevExpress.XtraScheduler.Appointment), CInt(err.GetID()))
            End If

            e.Cancel = err.HasErrors()

            ' Raised on success as well as failure; handlers receive the BError and can check
            ' HasErrors themselves.
            RaiseEvent MsgErroEvent(err)

        End Sub

        Private Sub schedulerStorage_AppointmentDeleting(sender As Object, e As PersistentObjectCancelEventArgs) Handles schedulerStorage.AppointmentDeleting
            RaiseEvent ScheduleAppointmentDeletingEvent()
            ' Appointments without an Id are treated as automatic entries and cannot be deleted.
            ' The deletion is cancelled and the user gets the Portuguese message.
            If DirectCast(e.Object, DevExpress.XtraScheduler.Appointment).Id Is Nothing Then
                e.Cancel = True
                RaiseEvent MsgErroStrEvent("Não pode apagar um agendamento automático.")
            Else
                Dim obj As SharedScheduler.Appointment = GetAppointment(e)
                obj.Notify = Notify()

                Dim err As BError = SharedScheduler.DeleteAppointment(StConnection, EmployeeId, UserId, obj)

                ' Cancelling on error keeps the appointment in the scheduler when the database
                ' delete did not succeed.
                e.Cancel = err.HasErrors()

                RaiseEvent MsgErroEvent(err)
            End If
        End Sub

        ''' <summary>
        ''' Same flow as AppointmentChanging. The new record's database id is stored on success,
        ''' which gives the freshly inserted appointment its real id.
        ''' </summary>
        Private Sub schedulerStorage_AppointmentInserting(sender As Object, e As PersistentObjectCancelEventArgs) Handles schedulerStorage.AppointmentInserting
            RaiseEvent ScheduleAppointmentInsertingEvent()

            Dim obj As SharedScheduler.Appointment = GetAppointment(e)
            obj.Notify = Notify()

            Dim err As BError = SharedScheduler.SetAppointment(StConnection, EmployeeId, UserId, obj)
            If err.HasErrors = False Then
                schedulerStorage.SetAppointmentId(DirectCast(e.Object, DevExpress.XtraScheduler.Appointment), CInt(err.GetID()))
            End If

            e.Cancel = err.HasErrors()

            ' Raise error event
            RaiseEvent MsgErroEvent(err)
        End Sub

        ''' <summary>
        ''' Maps the TaskManager AppointmentNotify setting to a Boolean. No gives False, Question
        ''' asks the user and gives True only on Yes, and any other value gives True.
        ''' </summary>
        Private Function Notify() As Boolean
            Select Case ConfigurationController.Configuration.Configuration_TaskManager.AppointmentNotify
                Case Configuration.TaskManager.enumNotify.No
                    Return False
                Case Configuration.TaskManager.enumNotify.Question
                    Return MessageController.Instance.ShowMessage("Deseja notificar os intervenientes?", MessageController.enumIcon.Question) = DialogResult.Yes
                Case Else
                    Return True
            End Select
        End Function

#End Region

#Region " Fetch Events"

        ''' <summary>
        ''' Loads appointments for the requested interval. It reuses the last loaded window when
        ''' possible and otherwise replaces the storage contents with a new list from
        ''' SharedScheduler.GetAppointments.
        ''' </summary>
        Private Sub schedulerStorage_FetchAppointments(sender As Object, e As FetchAppointmentsEventArgs) Handles schedulerStorage.FetchAppointments

            If Not IsInitialized Then
                Return
            End If

            ' A situação é a seguinte, o utilizador está a navegar num período de tempo futuro e decide voltar a um período já carregado anteriormente, neste caso os fetch devem ser cancelados

            If AInicializarFiltros Then
                Return
            End If

            Dim start As Date = e.Interval.Start
            Dim [end] As Date = e.Interval.End
            ' Padding on each side of the requested interval. A view of days 10 to 17 loads days 3
            ' to 24, so nearby navigation needs no new query.
            Dim halfOfNewInterval As TimeSpan = TimeSpan.FromDays(7)

            ' The exact same view as the last fetch (window minus seven days on each side) is
            ' skipped unless a refresh forced it.
            If start.Subtract(halfOfNewInterval) = lastFetchedInterval.Start AndAlso [end].Add(halfOfNewInterval) = lastFetchedInterval.[End] AndAlso Not IsFilterChanged Then
                IsFilterChanged = False
                Return
            End If

            ' A view strictly inside the loaded window is skipped. The comparisons are strict, so
            ' a view that starts on the window's first day, such as days 3 to 10 after loading 3
            ' to 24, triggers a reload.
            If start > lastFetchedInterval.Start AndAlso [end] < lastFetchedInterval.[End] AndAlso Not IsFilterChanged Then
                Return
            End If

            WaitFormController.Instance.ShowWaitForm()

            ' Obter os 7 dias anteriores e os 7 dias posteriores ao intervalo requerido
            Me.lastFetchedInterval = New TimeInterval(start.Subtract(halfOfNewInterval), [end].Add(halfOfNewInterval))

            Me.lastAreasCount = Filter.Areas.Count

            ' The filter sent to the server covers the padded window, not just the visible
            ' interval, together with the subject and description typed in the search boxes.
            Filter.From = Me.lastFetchedInterval.Start
            Filter.To = Me.lastFetchedInterval.End
            Filter.Subject = BUtils.ACStr(txtSubject.EditValue)
            Filter.Description = BUtils.ACStr(txtDescription.EditValue)
            Dim lstAppoints As List(Of SharedScheduler.Appointment) = Nothing
            Try
                lstAppoints = SharedScheduler.GetAppointments(StConnection, 0, 0, Filter)
            Catch appointmentsException As Microsoft.Data.SqlClient.SqlException
                lstAppoints = Nothing
                BError.LogSystemError(appointmentsException)
                MessageController.Instance.ShowMessage(String.Empty, "Falha na atualização da agenda devido a um problema no acesso ao servidor de base de dados.", appointmentsException.Message, MessageController.enumIcon.Error)
            End Try

            If lstAppoints IsNot Nothing Then
                ' Appointments keeps the loaded records so EditAppointmentFormShowing can look up
                ' ModuleId and RecordId by appointment id.
                Appointments = lstAppoints
                Dim list = New BindingSource With {
                    .DataSource = Appointments
                }
                ' BeginUpdate and EndUpdate batch the clear, remapping and rebinding into a single
                ' storage update.
                schedulerStorage.BeginUpdate()
                schedulerStorage.Appointments.Clear()
                ' Each mapping ties a storage field to a property name of
                ' SharedScheduler.Appointment. Renaming one of those properties breaks the
                ' binding.
                schedulerStorage.Appointments.Mappings.AppointmentId = "Id"
                schedulerStorage.Appointments.Mappings.AllDay = "AllDayEvent"
                schedulerStorage.Appointments.Mappings.Description = "Description"
                schedulerStorage.Appointments.Mappings.End = "EndDate"
                schedulerStorage.Appointments.Mappings.Label = "LabelId"
                schedulerStorage.Appointments.Mappings.Start = "StartDate"
                schedulerStorage.Appointments.Mappings.Status = "ShowAs"
                schedulerStorage.Appointments.Mappings.Subject = "Subject"
                schedulerStorage.Appointments.Mappings.Location = "Location"
                schedulerStorage.Appointments.Mappings.ResourceId = "ResourceIds"
                schedulerStorage.Appointments.DataSource = list
                schedulerStorage.EndUpdate()
                ' Tells the scheduler to re-read appointments from the newly bound source instead
                ' of reusing its cached ones.
                e.ForceReloadAppointments = True
                IsFilterChanged = False
            End If

            WaitFormController.Instance.CloseWaitForm()
        End Sub

#End Region

#Region " Labels"

        ''' <summary>
        ''' Replaces the scheduler's appointment labels with the rows of ScheduleLabels. Any
        ''' exception restores the previous labels and is returned in the BError.
        ''' </summary>
        Public Function SetCostumLabels() As BError
            Dim __Output As New BError

            ' Backup of the current labels, used by the Catch block to restore them.
            Dim _labelLista As New AppointmentLabelCollection

            Try
                _labelLista.AddRange(Me.schedulerControl.Storage.Appointments.Labels)
                Dim dsLabels As DataSet =
                DBHelper.ExecuteDataSet(StConnection, "select * from ScheduleLabels")

                ' An empty table leaves the existing labels untouched instead of clearing them.
                If dsLabels.Tables(0).AsEnumerable.Any Then
                    Dim labels = Me.schedulerControl.Storage.Appointments.Labels
                    labels.Clear()

                    ' Each row becomes a label keyed by its Id, with its Color parsed as an HTML
                    ' colour. A row with Id 3 and Color "#00FF00" gives label key 3 in green.
                    dsLabels.Tables(0).AsEnumerable.ToList.ForEach(Sub(row) labels.Add(New AppointmentLabel(BUtils.ACInt(row!Id), BUtils.ACStr(row!Label), ColorTranslator.FromHtml(BUtils.ACStr(row!Color)))))
                End If


            Catch ex As Exception
                Me.schedulerControl.Storage.Appointments.Labels.Clear()
                Me.schedulerControl.Storage.Appointments.Labels.AddRange(_labelLista)

                __Output.SetError(ex)
            End Try

            Return __Output
        End Function

#End Region

#Region " Timer"

        ''' <summary>
        ''' Setting IsFilterChanged first makes the fetch triggered by RefreshData bypass the
        ''' covered-window checks and reload from the database.
        ''' </summary>
        Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
            IsFilterChanged = True

            If IsDisposed Then
                Return
            End If

            ' RefreshData is called only when the scheduler state allows a data refresh. Otherwise
            ' the click only leaves the flag set for the next fetch.
            If schedulerControl.Services.SchedulerState.IsDataRefreshAllowed Then
                schedulerStorage.RefreshData()
            End If
        End Sub

        ''' <summary>
        ''' The flag is set before ReLoad so that any fetch it causes is not skipped as already
        ''' covered.
        ''' </summary>
        Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
            IsFilterChanged = True

            ReLoad()
        End Sub

        Private Sub txtAutoRefresh_CheckedChanged(sender As Object, e As EventArgs) Handles txtAutoRefresh.CheckedChanged
            If txtAutoRefresh.Checked Then
                Timer.Start()
            Else
                Timer.Stop()
            End If
        End Sub

        ''' <summary>
        ''' Stopping before changing the interval restarts the countdown. The timer is restarted
        ''' only after initialization and only with auto-refresh checked.
        ''' </summary>
        Private Sub txtRefresh_EditValueChanged(sender As Object, e As EventArgs) Handles txtRefresh.EditValueChanged
            Timer.Stop()

            SetTimerTimeOut()

            If Me.IsInitialized AndAlso txtAutoRefresh.Checked Then
                Timer.Start()
            End If
        End Sub

        Private Sub SetTimerTimeOut()
            ' txtRefresh holds minutes and Timer.Interval takes milliseconds, so 5 becomes 5 * 60
            ' * 1000 = 300000. In Integer arithmetic, values above 35791 minutes overflow.
            Timer.Interval = CInt(txtRefresh.EditValue) * 60 * 1000
        End Sub

#End Region

#Region " Selection"

        ''' <summary>
        ''' Rebuilds the txtEmployees check list from the Resources entries whose DataGridChecked
        ''' flag is True. It first unchecks everything and then checks each item whose resource id
        ''' matches as a string.
        ''' </summary>
        Private Sub grdEmployeesView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles grdEmployeesView.SelectionChanged
            Try
                ' Scheduler updates are suspended only outside filter initialization, matching the
                ' EndUpdate condition below so the calls stay paired.
                If Not Me.AInicializarFiltros Then
                    schedulerControl.BeginUpdate()
                End If

                txtEmployees.BeginUpdate()

                txtEmployees.UnCheckAll()

                For Each resourceView In From r In Resources Where r.DataGridChecked

                    For i As Integer = 0 To txtEmployees.Items.Count - 1
                        Dim resourceOfBox As ResourceCheckedListBoxItem = DirectCast(txtEmployees.Items(i).Value, ResourceCheckedListBoxItem)
                        If (CStr(resourceOfBox.Resource.Id) = resourceView.Id) Then

                            ' Checking the state first avoids setting an item that is already
                            ' checked.
                            If txtEmployees.Items(i).CheckState <> CheckState.Checked Then
                                txtEmployees.Items(i).CheckState = CheckState.Checked
                            End If
                        End If
                    Next
                Next

                txtEmployees.EndUpdate()

                If Me.AInicializarFiltros = False Then
                    schedulerControl.EndUpdate()

                    Threading.Thread.Sleep(300)
                End If
            Catch ex As Exception
                ' Errors are logged and swallowed, so a failed sync never propagates out of the
                ' grid event.
                BError.LogSystemError(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Clicking anywhere except the DataGridChecked column toggles the row's selection, which
        ''' in turn raises SelectionChanged.
        ''' </summary>
        Private Sub grdEmployeesView_RowClick(sender As Object, e As RowClickEventArgs) Handles grdEmployeesView.RowClick
            Dim __Output As String = CType(sender, GridView).FocusedColumn.FieldName
            If __Output = "DataGridChecked" Then Return

            If grdEmployeesView.IsRowSelected(e.RowHandle) Then
                grdEmployeesView.UnselectRow(e.RowHandle)
            Else
                grdEmployeesView.SelectRow(e.RowHandle)
            End If
        End Sub

#End Region


#Region " Popup Memu "

        Private Sub grdEmployeesView_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles grdEmployeesView.PopupMenuShowing
            Dim view = DirectCast(sender, GridView)
            ' Where the grid supplies no menu, one is created so the two items can still be shown.
            If e.Menu Is Nothing Then
                e.Menu = New GridViewMenu(view)
            End If

            Dim menu = DirectCast(e.Menu, DXSubMenuItem)
            menu.Items.Add(New DXMenuItem(DictionaryController.Instance.GetDictionaryValue("Todos"), AddressOf OnSelectAllClick))
            menu.Items.Add(New DXMenuItem(DictionaryController.Instance.GetDictionaryValue("Nenhum"), AddressOf OnUnselectAllClick))
        End Sub
        Sub OnSelectAllClick(sender As Object, e As EventArgs)
            grdEmployeesView.SelectAll()
        End Sub

        Sub OnUnselectAllClick(sender As Object, e As EventArgs)
            grdEmployeesView.ClearSelection()
        End Sub

#End Region

#Region " Multiresources Edit Appointment Form "

        ''' <summary>
        ''' Chooses what opens when an appointment is edited. A record linked to a module is offered
        ''' to OpenModuleEvent; otherwise AppointmentForm is shown modally and e.Handled stops the
        ''' scheduler's own form.
        ''' </summary>
        Private Sub schedulerControl_EditAppointmentFormShowing(sender As Object, e As AppointmentFormEventArgs) Handles schedulerControl.EditAppointmentFormShowing
            If e.Appointment IsNot Nothing Then
                Dim app As SharedScheduler.Appointment = Nothing
                ' The first selected appointment's id is tried first, then the edited
                ' appointment's own id, to find the loaded record.
                If schedulerControl.SelectedAppointments IsNot Nothing AndAlso schedulerControl.SelectedAppointments.Count > 0 AndAlso schedulerControl.SelectedAppointments(0) IsNot Nothing AndAlso schedulerControl.SelectedAppointments(0).Id IsNot Nothing Then
                    app = Appointments.Where(Function(a) a.Id = CStr(schedulerControl.SelectedAppointments(0).Id)).FirstOrDefault
                End If
                If app Is Nothing AndAlso e.Appointment.Id IsNot Nothing Then
                    app = Appointments.Where(Function(a) a.Id = CStr(e.Appointment.Id)).FirstOrDefault
                End If

                If app IsNot Nothing AndAlso app.Id IsNot Nothing Then
                    If app.ModuleId IsNot Nothing AndAlso Not String.IsNullOrEmpty(app.RecordId) Then
                        Dim openModuleHandled As Boolean = False
                        ' Handlers set openModuleHandled to True to take over. If they leave it
                        ' False, e.Handled stays False and the scheduler continues with its own
                        ' handling.
                        RaiseEvent OpenModuleEvent(app.ModuleId.Value, app.ModuleEntry, app.RecordId, openModuleHandled)

                        If openModuleHandled Then
                            e.Handled = True
                            Return
                        End If
                    ElseIf schedulerControl.OptionsCustomization.AllowAppointmentEdit <> UsedAppointmentType.None Then
                        ' An edited appointment with an empty or "0" id is not yet saved. It gets
                        ' DuplicateId set to the id of the record it was found from.
                        If String.IsNullOrEmpty(BUtils.ACStr(e.Appointment.Id)) OrElse BUtils.ACStr(e.Appointment.Id) = "0" Then
                            e.Appointment.CustomFields("DuplicateId") = app.Id
                        End If

                        AppointmentForm = New AppointmentForm(schedulerControl, e.Appointment, EmployeeId, StConnection)

                        ' Using disposes the form once the dialog closes. The AppointmentForm
                        ' field still refers to that disposed instance.
                        Using AppointmentForm
                            e.DialogResult = AppointmentForm.ShowDialog()
                            e.Handled = True
                        End Using
                    End If
                Else
                    ' With no matching loaded record, for example a new appointment, the form is
                    ' shown without checking AllowAppointmentEdit.
                    AppointmentForm = New AppointmentForm(schedulerControl, e.Appointment, EmployeeId, StConnection)

                    Using AppointmentForm
                        e.DialogResult = AppointmentForm.ShowDialog()
                        e.Handled = True
                    End Using
                End If


            End If
        End Sub

#End Region

#Region " Filter "

        ''' <summary>
        ''' _LayoutController fills a popup menu for saving or choosing filter layouts, and the menu
        ''' is shown at the mouse position relative to the button.
        ''' </summary>
        Private Sub btnSaveFilter_Click(sender As Object, e As EventArgs) Handles btnSaveFilter.Click
            Dim popupMenu As New DXPopupMenu()
            Dim button As SimpleButton = DirectCast(sender, SimpleButton)
            _LayoutController.SetMenu(popupMenu)
            popupMenu.MenuViewType = MenuViewType.Menu
            Dim ownerControl As Control = DirectCast(sender, Control)
            MenuManagerHelper.StandardEx.ShowPopupMenu(popupMenu, ownerControl, ownerControl.PointToClient(Control.MousePosition))
        End Sub

        ''' <summary>
        ''' Calls BuildFilter before reading _SearchFilter, then hands the field's reference to the
        ''' caller through the ByRef parameter.
        ''' </summary>
        Private Sub GetLayoutSearchFilter(ByRef layout As SearchFilter)

            BuildFilter()
            layout = _SearchFilter
        End Sub

#End Region
    End Class



End Namespace
