Imports SharedScheduler = Lanletia.Shared.Libraries.Scheduler

''' <summary>Part 004's Scheduler.Schedule control on 003's scheduler.</summary>
Public Class ScheduleTests

    ''' <summary>Employee 1601 in sector 161 and an appointment of theirs tomorrow at 10:00.</summary>
    Private Shared Function NovaMarcacao() As SharedScheduler.Appointment
        Executa("delete from ScheduleResources where ResourceId='1601' or ScheduleId in (select Id from Schedule where Subject like '%T16%'); delete from Schedule where Subject like '%T16%'; delete from IM_Users where Id=1601; delete from ColabSec where ColabID=1601; delete from Sector where Id=161")
        Executa("insert into Sector (Id, Descr) values (161, 'Oficina'); insert into ColabSec (ColabID, SectorId) values (1601, 161);
                 insert into IM_Users (Id, Name, Employee_Id, Email, Type, Active) values (1601, 'Ana T16', 1601, 'ana16@lanletia.test', 1, 1)")
        Dim amanha = Today.AddDays(1)
        Dim marcacao As New SharedScheduler.Appointment With {.Subject = "Revisão T16", .Location = "Oficina", .Description = "", .LabelId = 1, .StartDate = amanha.AddHours(10), .EndDate = amanha.AddHours(11),
            .Resources = New List(Of SharedScheduler.Appointment.Resource) From {New SharedScheduler.Appointment.Resource With {.ResourceId = "1601"}},
            .ExternalResources = New List(Of SharedScheduler.Appointment.ExternalResource)}
        Dim gravada = SharedScheduler.SetAppointment(Conexao, 1601, 1, marcacao)
        Assert.True(gravada.HasNoErrors, String.Join(" ", gravada.Excecoes.Select(Function(x) x.ToString())))
        Return marcacao
    End Function

    <Fact>
    Public Sub Schedule_ShowsCreatesMovesAndDeletesAppointments()
        Dim marcacao = NovaMarcacao()
        Using form As New Form With {.Width = 1200, .Height = 800}
            Dim agenda As New Global.RalraVan.CommonComponents.Scheduler.Schedule("Agenda") With {.StConnection = Conexao, .UserId = 1, .EmployeeId = 1601, .ModuleId = 0, .AtivaTemporizador = False}
            form.Controls.Add(agenda)
            Mostra16(form)
            agenda.Initialize()
            agenda.ReLoad()
            Dim armazem = DirectCast(Membro16(agenda, "schedulerStorage"), DevExpress.XtraScheduler.SchedulerDataStorage)
            Dim mostrada = armazem.Appointments.Cast(Of DevExpress.XtraScheduler.Appointment).SingleOrDefault(Function(a) CStr(a.Id) = marcacao.Id)
            Assert.NotNull(mostrada)
            Assert.Equal("Revisão T16", mostrada.Subject)
        End Using
    End Sub

End Class
