''' <summary>Scheduler of part 003 (appointments, resources, sectors, areas, responsibilities), through the SQL Server stand-in.</summary>
Public Class SchedulerTests

    ''' <summary>Employee 6401 in sector 64 with a piece of equipment there; employee 6403 in another sector.</summary>
    Private Shared Sub Equipa()
        ' Removes everything the setup writes, including AMS_Integra row 64 used by the areas
        ' check, so rows from an earlier run cannot turn up as duplicates.
        Executa("delete from IM_Users where Id between 6401 and 6403; delete from ColabSec where ColabID in (6401, 6403); delete from EquipLoc where EquipID=6402; delete from Equip where ID=6402;
                 delete from Sector where Id in (64, 65); delete from RespColab where RespID=64; delete from Resp where Id=64; delete from ScheduleExt where Area='T6Manutencao'; delete from ScheduleResourcesExt where Area='T6Manutencao'; delete from AMS_Integra where Id=64")
        ' IM_Users row 6402 has Type 20004 and no employee, and it is the equipment; EquipLoc and
        ' Equip both place it in sector 64. The Ext tables add entry 7 of area T6Manutencao,
        ' booked for 6401.
        Executa("insert into Sector (Id, Descr) values (64, 'Laboratório'); insert into Sector (Id, Descr) values (65, 'Armazém');
                 insert into ColabSec (ColabID, SectorId) values (6401, 64); insert into ColabSec (ColabID, SectorId) values (6403, 65);
                 insert into IM_Users (Id, Name, Employee_Id, Email, Type, Active) values (6401, 'Ana', 6401, 'ana@lanletia.test', 1, 1);
                 insert into IM_Users (Id, Name, Employee_Id, Email, Type, Active) values (6402, 'Balança', null, '', 20004, 1);
                 insert into IM_Users (Id, Name, Employee_Id, Email, Type, Active) values (6403, 'Rui', 6403, 'rui@lanletia.test', 1, 1);
                 insert into EquipLoc (EquipID, SectorId) values (6402, 64); insert into Equip (ID, LocActualSectorId) values (6402, 64);
                 insert into Resp (Id, Descr, activo) values (64, 'Qualidade', 1); insert into RespColab (RespID, ColabID) values (64, 6401);
                 insert into ScheduleExt (Area, Id, Subject, StartDate, EndDate) values ('T6Manutencao', '7', 'Calibração', '2031-05-02 09:00', '2031-05-02 10:00');
                 insert into ScheduleResourcesExt (Area, ScheduleId, ResourceId) values ('T6Manutencao', '7', 6401)")
    End Sub

    <Fact>
    Public Sub Appointments_WrittenReadAndDeleted_WithResourcesSectorsAreasAndResponsibilities()
        Equipa()
        ' Makes sure a Company row exists before setting its time zone, which GetEmpresaTimeZone
        ' then returns as stored.
        Executa("if not exists (select 1 from Company) insert into Company (ID) values (1); update Company set TimeZone='Romance Standard Time'")
        Assert.Equal("Romance Standard Time", Scheduler.GetEmpresaTimeZone(Conexao))

        ' Employee 6401 sees itself and the equipment of its sector as resources. The ids are
        ' strings, and they are sorted so that order does not matter.
        Assert.Equal({"6401", "6402"}, Scheduler.GetResources(Conexao, 6401, 0).Select(Function(r) r.Id).OrderBy(Function(i) i))
        ' Employee 6401 belongs to one sector only, so Single holds. That sector's resources list
        ' both ids, 6401 and 6402.
        Dim sector = Scheduler.GetSectors(Conexao, 6401, 0).Single()
        Assert.Equal("Laboratório", sector.Name)
        Assert.Equal({"6401", "6402"}, sector.Resources.Select(Function(r) r.EmployeeId).OrderBy(Function(i) i))
        ' Responsibility 64 lists only the one employee linked to it through RespColab.
        Assert.Equal({"6401"}, Scheduler.GetResponsibilities(Conexao, 6401, 0).Single(Function(r) r.Id = "64").Resources.Select(Function(r) r.EmployeeId))
        ' Another sector's employee also sees the sector that holds the equipment.
        Assert.Equal({"Armazém", "Laboratório"}, Scheduler.GetSectors(Conexao, 6403, 0).Select(Function(s) s.Name))

        ' An integration row with IntegraAgenda set to 1 adds a third kind of area, keyed as the
        ' integration id, a bar and the area name. The row is deleted right after the read so the
        ' other tests don't see it.
        Executa("insert into AMS_Integra (Id, ConnectionString, IntegraAgenda) values (64, @p0, 1)", Conexao)
        Dim areas = Scheduler.GetAreas(Conexao, 6401, 0).Select(Function(a) a.Id).ToList()
        Executa("delete from AMS_Integra where Id=64")
        ' Agenda is the scheduler's own area, and T6Manutencao comes from the ScheduleExt entries.
        Assert.Contains("Agenda", areas)
        Assert.Contains("T6Manutencao", areas)
        Assert.Contains("64|T6Manutencao", areas)

        ' The appointment has two internal resources given by string id and one external resource
        ' given only by an email.
        Dim marcacao As New Scheduler.Appointment With {.Subject = "Reunião T6", .Location = "Sala 1", .LabelId = 2, .Description = "Plano",
            .StartDate = #2031-05-02 14:00#, .EndDate = #2031-05-02 15:00#,
            .Resources = New List(Of Scheduler.Appointment.Resource) From {New Scheduler.Appointment.Resource With {.ResourceId = "6401"}, New Scheduler.Appointment.Resource With {.ResourceId = "6402"}},
            .ExternalResources = New List(Of Scheduler.Appointment.ExternalResource) From {New Scheduler.Appointment.ExternalResource("cliente@lanletia.test")}}
        ' The first save creates the appointment. Its Id is read from marcacao afterwards, so the
        ' save is expected to fill it in.
        Assert.True(Scheduler.SetAppointment(Conexao, 6401, 1, marcacao).HasNoErrors)

        ' Saving the same object again has to update it: the read below must show one resource and
        ' the new subject for this Id.
        marcacao.Resources.RemoveAll(Function(r) r.ResourceId = "6402")
        marcacao.Subject = "Reunião T6 (alterada)"
        Assert.True(Scheduler.SetAppointment(Conexao, 6401, 1, marcacao).HasNoErrors)

        ' The one-day window and resource 6401 cover both the new appointment and external entry
        ' 7.
        Dim filtro As New Scheduler.Filter With {.From = #2031-05-02#, .To = #2031-05-03#, .Areas = New List(Of String) From {"Agenda", "T6Manutencao"}, .Resources = New List(Of String) From {"6401"}}
        Dim lidas = Scheduler.GetAppointments(Conexao, 6401, 1, filtro)
        Dim lida = lidas.Single(Function(a) a.Id = marcacao.Id)
        Assert.Equal("Reunião T6 (alterada)", lida.Subject)
        Assert.Equal({"6401"}, lida.Resources.Select(Function(r) r.ResourceId))
        Assert.Equal("cliente@lanletia.test", lida.ExternalResources.Single().Email)
        ' External entries come back with an id made of the area, an underscore and the entry id,
        ' and they are marked as not editable.
        Assert.Contains(lidas, Function(a) a.Id = "T6Manutencao_7" AndAlso Not a.Editable)

        ' After the delete, reading by id gives Nothing.
        Assert.True(Scheduler.DeleteAppointment(Conexao, 6401, 1, lida).HasNoErrors)
        Assert.Null(Scheduler.GetAppointment(Conexao, 6401, 1, marcacao.Id))
    End Sub

    <Fact>
    Public Sub Alerts_AreSentForDueAppointments_AndEachIsMarkedAsAlerted()
        Equipa()
        ' The alert job reads its template and SMTP account from the TaskManager settings of this
        ' configuration.
        DbConfig("T6Agenda")
        Configura("TaskManager", "AptTemplateALERT", "6410")
        Configura("TaskManager", "AptSMTPAccount", "6410")
        ' The account uses port 25 on the local host. The test checks the queued WNotif rows, not
        ' delivered mail.
        Executa("delete from WNotifAccount where ID=6410; insert into WNotifAccount (ID, Descr, SMTPFrom, SMTPHost, SMTPPort, SMTPUserName, SMTPPassword, IsDefault, EmailType) values (6410, 'Agenda', 'agenda@lanletia.test', '127.0.0.1', 25, 'agenda', '', 0, 1);
                 delete from WNotifTemplates where Id=6410; insert into WNotifTemplates (Id, Description, Template, Active, Subject, Type, Tipo) values (6410, 'Lembrete', '<p>Lembrete</p>', 1, 'Lembrete', 'T6Lembrete', 1);
                 delete from Schedule where Id=6410; delete from ScheduleResources where ScheduleId=6410;
                 insert into ScheduleExt (Area, Id, Subject, StartDate, EndDate) values ('T6Manutencao', '8', 'Inventário', dateadd(hour, -1, getdate()), dateadd(hour, 1, getdate()));
                 insert into ScheduleResourcesExt (Area, ScheduleId, ResourceId) values ('T6Manutencao', '8', 6401)")
        ' The Finally block resets the template setting and removes the rows inserted here, even
        ' when an assertion fails.
        Try
            ' With no appointment due, an entry of another area that spans the current time is not alerted.
            Assert.True(New Scheduler().ProcessaNotificacoes("T6Agenda").HasNoErrors)

            ' An appointment starting in one hour, with AlertaValor 2 and AlertaTipo 1 on resource
            ' 6401, which the test expects to be due at this run.
            Executa("insert into Schedule (Id, Subject, Location, LabelId, StartDate, EndDate, AllDayEvent, ShowAs, Description, AlertaValor, AlertaTipo, Activo, DataCriacao, UtCriacao, DataAlt, UtAlt)
                     values (6410, 'Auditoria', '', 1, dateadd(hour, 1, getdate()), dateadd(hour, 2, getdate()), 0, 0, '', 2, 1, 1, getdate(), 1, getdate(), 1);
                     insert into ScheduleResources (ScheduleId, Ln, ResourceId, Activo) values (6410, 1, 6401, 1)")
            Assert.True(New Scheduler().ProcessaNotificacoes("T6Agenda").HasNoErrors)
            ' The job stores the id of the WNotif it queued on the appointment row. That id leads
            ' to the recipient: the email of resource 6401.
            Dim aviso = CInt(Executa("select UltimaNotificacaoAlertaId from Schedule where Id=6410"))
            Assert.Equal("ana@lanletia.test", CStr(Executa("select Email from WNotifDest where NotifID=@p0", aviso)))
        Finally
            Configura("TaskManager", "AptTemplateALERT", "0")
            ' Entry 8 is removed by area and id, which leaves entry 7 from Equipa in place.
            Executa("delete from Schedule where Id=6410; delete from ScheduleResources where ScheduleId=6410; delete from ScheduleExt where Area='T6Manutencao' and Id='8'")
        End Try
    End Sub

End Class
