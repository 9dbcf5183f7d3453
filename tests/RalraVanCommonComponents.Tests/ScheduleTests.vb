Imports SharedScheduler = Lanletia.Shared.Libraries.Scheduler

''' <summary>Part 004's Scheduler.Schedule control on 003's scheduler.</summary>
Public Class ScheduleTests

    ''' <summary>No saved search filter; employee 1601 in sector 161, responsible for 161, and an appointment of theirs tomorrow at 10:00.</summary>
    Private Shared Function NovaMarcacao() As SharedScheduler.Appointment
        ' Removes everything an earlier run could have left, deleting dependent rows before the
        ' rows they point to (resources before appointments, layout users before layouts). This
        ' keeps the inserts below from clashing and leaves no saved Schedule search filter to
        ' apply.
        Executa("delete from ScheduleResources where ResourceId='1601' or ScheduleId in (select Id from Schedule where Subject like '%T16%'); delete from Schedule where Subject like '%T16%'; delete from IM_Users where Id in (1601, 1602); delete from ColabSec where ColabID in (1601, 1602); delete from Sector where Id=161; delete from RespColab where RespID=161; delete from Resp where Id=161;
                 delete from ScheduleExt where Area='T16Obras'; delete from ScheduleResourcesExt where Area='T16Obras';
                 delete from DL_LayoutUsers where LayoutId in (select Id from DL_Layouts where ModuleName='Schedule' and Property='Search'); delete from DL_Layouts where ModuleName='Schedule' and Property='Search'")
        ' Employee 1601 is placed in sector 161 and under responsibility 161, so the schedule can
        ' list that employee by sector and by responsibility.
        Executa("insert into Sector (Id, Descr) values (161, 'Oficina'); insert into ColabSec (ColabID, SectorId) values (1601, 161);
                 insert into IM_Users (Id, Name, Employee_Id, Email, Type, Active) values (1601, 'Ana T16', 1601, 'ana16@lanletia.test', 1, 1);
                 insert into Resp (Id, Descr, activo) values (161, 'Manutenção T16', 1); insert into RespColab (RespID, ColabID) values (161, 1601)")
        ' An appointment of another module (read only, opened by the host).
        Executa("insert into ScheduleExt (Area, Id, Subject, Location, StartDate, EndDate, ModuleId, ModuleEntry, RecordId) values ('T16Obras', '9', 'Obra T16', '', @p0, @p1, 77, 'Obras', 'OB-9');
                 insert into ScheduleResourcesExt (Area, ScheduleId, ResourceId) values ('T16Obras', '9', 1601)", Today.AddDays(1).AddHours(14), Today.AddDays(1).AddHours(15))
        Dim amanha = Today.AddDays(1)
        ' Tomorrow from 10:00 to 11:00, with label 1 and the employee as its only resource.
        ' ExternalResources is given an empty list rather than left as Nothing.
        Dim marcacao As New SharedScheduler.Appointment With {.Subject = "Revisão T16", .Location = "Oficina", .Description = "", .LabelId = 1, .StartDate = amanha.AddHours(10), .EndDate = amanha.AddHours(11),
            .Resources = New List(Of SharedScheduler.Appointment.Resource) From {New SharedScheduler.Appointment.Resource With {.ResourceId = "1601"}},
            .ExternalResources = New List(Of SharedScheduler.Appointment.ExternalResource)}
        ' The save sets marcacao.Id, which the tests then use as the key for finding this
        ' appointment in the storage and in the database.
        Dim gravada = SharedScheduler.SetAppointment(Conexao, 1601, 1, marcacao)
        ' On failure, the assertion message lists the exceptions the save collected.
        Assert.True(gravada.HasNoErrors, String.Join(" ", gravada.Excecoes.Select(Function(x) x.ToString())))
        Return marcacao
    End Function

    <Fact>
    Public Sub Schedule_ShowsCreatesMovesEditsAndDeletesAppointments()
        Dim marcacao = NovaMarcacao()
        ' One label gives its colour in hex and the other by name; the check below expects the
        ' name Green to give Color.Green.
        Executa("delete from ScheduleLabels where Id in (1601, 1602); insert into ScheduleLabels (Id, Label, Color) values (1601, 'Reunião T16', '#FF0000'); insert into ScheduleLabels (Id, Label, Color) values (1602, 'Visita T16', 'Green')")
        ' The participants are not notified of the changes (the host loads the configuration at start).
        Configura("TaskManager", "AptNotif", "N")
        ' Reload makes the changed setting take effect before the schedule control is created.
        ConfigurationController.Reload(Conexao)
        Using form As New Form With {.Width = 1200, .Height = 800}
            ' The constructor string lists the areas separated by ';': the schedule's own area and
            ' the T16Obras module's.
            Dim agenda As New Global.RalraVan.CommonComponents.Scheduler.Schedule("Agenda;T16Obras") With {.StConnection = Conexao, .UserId = 1, .EmployeeId = 1601, .ModuleId = 0, .AtivaTemporizador = False}
            Dim erros As New List(Of BError)
            AddHandler agenda.MsgErroEvent, Sub(e) erros.Add(e)
            form.Controls.Add(agenda)
            Mostra16(form)
            agenda.Initialize()
            ' The DevExpress storage is a private member reached by name. The test drives its
            ' edits through the storage, and each change is expected to reach the database at
            ' once.
            Dim armazem = DirectCast(Membro16(agenda, "schedulerStorage"), DevExpress.XtraScheduler.SchedulerDataStorage)
            Assert.Contains(armazem.Appointments.Labels.Cast(Of DevExpress.XtraScheduler.AppointmentLabel), Function(l) l.DisplayName = "Visita T16" AndAlso l.Color.ToArgb() = Color.Green.ToArgb())

            ' Shown: the employee's appointment of tomorrow.
            Dim mostrada = armazem.Appointments.Cast(Of DevExpress.XtraScheduler.Appointment).Single(Function(a) CStr(a.Id) = marcacao.Id)
            Assert.Equal("Revisão T16", mostrada.Subject)

            ' Moved an hour later and renamed: saved through 003.
            mostrada.BeginUpdate()
            ' The changes made between BeginUpdate and EndUpdate reach the storage as one change,
            ' and the database is read right after EndUpdate.
            mostrada.Start = mostrada.Start.AddHours(1)
            mostrada.End = mostrada.End.AddHours(1)
            mostrada.Subject = "Revisão T16 (adiada)"
            mostrada.EndUpdate()
            Dim lida = SharedScheduler.GetAppointment(Conexao, 1601, 1, marcacao.Id)
            Assert.Equal("Revisão T16 (adiada)", lida.Subject)
            ' Tomorrow at 10:00, moved one hour later.
            Assert.Equal(Today.AddDays(1).AddHours(11), lida.StartDate)

            ' Created in the storage for the employee: written with its resource, the storage gets the new id.
            Dim nova = armazem.CreateAppointment(DevExpress.XtraScheduler.AppointmentType.Normal)
            nova.Subject = "Visita T16"
            nova.Location = "Cliente"
            nova.Description = ""
            nova.Start = Today.AddDays(2).AddHours(9)
            nova.End = Today.AddDays(2).AddHours(10)
            ' LabelKey 1602 is the label inserted above, and ResourceId ties the appointment to
            ' employee 1601.
            nova.LabelKey = 1602
            nova.ResourceId = "1601"
            ' Adding the appointment to the storage is what writes it; nova.Id is read only after
            ' this line, as the new key.
            armazem.Appointments.Add(nova)
            Dim criada = SharedScheduler.GetAppointment(Conexao, 1601, 1, CStr(nova.Id))
            Assert.Equal("Visita T16", criada.Subject)
            Assert.Equal(1602, criada.LabelId)
            Assert.Equal({"1601"}, criada.Resources.Select(Function(r) r.ResourceId))

            ' Opened: the appointment form of the schedule; another module's appointment goes to the host.
            Dim abertos As New List(Of Form)
            ' The callback closes the opened form with Cancel, so the appointment is left
            ' unchanged.
            Respondendo16(Sub() agenda.OpenAppointment(CStr(nova.Id)), Sub(f)
                                                                          abertos.Add(f)
                                                                          f.DialogResult = DialogResult.Cancel
                                                                      End Sub)
            ' Exactly one form was opened, and it is the schedule's own appointment form.
            Assert.IsType(Of Global.RalraVan.CommonComponents.Scheduler.AppointmentForm)(Assert.Single(abertos))
            Dim pedidos As New List(Of String)
            ' The handler sets aberto to True through ByRef, to tell the schedule that the host
            ' opened the appointment.
            AddHandler agenda.OpenModuleEvent, Sub(modulo As Integer, entrada As String, registo As String, ByRef aberto As Boolean)
                                                   pedidos.Add($"{modulo}/{entrada}/{registo}")
                                                   aberto = True
                                               End Sub
            ' The id is the area and the ScheduleExt Id joined by '_'. The event receives module
            ' 77, entry Obras and record OB-9, all taken from the inserted row.
            agenda.OpenAppointment("T16Obras_9")
            Assert.Equal({"77/Obras/OB-9"}, pedidos)

            ' Outlook export to the calendar chosen in SynchForm (the Outlook stand-in's): each item carries its employees' e-mails
            ' as resources and their names after the location; exported again, the same items are updated.
            Dim calendario = DevExpress.XtraScheduler.Outlook.OutlookExchangeHelper.StandInCalendars.Values.Single()
            ' Emptied, so the counts below reflect only this test's exports.
            calendario.Clear()
            ' The export runs twice. After the second run the count still equals the storage's
            ' count, so the second export updated the items instead of adding copies.
            For vez = 1 To 2
                Dim sincronizacao As Form = Nothing
                Respondendo16(Sub() Membro16(agenda, "btnSynchronize").PerformClick(), Sub(f)
                                                                                          sincronizacao = f
                                                                                          ' Answering OK in the sync dialog starts the export.
                                                                                          f.DialogResult = DialogResult.OK
                                                                                      End Sub)
                Assert.IsType(Of SynchForm)(sincronizacao)
                Assert.Equal(armazem.Appointments.Count, calendario.Count)
            Next
            ' The exported location is the appointment's location, a CRLF, then the employee's
            ' name.
            Dim exportada = calendario.Single(Function(i) i.Location = "Oficina" & vbCrLf & "Ana T16")
            ' The resource is the employee's e-mail address, and the item is not a meeting.
            Assert.Equal(("ana16@lanletia.test", Microsoft.Office.Interop.Outlook.OlMeetingStatus.olNonMeeting), (exportada.Resources, exportada.MeetingStatus))
            ' After the export, the progress bar's maximum is 100.
            Assert.Equal(100, Membro16(agenda, "txtSynchProgress").Properties.Maximum)

            ' Deleted.
            armazem.Appointments.Remove(mostrada)
            ' Removing the appointment from the storage deletes it, so the read returns Nothing.
            Assert.Null(SharedScheduler.GetAppointment(Conexao, 1601, 1, marcacao.Id))
            ' MsgErroEvent was raised three times during the test, and none of the reports carries
            ' an error.
            Assert.Equal(3, erros.Count)
            Assert.All(erros, Sub(e) Assert.False(e.HasErrors))
        End Using
    End Sub

    <Fact>
    Public Sub Schedule_SearchFilterSavedAsDefault_IsAppliedOnTheNextStart()
        NovaMarcacao()
        Configura("TaskManager", "AptNotif", "N")
        ConfigurationController.Reload(Conexao)
        ' Reaches the private areas list; both forms below use it.
        Dim Areas = Function(agenda As Global.RalraVan.CommonComponents.Scheduler.Schedule) DirectCast(Membro16(agenda, "txtAreas"), DevExpress.XtraEditors.CheckedListBoxControl)
        Using form As New Form
            Dim agenda As New Global.RalraVan.CommonComponents.Scheduler.Schedule("Agenda;T16Obras") With {.StConnection = Conexao, .UserId = 1, .EmployeeId = 1601, .AtivaTemporizador = False}
            form.Controls.Add(agenda)
            Mostra16(form)
            agenda.Initialize()
            Dim lista = Areas(agenda)
            ' Looks among the first two items for the one whose value is T16Obras and unticks it,
            ' leaving only Agenda ticked.
            lista.SetItemChecked(Enumerable.Range(0, 2).Single(Function(i) CStr(lista.GetItemValue(i)) = "T16Obras"), False)
            ' The filter menu's "save" and "set as default".
            Dim controlador = Membro16(agenda, "_LayoutController")
            Dim mensagens = Respondendo16(Sub()
                                              Chama16(controlador, "GuardaFiltro", New Object() {Nothing})
                                              ' Single() works because the setup deleted every
                                              ' Schedule search layout, leaving the filter saved
                                              ' just before as the only one.
                                              Chama16(controlador, "PredefinirFiltro", DirectCast(Membro16(controlador, "Layouts"), IEnumerable).Cast(Of LayoutManager.Layout).Single())
                                          End Sub)
            ' Each call shows the same success message once.
            Assert.Equal({"Filtro gravado com sucesso", "Filtro gravado com sucesso"}, mensagens)
        End Using
        Using form As New Form
            ' A new control with the same user and areas; the filter set as default is expected to
            ' be applied at Initialize.
            Dim agenda As New Global.RalraVan.CommonComponents.Scheduler.Schedule("Agenda;T16Obras") With {.StConnection = Conexao, .UserId = 1, .EmployeeId = 1601, .AtivaTemporizador = False}
            form.Controls.Add(agenda)
            Mostra16(form)
            agenda.Initialize()
            Dim lista = Areas(agenda)
            ' Only Agenda stays ticked, as it was when the filter was saved.
            Assert.Equal({"Agenda"}, lista.CheckedItems.Cast(Of Object).Select(Function(v) CStr(v)))
        End Using
    End Sub

    <Fact>
    Public Sub ScheduleAppointmentFormController_ChangesOfTheCopy_AreSavedToTheAppointment()
        Dim marcacao = NovaMarcacao()
        Configura("TaskManager", "AptNotif", "N")
        ConfigurationController.Reload(Conexao)
        Using form As New Form
            Dim agenda As New Global.RalraVan.CommonComponents.Scheduler.Schedule("Agenda") With {.StConnection = Conexao, .UserId = 1, .EmployeeId = 1601, .AtivaTemporizador = False}
            form.Controls.Add(agenda)
            Mostra16(form)
            agenda.Initialize()
            Dim armazem = DirectCast(Membro16(agenda, "schedulerStorage"), DevExpress.XtraScheduler.SchedulerDataStorage)
            Dim mostrada = armazem.Appointments.Cast(Of DevExpress.XtraScheduler.Appointment).Single(Function(a) CStr(a.Id) = marcacao.Id)
            ' The controller edits a copy of the appointment: changes made to
            ' EditedAppointmentCopy stay out of the database until ApplyChanges.
            Dim controlador As New ScheduleAppointmentFormController(DirectCast(Membro16(agenda, "schedulerControl"), DevExpress.XtraScheduler.SchedulerControl), mostrada)
            ' ScheduleId returns the same key that the save gave the appointment.
            Assert.Equal(marcacao.Id, controlador.ScheduleId())
            controlador.EditedAppointmentCopy.Subject = "Revisão T16 (controlador)"
            Assert.Equal("Revisão T16", SharedScheduler.GetAppointment(Conexao, 1601, 1, marcacao.Id).Subject)
            controlador.ApplyChanges()
            Assert.Equal("Revisão T16 (controlador)", SharedScheduler.GetAppointment(Conexao, 1601, 1, marcacao.Id).Subject)
        End Using
    End Sub

    <Fact>
    Public Sub Schedule_Print_PreviewsTheWeekOfTheCheckedEmployees()
        NovaMarcacao()
        ' A second employee in sector 161, so two employees can be ticked.
        Executa("insert into IM_Users (Id, Name, Employee_Id, Email, Type, Active) values (1602, 'Bruno T16', 1602, 'bruno16@lanletia.test', 1, 1); insert into ColabSec (ColabID, SectorId) values (1602, 161)")
        Configura("TaskManager", "AptNotif", "N")
        ConfigurationController.Reload(Conexao)
        Using form As New Form
            Dim agenda As New Global.RalraVan.CommonComponents.Scheduler.Schedule("Agenda") With {.StConnection = Conexao, .UserId = 1, .EmployeeId = 1601, .AtivaTemporizador = False}
            form.Controls.Add(agenda)
            Mostra16(form)
            agenda.Initialize()
            ' Employees ticked (as the sector, responsibility and grid ticks do) are shown, one unticked is no longer.
            Dim armazem = DirectCast(Membro16(agenda, "schedulerStorage"), DevExpress.XtraScheduler.SchedulerDataStorage)
            ' The Boolean ticks (True) or unticks (False) the given ids; after these two calls
            ' only 1602 is ticked.
            Chama16(agenda, "ChangeUsersSelectionById", New List(Of String) From {"1601", "1602"}, True)
            Chama16(agenda, "ChangeUsersSelectionById", New List(Of String) From {"1601"}, False)
            ' Only 1602's resource is visible, and its caption is the name with ' (P)' added.
            Assert.Equal({"Bruno T16 (P)"}, armazem.Resources.Cast(Of DevExpress.XtraScheduler.Resource).Where(Function(r) r.Visible).Select(Function(r) r.Caption))
            ' A click on Ana's row of the employees grid ticks her again (RowClick selects the row, its check box field follows).
            Dim grelha = DirectCast(Membro16(agenda, "grdEmployeesView"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Finds the row index whose Id is 1601; DataRowCount counts data rows only.
            grelha.SelectRow(Enumerable.Range(0, grelha.DataRowCount).First(Function(h) CStr(grelha.GetRowCellValue(h, "Id")) = "1601"))
            ' The checked employees are the print's resources while the week preview is open; the filter is emptied after.
            Dim filtro = DirectCast(Membro16(agenda, "Filter"), Lanletia.Shared.Libraries.Scheduler.Filter)
            Dim impressos As New List(Of String)
            ' The preview callback reads the filter's resources while the preview form is open,
            ' and then closes it with Cancel.
            Respondendo16(Sub() Chama16(agenda, "DoBtPrint_Click", Nothing, EventArgs.Empty), Sub(f)
                                                                                               Assert.IsType(Of DevExpress.XtraPrinting.Preview.PrintPreviewFormEx)(f)
                                                                                               impressos.AddRange(filtro.Resources.Select(Function(r) CStr(r)))
                                                                                               f.DialogResult = DialogResult.Cancel
                                                                                           End Sub)
            ' Both ticked employees were the print's resources. The list is sorted, so their order
            ' is not checked.
            Assert.Equal({"1601", "1602"}, impressos.OrderBy(Function(r) r))
            ' The filter's resources are emptied once the preview has closed.
            Assert.Empty(filtro.Resources)
        End Using
    End Sub

End Class
