Imports SharedScheduler = Lanletia.Shared.Libraries.Scheduler

''' <summary>Part 004's Scheduler.Schedule control on 003's scheduler.</summary>
Public Class ScheduleTests

    ''' <summary>Employee 1601 in sector 161, responsible for 161, and an appointment of theirs tomorrow at 10:00.</summary>
    Private Shared Function NovaMarcacao() As SharedScheduler.Appointment
        Executa("delete from ScheduleResources where ResourceId='1601' or ScheduleId in (select Id from Schedule where Subject like '%T16%'); delete from Schedule where Subject like '%T16%'; delete from IM_Users where Id=1601; delete from ColabSec where ColabID=1601; delete from Sector where Id=161; delete from RespColab where RespID=161; delete from Resp where Id=161")
        Executa("insert into Sector (Id, Descr) values (161, 'Oficina'); insert into ColabSec (ColabID, SectorId) values (1601, 161);
                 insert into IM_Users (Id, Name, Employee_Id, Email, Type, Active) values (1601, 'Ana T16', 1601, 'ana16@lanletia.test', 1, 1);
                 insert into Resp (Id, Descr, activo) values (161, 'Manutenção T16', 1); insert into RespColab (RespID, ColabID) values (161, 1601)")
        Dim amanha = Today.AddDays(1)
        Dim marcacao As New SharedScheduler.Appointment With {.Subject = "Revisão T16", .Location = "Oficina", .Description = "", .LabelId = 1, .StartDate = amanha.AddHours(10), .EndDate = amanha.AddHours(11),
            .Resources = New List(Of SharedScheduler.Appointment.Resource) From {New SharedScheduler.Appointment.Resource With {.ResourceId = "1601"}},
            .ExternalResources = New List(Of SharedScheduler.Appointment.ExternalResource)}
        Dim gravada = SharedScheduler.SetAppointment(Conexao, 1601, 1, marcacao)
        Assert.True(gravada.HasNoErrors, String.Join(" ", gravada.Excecoes.Select(Function(x) x.ToString())))
        Return marcacao
    End Function

    <Fact>
    Public Sub Schedule_ShowsCreatesMovesEditsAndDeletesAppointments()
        Dim marcacao = NovaMarcacao()
        Executa("delete from ScheduleLabels where Id in (1601, 1602); insert into ScheduleLabels (Id, Label, Color) values (1601, 'Reunião T16', '#FF0000'); insert into ScheduleLabels (Id, Label, Color) values (1602, 'Visita T16', 'Green')")
        ' The participants are not notified of the changes (the host loads the configuration at start).
        Configura("TaskManager", "AptNotif", "N")
        ConfigurationController.Reload(Conexao)
        Using form As New Form With {.Width = 1200, .Height = 800}
            Dim agenda As New Global.RalraVan.CommonComponents.Scheduler.Schedule("Agenda") With {.StConnection = Conexao, .UserId = 1, .EmployeeId = 1601, .ModuleId = 0, .AtivaTemporizador = False}
            Dim erros As New List(Of BError)
            AddHandler agenda.MsgErroEvent, Sub(e) erros.Add(e)
            form.Controls.Add(agenda)
            Mostra16(form)
            agenda.Initialize()
            Dim armazem = DirectCast(Membro16(agenda, "schedulerStorage"), DevExpress.XtraScheduler.SchedulerDataStorage)
            Assert.Contains(armazem.Appointments.Labels.Cast(Of DevExpress.XtraScheduler.AppointmentLabel), Function(l) l.DisplayName = "Visita T16" AndAlso l.Color.ToArgb() = Color.Green.ToArgb())

            ' Shown: the employee's appointment of tomorrow.
            Dim mostrada = armazem.Appointments.Cast(Of DevExpress.XtraScheduler.Appointment).Single(Function(a) CStr(a.Id) = marcacao.Id)
            Assert.Equal("Revisão T16", mostrada.Subject)

            ' Moved an hour later and renamed: saved through 003.
            mostrada.BeginUpdate()
            mostrada.Start = mostrada.Start.AddHours(1)
            mostrada.End = mostrada.End.AddHours(1)
            mostrada.Subject = "Revisão T16 (adiada)"
            mostrada.EndUpdate()
            Dim lida = SharedScheduler.GetAppointment(Conexao, 1601, 1, marcacao.Id)
            Assert.Equal("Revisão T16 (adiada)", lida.Subject)
            Assert.Equal(Today.AddDays(1).AddHours(11), lida.StartDate)

            ' Created in the storage for the employee: written with its resource, the storage gets the new id.
            Dim nova = armazem.CreateAppointment(DevExpress.XtraScheduler.AppointmentType.Normal)
            nova.Subject = "Visita T16"
            nova.Location = "Cliente"
            nova.Description = ""
            nova.Start = Today.AddDays(2).AddHours(9)
            nova.End = Today.AddDays(2).AddHours(10)
            nova.LabelKey = 1602
            nova.ResourceId = "1601"
            armazem.Appointments.Add(nova)
            Dim criada = SharedScheduler.GetAppointment(Conexao, 1601, 1, CStr(nova.Id))
            Assert.Equal("Visita T16", criada.Subject)
            Assert.Equal(1602, criada.LabelId)
            Assert.Equal({"1601"}, criada.Resources.Select(Function(r) r.ResourceId))

            ' Deleted.
            armazem.Appointments.Remove(mostrada)
            Assert.Null(SharedScheduler.GetAppointment(Conexao, 1601, 1, marcacao.Id))
            Assert.Equal(3, erros.Count)
            Assert.All(erros, Sub(e) Assert.False(e.HasErrors))
        End Using
    End Sub

End Class
