' Wires the scheduler's side panels, Outlook export and per-appointment permissions for the
' Schedule control. Checking sectors drives employee selection through ChangeUsersSelectionById,
' while checking areas edits the shared Filter.Areas list and reloads the storage. The sync button
' exports storage appointments to a chosen Outlook calendar and stamps each exported item with its
' resources' names. The Allow* handlers gate delete, drag, edit and resize on the Editable flag of
' the matching entry in Appointments. The display-text, new-appointment and context-menu handlers
' enrich what the control shows and offer duplicate, details and notify actions.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.QuavaTia.Dictionary.Libraries
Imports DevExpress.XtraScheduler.Outlook
Imports DevExpress.XtraScheduler.Native
Imports Lanletia.Shared.Libraries.Scheduler
Imports Lanletia.QuavaTia.Imagens
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.UI
Imports DevExpress.XtraScheduler.Reporting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Templates
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraBars
Imports DevExpress.XtraRichEdit
Imports RalraVan.CommonComponents.Scheduler.Models
Imports DevExpress.XtraScheduler.Exchange
Imports Microsoft.Office.Interop

Namespace Scheduler
Partial Public Class Schedule
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Maps the checked sector to the ids of its resources that also exist in Resources, then
    ''' selects or clears those employees depending on the new check state. First throws if no
    ''' sector's Id equals the item value. Updates are batched so the scheduler and the employee
    ''' list repaint once.
    ''' </summary>
    Private Sub txtSectors_ItemCheck(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles txtSectors.ItemCheck
        schedulerControl.BeginUpdate()
        Me.txtEmployees.BeginUpdate()
        ChangeUsersSelectionById(Sectors.First(Function(q) q.Id = CStr(Me.txtSectors.GetItemValue(e.Index))).Resources.Where(Function(r) Resources.Any(Function(s) s.Id = r.Id)).Select(Function(r) Resources.First(Function(s) s.Id = r.Id).Id).ToList(), e.State = CheckState.Checked)
        Me.txtEmployees.EndUpdate()
        schedulerControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Right-click opens the sector menu at the cursor, which offers check-all and uncheck-all.
    ''' </summary>
    Private Sub txtSectors_MouseUp(sender As Object, e As MouseEventArgs) Handles txtSectors.MouseUp
        If (e.Button = MouseButtons.Right) Then
            Me.popupMenuSector.ShowPopup(MousePosition)
        End If
    End Sub

    ''' <summary>
    ''' Wrapped in update batches so the scheduler and employee list do not repaint while every
    ''' sector is being checked.
    ''' </summary>
    Private Sub btnAllSector_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAllSector.ItemClick
        schedulerControl.BeginUpdate()
        Me.txtEmployees.BeginUpdate()
        Me.txtSectors.CheckAll()
        Me.txtEmployees.EndUpdate()
        schedulerControl.EndUpdate()
    End Sub

    Private Sub btnNoneSector_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnNoneSector.ItemClick
        schedulerControl.BeginUpdate()
        Me.txtEmployees.BeginUpdate()
        Me.txtSectors.UnCheckAll()
        Me.txtEmployees.EndUpdate()
        schedulerControl.EndUpdate()
    End Sub


    ''' <summary>
    ''' Keeps Filter.Areas free of duplicates: a value is added only when checked and absent, and
    ''' removed only when unchecked and present.
    ''' </summary>
    Private Sub txtAreas_ItemCheck(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles txtAreas.ItemCheck
        schedulerControl.BeginUpdate()
        Me.txtAreas.BeginUpdate()
        If e.State = CheckState.Checked AndAlso Not Filter.Areas.Contains(Me.txtAreas.GetItemValue(e.Index)) Then
            Filter.Areas.Add(Me.txtAreas.GetItemValue(e.Index))
        ElseIf e.State = CheckState.Unchecked AndAlso Filter.Areas.Contains(Me.txtAreas.GetItemValue(e.Index)) Then
            Filter.Areas.Remove(Me.txtAreas.GetItemValue(e.Index))
        End If
        ' The flag is set even when the list already matched, so callers treat any check event as
        ' a filter change.
        Me.IsFilterChanged = True
        ' Reloading is skipped while AInicializarFiltros is set, so bulk setup does not refresh
        ' storage once per item.
        If Not AInicializarFiltros Then schedulerStorage.RefreshData()
        Me.txtAreas.EndUpdate()
        schedulerControl.EndUpdate()
    End Sub

    Private Sub txtAreas_MouseUp(sender As Object, e As MouseEventArgs) Handles txtAreas.MouseUp
        If (e.Button = MouseButtons.Right) Then
            Me.popupMenuArea.ShowPopup(MousePosition)
        End If
    End Sub

    ''' <summary>
    ''' Same batching as the sector buttons, applied while all area items are checked.
    ''' </summary>
    Private Sub btnAllArea_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAllArea.ItemClick
        schedulerControl.BeginUpdate()
        Me.txtEmployees.BeginUpdate()
        Me.txtAreas.CheckAll()
        Me.txtEmployees.EndUpdate()
        schedulerControl.EndUpdate()
    End Sub

    Private Sub btnNoneArea_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnNoneArea.ItemClick
        schedulerControl.BeginUpdate()
        Me.txtEmployees.BeginUpdate()
        Me.txtAreas.UnCheckAll()
        Me.txtEmployees.EndUpdate()
        schedulerControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Right-click opens the employee menu with the all and none entries below.
    ''' </summary>
    Private Sub txtEmployees_MouseUp(sender As Object, e As MouseEventArgs) Handles txtEmployees.MouseUp
        If (e.Button = MouseButtons.Right) Then
            Me.popupMenu.ShowPopup(MousePosition)
        End If
    End Sub

    Private Sub txtMenuAll_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles txtMenuAll.ItemClick
        Me.txtEmployees.CheckAll()
    End Sub

    Private Sub txtMenuNone_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles txtMenuNone.ItemClick
        Me.txtEmployees.UnCheckAll()
    End Sub

    ''' <summary>
    ''' Runs only when the dialog returns OK; the form is disposed by Using whatever the result.
    ''' </summary>
    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        Using frm As New SynchForm()
            If frm.ShowDialog() = system.Windows.Forms.DialogResult.OK Then
                ' Crie sincronizador...

                Dim synchronizer As AppointmentExportSynchronizer = Me.schedulerStorage.CreateOutlookExportSynchronizer()
                ' The target calendar folder comes from the name chosen in the dialog.
                TryCast(synchronizer, ISupportCalendarFolders).CalendarFolderName = frm.CalendarName
                ' Names the custom field that holds the Outlook-side id on each scheduler
                ' appointment, linking the two sides across runs.
                synchronizer.ForeignIdFieldName = "EntryId"

                AddHandler synchronizer.GetAppointmentForeignId, Sub(ss As Object, ee As ExchangeAppointmentEventArgs)
                                                                 End Sub

                ' The progress bar spans the number of source appointments and is advanced once
                ' per synchronizing event.
                txtSynchProgress.Position = 0
                txtSynchProgress.Properties.Maximum = synchronizer.SourceObjectCount

                AddHandler synchronizer.AppointmentSynchronizing, Sub(ss As Object, ee As AppointmentSynchronizingEventArgs)
                                                                      txtSynchProgress.Position += 1
                                                                      txtSynchProgress.Update()

                                                                      ' For each appointment with matching resources,
                                                                      ' contactInfo joins each resource's Email, falling
                                                                      ' back to Name when Email is empty, and namesInfo
                                                                      ' joins Name, falling back to Email. A resource with
                                                                      ' Name set and no Email yields its name in both
                                                                      ' strings.
                                                                      If (ee.Appointment IsNot Nothing) Then
                                                                          Dim outlookEventArgs As OutlookAppointmentSynchronizingEventArgs = CType(ee, OutlookAppointmentSynchronizingEventArgs)

                                                                          Dim contactInfo As String = String.Empty
                                                                          Dim namesInfo As String = String.Empty

                                                                          If Resources.Where(Function(r) r.Id = ee.Appointment.ResourceId).Any Then
                                                                              contactInfo = String.Join("; ", Resources.Where(Function(r) r.Id = ee.Appointment.ResourceId).Select(Function(r) $"{IIf(String.IsNullOrEmpty(r.Email), r.Name, r.Email)}").ToArray())
                                                                              namesInfo = String.Join("; ", Resources.Where(Function(r) r.Id.ToString() = ee.Appointment.ResourceId).Select(Function(r) $"{IIf(String.IsNullOrEmpty(r.Name), r.Email, r.Name)}").ToArray())
                                                                          End If

                                                                          SetOutlookAppointmentContactInfo(outlookEventArgs.OutlookAppointment, contactInfo, namesInfo)
                                                                      End If

                                                                      ' Cancellation follows IsUserSelected; returning
                                                                      ' False lets the appointment be exported.
                                                                      If ee.Appointment IsNot Nothing Then ee.Cancel = IsUserSelected(ee.Appointment.ResourceIds)
                                                                  End Sub

                AddHandler synchronizer.AppointmentSynchronized, Sub(ss As Object, ee As AppointmentSynchronizedEventArgs)
                                                                 End Sub
                AddHandler synchronizer.OnException, Sub(ss As Object, ee As ExchangeExceptionEventArgs)
                                                     End Sub

                ' ... e sincronize-o
                Dim current As Cursor = Cursor.Current
                ' The previous cursor is restored in Finally, so a failed Synchronize still leaves
                ' the normal cursor.
                Cursor.Current = Cursors.WaitCursor
                Try
                    synchronizer.Synchronize()
                Finally
                    Cursor.Current = current
                End Try

                ' Resets the bar to a neutral 0 of 100 after the run.
                txtSynchProgress.Properties.Maximum = 100
                txtSynchProgress.Position = 0
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns False for every collection, so the synchronizing handler never cancels an export.
    ''' </summary>
    Private Function IsUserSelected(ByVal appointmentResourceIdCollection As AppointmentResourceIdCollection) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Does nothing when contactInfo is empty; otherwise writes the contacts into the Outlook
    ''' Resources field and marks the item as a plain appointment rather than a meeting.
    ''' </summary>
    Private Sub SetOutlookAppointmentContactInfo(ByVal aptItem As DevExpress.XtraScheduler.Outlook.Interop._AppointmentItem, ByVal contactInfo As String, ByVal namesInfo As String)
        Dim outlookAppointment As Microsoft.Office.Interop.Outlook.AppointmentItem = CType(aptItem, Microsoft.Office.Interop.Outlook.AppointmentItem)
        If Not String.IsNullOrEmpty(contactInfo) Then
            outlookAppointment.Resources = contactInfo
            outlookAppointment.MeetingStatus = Microsoft.Office.Interop.Outlook.OlMeetingStatus.olNonMeeting
            ' All-day items get names on the same line: Location "Room 1" with namesInfo "A; B"
            ' becomes "Room 1 - A; B"; timed items get the names on a new line instead.
            If outlookAppointment.AllDayEvent Then
                outlookAppointment.Location = $"{outlookAppointment.Location} - {namesInfo}"
            Else
                outlookAppointment.Location = $"{outlookAppointment.Location}{vbCrLf}{namesInfo}"
            End If
        End If
    End Sub
#Region "Permissoes Edição"
    ''' <summary>
    ''' Permission comes from the Editable flag of the local Appointments entry with the same Id;
    ''' First throws if none matches. A null appointment leaves Allow at its default.
    ''' </summary>
    Private Sub schedulerControl_AllowAppointmentDelete(sender As Object, e As AppointmentOperationEventArgs) Handles schedulerControl.AllowAppointmentDelete
        If e.Appointment IsNot Nothing Then
            e.Allow = Appointments.Where(Function(a) a.Id = e.Appointment.Id).First.Editable
        End If
    End Sub

    ''' <summary>
    ''' Same Editable lookup as delete, so dragging is allowed exactly when deleting is.
    ''' </summary>
    Private Sub schedulerControl_AllowAppointmentDrag(sender As Object, e As AppointmentOperationEventArgs) Handles schedulerControl.AllowAppointmentDrag
        If e.Appointment IsNot Nothing Then
            e.Allow = Appointments.Where(Function(a) a.Id = e.Appointment.Id).First.Editable
        End If
    End Sub

    ''' <summary>
    ''' Same Editable lookup, gating opening the edit form.
    ''' </summary>
    Private Sub schedulerControl_AllowAppointmentEdit(sender As Object, e As AppointmentOperationEventArgs) Handles schedulerControl.AllowAppointmentEdit
        If e.Appointment IsNot Nothing Then
            e.Allow = Appointments.Where(Function(a) a.Id = e.Appointment.Id).First.Editable
        End If
    End Sub

    ''' <summary>
    ''' Same Editable lookup, gating resizing of the appointment's time span.
    ''' </summary>
    Private Sub schedulerControl_AllowAppointmentResize(sender As Object, e As AppointmentOperationEventArgs) Handles schedulerControl.AllowAppointmentResize
        If e.Appointment IsNot Nothing Then
            e.Allow = Appointments.Where(Function(a) a.Id = e.Appointment.Id).First.Editable
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Disposed or null appointments are skipped so no property of a released object is read.
    ''' </summary>
    Private Sub schedulerControl_InitAppointmentDisplayText(sender As Object, e As AppointmentDisplayTextEventArgs) Handles schedulerControl.InitAppointmentDisplayText
        If e.Appointment IsNot Nothing AndAlso Not e.Appointment.IsDisposed Then
            ' The description is stored as HTML; loading it into a RichEditDocumentServer and
            ' reading Text yields plain text for the view, and Using releases the server
            ' afterwards.
            If Not String.IsNullOrEmpty(e.Appointment.Description) Then
                Using rich As RichEditDocumentServer = New RichEditDocumentServer()
                    rich.HtmlText = e.Appointment.Description
                    If (Not String.IsNullOrEmpty(rich.HtmlText)) Then
                        e.Description = rich.Text
                    End If
                End Using
            End If

            ' contactInfo stays empty when no resource matches, and the separator below is
            ' appended regardless.
            Dim contactInfo As String = String.Empty

            If e.Appointment.ResourceIds IsNot Nothing AndAlso Resources.Where(Function(r) e.Appointment.ResourceIds.Contains(r.Id)).Any Then
                contactInfo = String.Join("; ", Resources.Where(Function(r) e.Appointment.ResourceIds.Contains(r.Id)).Select(Function(r) $"{IIf(String.IsNullOrEmpty(r.Name), r.Email, r.Name)}").ToArray())
            End If

            ' Mirrors the Outlook location format: all-day captions use " - ", timed ones a line
            ' break.
            If e.Appointment.AllDay Then
                e.Text += " - " & contactInfo
            Else
                e.Text += vbCrLf & contactInfo
            End If
        End If
    End Sub

    ''' <summary>
    ''' The event is raised before any copying, so listeners see the appointment before it takes the
    ''' duplicated values.
    ''' </summary>
    Private Sub schedulerControl_InitNewAppointment(sender As System.Object, e As DevExpress.XtraScheduler.AppointmentEventArgs) Handles schedulerControl.InitNewAppointment
        RaiseEvent ScheduleInitNewAppointmentEvent()
        ' In duplicate mode the first selected appointment's properties are copied onto the new
        ' one; the flag is cleared at once so only this new appointment is a copy. This needs at
        ' least one selected appointment.
        If (Me.IsInDuplicateMode) Then
            Dim helper As DevExpress.XtraScheduler.Native.AppointmentCopyHelper = New DevExpress.XtraScheduler.Native.AppointmentCopyHelper()
            helper.Assign(Me.schedulerControl.SelectedAppointments(0), e.Appointment)
            Me.IsInDuplicateMode = False
        End If
    End Sub

    Private Property IsInDuplicateMode As Boolean
        Get
            Return _IsInDuplicateMode
        End Get
        Set(value As Boolean)
            _IsInDuplicateMode = value
        End Set
    End Property

    ''' <summary>
    ''' The listener event is raised first, then items are appended according to which menu is
    ''' opening.
    ''' </summary>
    Private Sub schedulerControl_PopupMenuShowing(sender As Object, e As DevExpress.XtraScheduler.PopupMenuShowingEventArgs) Handles schedulerControl.PopupMenuShowing
        RaiseEvent ScheduleContextMenuOpeningEvent()
        If e.Menu.Id = SchedulerMenuItemId.DefaultMenu Then
            e.Menu.Items.Add(New SchedulerMenuItem(DictionaryController.Instance.GetDictionaryValue("Imprimir"), AddressOf DoBtPrint_Click) With {.BeginGroup = True})
        ElseIf e.Menu.Id = SchedulerMenuItemId.AppointmentMenu Then
            ' Duplicate and details are offered only for a single selection whose local entry is
            ' editable.
            If schedulerControl.SelectedAppointments.Count = 1 AndAlso Appointments.Any(Function(f) f.Id = CStr(schedulerControl.SelectedAppointments(0).Id) AndAlso f.Editable = True) Then
                e.Menu.Items.Add(New SchedulerMenuItem(DictionaryController.Instance.GetDictionaryValue("Duplicar"), AddressOf DuplicateAppointmendBtn_Click) With {.BeginGroup = True})
                ' Reloads the full appointment record from the database using the connection,
                ' employee, user and appointment id.
                Dim appt = Lanletia.Shared.Libraries.Scheduler.GetAppointment(StConnection, EmployeeId, UserId, BUtils.ACStr(schedulerControl.SelectedAppointments(0).Id))
                If appt IsNot Nothing Then

                    ' Adicione um item de menu
                    Dim createdBy As String = CStr(appt.UtCriacao)
                    ' Creator and editor start as raw ids and are replaced by the resource name
                    ' when a resource has that id; the lambdas below capture these values and the
                    ' record.
                    Dim changedBy As String = CStr(appt.UtAlt)
                    If Resources.Any(Function(r) r.Id = appt.UtCriacao) Then
                        createdBy = Resources.Where(Function(r) r.Id = appt.UtCriacao).FirstOrDefault().Name
                    End If
                    If Resources.Any(Function(r) r.Id = appt.UtAlt) Then
                        changedBy = Resources.Where(Function(r) r.Id = appt.UtAlt).FirstOrDefault().Name
                    End If
                    e.Menu.Items.Add(New SchedulerMenuItem(DictionaryController.Instance.GetDictionaryValue("Detalhes"), Sub(s, a) DetailsItem_Click(createdBy, changedBy, appt)) With {.BeginGroup = True})

                    ' Adicione um outro item de menu
                    e.Menu.Items.Add(New SchedulerMenuItem(DictionaryController.Instance.GetDictionaryValue("Mais informação"), Sub(s, a) AdditionalFieldsItem_Click(appt)) With {.BeginGroup = True})
                End If
            End If
            ' Notify is added to the appointment menu whenever Input equals this text, independent
            ' of selection count or editability.
            If Input.Equals("Estudos Clínicos") Then
                Dim btMenuItem = New SchedulerMenuItem(DictionaryController.Instance.GetDictionaryValue("Notificar"), AddressOf DoBtNotify_Click) With {.BeginGroup = True}
                btMenuItem.ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("Send")
                e.Menu.Items.Add(btMenuItem)
            End If
        End If

    End Sub

End Class
End Namespace
