' Reads and writes calendar appointments kept in the Schedule, ScheduleResources and
' ScheduleExternalResources tables. It also merges in read-only entries from ScheduleExt tables,
' both in the local database and in each AMS_Integra database flagged with IntegraAgenda, and
' sends templated e-mail notifications about appointments. Each write comes as a pair: a
' connection-string overload opens a connection and transaction, calls the transaction overload,
' and commits only when the returned BError has no errors, otherwise rolling back. The transaction
' overloads load the affected rows into a DataSet, edit them in memory, push the changes through
' data adapters bound to that transaction, and then optionally call SendNotification inside it, so
' an exception there reaches the wrapper's rollback. GetAppointments serves both ordinary queries
' and ProcessaNotificacoes, which picks appointments whose alert is due and records the sent
' notification on each row so that later runs skip it.
Imports System.Net.Mail
Imports System.Text
Imports System.ComponentModel.Composition
Imports Microsoft.Data.SqlClient
Imports Lanletia.GalveTor.Shared.Libraries

''' <summary>
''' Holds the nested data types and Shared data-access methods. ProcessaNotificacoes is the only
''' instance member, so a caller needs an instance just for the alert run.
''' </summary>
Public Class Scheduler

    ''' <summary>
    ''' Chooses which TaskManager template SendNotification reads from the configuration. Alert also
    ''' makes SendNotification store the resulting notification Id on the Schedule row.
    ''' </summary>
    Private Enum enumOperation
        Insert = 1
        Update = 2
        Delete = 3
        Alert = 4
    End Enum

#Region "CLASSES"

    ''' <summary>
    ''' Exported through MEF as INotificationAttributes with a NonShared policy, so every import
    ''' gets its own instance. The parameterless constructor serves that discovery, and there only
    ''' Identifier and Name are filled.
    ''' </summary>
    <Export(GetType(Notifications.INotificationAttributes))>
    <PartCreationPolicy(CreationPolicy.NonShared)>
    Public Class AppointmentItemNotification
        Implements Notifications.INotificationAttributes

        Public Property Identifier As String Implements Notifications.INotificationAttributes.Identifier
        Public Property Name As String Implements Notifications.INotificationAttributes.Name


        Public Sub New()
            Identifier = "AppointmentItemNotification"
            Name = "Agendamento (TaskManager)"
        End Sub

        ''' <summary>
        ''' Flattens an appointment into text for the notification. LabelId becomes a string, both
        ''' dates use the culture-dependent full date/time pattern "F", and the resource names are
        ''' joined with a comma and a space, e.g. Room 1 and Room 2 become "Room 1, Room 2".
        ''' Resources must not be Nothing, because Select is called on it directly.
        ''' </summary>
        Public Sub New(Appointment As Appointment, Resources As List(Of Resource))
            Identifier = "AppointmentItemNotification"
            Name = "Agendamento (TaskManager)"

            Me.Id = Appointment.Id
            Me.Description = Appointment.Description
            Me.Subject = Appointment.Subject
            Me.Location = Appointment.Location
            Me.LabelId = Appointment.LabelId.ToString
            Me.StartDate = Appointment.StartDate.ToString("F")
            Me.EndDate = Appointment.EndDate.ToString("F")
            Me.Resources = String.Join(", ", Resources.Select(Function(c) $"{c.Name}"))

        End Sub

        ''' <summary>
        ''' Every appointment value is held as a string, so the notification receives it as
        ''' ready-made text rather than as typed data.
        ''' </summary>
        Public Property Id As String
        Public Property Subject As String
        Public Property Location As String
        Public Property LabelId As String
        Public Property StartDate As String
        Public Property EndDate As String
        Public Property Description As String
        Public Property Resources As String

        ''' <summary>
        ''' Both interface dictionaries are left unset by the two constructors here.
        ''' </summary>
        Public Property AditionalFields As Dictionary(Of String, Object) Implements Notifications.INotificationAttributes.AditionalFields
        Public Property PropertyDescriptions As Dictionary(Of String, String) Implements Notifications.INotificationAttributes.PropertyDescriptions
    End Class

    ''' <summary>
    ''' In-memory form of one appointment. Local rows keep their numeric Schedule Id, while
    ''' ScheduleExt rows get an Id composed as Area_Id and come back with Editable False.
    ''' </summary>
    Public Class Appointment

        Public Property Id As String
        Public Property Area As String
        Public Property Subject As String
        Public Property Location As String
        Public Property LabelId As Integer
        Public Property StartDate As DateTime
        Public Property EndDate As DateTime
        Public Property AllDayEvent As Boolean
        Public Property ShowAs As Integer
        Public Property Description As String
        Public Property DataCriacao As DateTime
        Public Property UtCriacao As Integer
        Public Property DataAlt As DateTime
        Public Property UtAlt As Integer

        ''' <summary>
        ''' Read by SetAppointment and DeleteAppointment: they call SendNotification after writing
        ''' only when this is True.
        ''' </summary>
        Public Property Notify As Boolean = False

        ''' <summary>
        ''' ModuleId, ModuleEntry and RecordId are filled only for ScheduleExt rows, and only when
        ''' the loaded table has those columns.
        ''' </summary>
        Public Property ModuleId As Nullable(Of Integer) = Nothing
        Public Property ModuleEntry As String = Nothing
        Public Property RecordId As String = Nothing

        ''' <summary>
        ''' AlertaTipo selects the unit used by the pending-alert query in GetAppointments (0 days,
        ''' 1 hours, 2 minutes), and AlertaValor says how many of those units before StartDate the
        ''' alert becomes due. For example, type 1 with value 2 on a 15:00 start is due from 13:00.
        ''' </summary>
        Public Property AlertaValor As Nullable(Of Integer) = Nothing
        Public Property AlertaTipo As Nullable(Of Integer) = Nothing


        ''' <summary>
        ''' Written to the database by SendNotification after an alert. Any value other than null or
        ''' 0 keeps the appointment out of later pending-alert queries.
        ''' </summary>
        Public Property UltimaNotificacaoAlertaId As Nullable(Of Integer) = Nothing

        ''' <summary>
        ''' These Friend fields are written only inside the assembly, by the mapping in
        ''' GetAppointments and by SetAppointment, and are exposed read-only below.
        ''' </summary>
        Friend _Editable As Boolean = True

        Friend _EventoId As String = Nothing

        ''' <summary>
        ''' SetAppointment sets this to False when an existing appointment is edited, and that value
        ''' is what lands in the Sincronizado column.
        ''' </summary>
        Friend _Sincronizado As Boolean = False

        Friend _Activo As Boolean = False

        Public ReadOnly Property Editable As Boolean
            Get
                Return _Editable
            End Get
        End Property

        Public ReadOnly Property EventoId As String
            Get
                Return _EventoId
            End Get
        End Property

        Public ReadOnly Property Sincronizado As Boolean
            Get
                Return _Sincronizado
            End Get
        End Property

        Public ReadOnly Property Activo As Boolean
            Get
                Return _Activo
            End Get
        End Property

        ''' <summary>
        ''' SetAppointment and SendNotification iterate both lists without null checks, so each must
        ''' exist, even if empty, whenever an appointment is saved or notified.
        ''' </summary>
        Public Property Resources As List(Of Resource)
        Public Property ExternalResources As List(Of ExternalResource)

        ''' <summary>
        ''' Carries only the IM_Users Id, which SendNotification matches against
        ''' Scheduler.Resource.Id to find recipients.
        ''' </summary>
        Public Class Resource
            Public Property ResourceId As String
        End Class

        Public Class ExternalResource

            Public Sub New()

            End Sub

            Public Sub New(ByVal email As String)
                Me.Email = email
            End Sub

            Public Property Email As String
        End Class

        ''' <summary>
        ''' Builds an XML fragment with one ResourceId element per resource, the elements joined by
        ''' CR LF. For example, Ids 4 and 7 give the opening ResourceIds tag, an element with
        ''' Value="4", a line break, an element with Value="7" and the closing tag. When Resources
        ''' is Nothing the result is an empty string, while an empty list yields only the opening
        ''' and closing tags.
        ''' </summary>
        Public ReadOnly Property ResourceIds As String
            Get
                If Resources IsNot Nothing Then
                    Return ("<ResourceIds>" & String.Join(vbCrLf, Resources.Select(Function(r) String.Format("<ResourceId Type=""System.String"" Value=""{0}""/>", r.ResourceId))) & "</ResourceIds>")
                Else
                    Return ""
                End If
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A row of IM_Users, either a person or an equipment item, told apart by Type.
    ''' </summary>
    Public Class Resource

        Public Property Id As String
        Public Property Name As String
        ''' <summary>
        ''' The Name followed by " (E)" for equipment or " (P)" for anything else, as built by
        ''' GetResources.
        ''' </summary>
        Public Property NameAndType As String
        Public Property Email As String
        ''' <summary>
        ''' Text form of Employee_Id. SendNotification only turns resources with a numeric value
        ''' here into recipients.
        ''' </summary>
        Public Property EmployeeId As String
        Public Property Type As ResourceType
        Public Property Photo As Byte()
        ''' <summary>
        ''' Language code of the country of the linked employee, or the principal WLanguages code as
        ''' a fallback. SendNotification groups recipients by it to choose the template language.
        ''' </summary>
        Public Property LanguageCode As String

    End Class

    ''' <summary>
    ''' A responsibility with its members. GetResponsibilities fills only EmployeeId on each member
    ''' Resource.
    ''' </summary>
    Public Class Responsibility

        Public Property Id As String
        Public Property Name As String
        Public Property Resources As List(Of Resource)


    End Class

    ''' <summary>
    ''' A sector with the people and equipment placed in it. Each member Resource carries only
    ''' EmployeeId, which holds either a ColabId or an EquipID.
    ''' </summary>
    Public Class Sector

        Public Property Id As String
        Public Property Name As String
        Public Property Resources As List(Of Resource)


    End Class

    Public Class Area

        Public Property Id As String
        Public Property Name As String

        ''' <summary>
        ''' When Areas is Nothing or empty, GetAreas applies no area restriction.
        ''' </summary>
        Public Class Filter
            Public Property Areas As List(Of String) = Nothing
            Public Property EmployeeId As Integer
            Public Property UserId As Integer
        End Class

    End Class

    ''' <summary>
    ''' Criteria for GetAppointments. An empty Id or "0" means no Id test and switches on the
    ''' From/To window. Activo defaults to True, so only active appointments return, and a Nothing
    ''' Sincronizado matches both states.
    ''' </summary>
    Public Class Filter
        Public Property Id As String = String.Empty
        Public Property From As DateTime = Now
        Public Property [To] As DateTime = Now
        ''' <summary>
        ''' In a date-window search, Areas must contain "Agenda" for local Schedule rows to be
        ''' returned; the other entries select ScheduleExt areas.
        ''' </summary>
        Public Property Areas As New List(Of String)
        Public Property Resources As New List(Of String)
        Public Property Subject As String
        Public Property Description As String
        Public Property Labels As New List(Of String)
        Public Property Sincronizado As Boolean? = Nothing
        Public Property Activo As Boolean? = True
        ''' <summary>
        ''' When True, GetAppointments ignores Areas and the date window and returns only the
        ''' Schedule rows whose alert is due.
        ''' </summary>
        Public Property NotificacaoAlertaPendente As Boolean = False
    End Class

    ''' <summary>
    ''' The numeric values are the IM_Users.Type codes used in the SQL of GetResources and
    ''' GetSectors. When rows are read, any other code maps to Employee.
    ''' </summary>
    Public Enum ResourceType
        Equipment = 20004
        Employee = 1

    End Enum

    ''' <summary>
    ''' One integrated database, described by its AMS_Integra Id, its catalog name and its
    ''' connection string.
    ''' </summary>
    Public Class ConnectionString

        Public Property Id As Integer
        Public Property Name As String
        Public Property ConnectionString As String

        ''' <summary>
        ''' Read the ConnectionString of the List of LabWays configured
        ''' </summary>
        ''' <param name="ConnectionString">Connection String to the Database</param>
        ''' <returns>{List Of Scheduler.ConnectionString}. The Name of the Database, the Id and the ConnectionString of the LabWay Configured</returns>
        ''' <remarks></remarks>
        Friend Shared Function GetConnectionStringLabWay(ConnectionString As String) As List(Of ConnectionString)

            Dim dsLabWayConnectionString = New DataSet

            ' Reads every AMS_Integra row and keeps only those whose IntegraAgenda is true. An
            ' empty Id becomes 0.
            DBHelper.FillDataSet(ConnectionString, $"select Id, ConnectionString,IntegraAgenda from AMS_Integra", dsLabWayConnectionString, "AMS_Integra")

            Return dsLabWayConnectionString.Tables(0).AsEnumerable.
                                                        Where(Function(r) CBool(r("IntegraAgenda"))).
                                                        Select(Function(r)
                                                                   ' The builder parses the stored connection string,
                                                                   ' and its InitialCatalog becomes the Name that
                                                                   ' GetAreas appends to the area names of that
                                                                   ' database.
                                                                   Dim ConStrBuilder = New SqlConnectionStringBuilder(CStr(r("ConnectionString")))

                                                                   Return New ConnectionString With {
                                                                    .Id = If(Not String.IsNullOrEmpty(BUtils.ACStrNullable(r("Id"))), CInt(r("Id")), 0),
                                                                    .Name = ConStrBuilder.InitialCatalog,
                                                                    .ConnectionString = CType(r("ConnectionString"), String)
                                                                   }
                                                               End Function).ToList()

        End Function

    End Class

#End Region

#Region "PUBLIC METHODS"

#Region "Notifications"

    ''' <summary>
    ''' Looks up the template configured for the operation, gathers recipients from the
    ''' appointment's internal and external resources, and writes one notification per language
    ''' bucket through Notifications.SetNotification, all on the caller's transaction. When no
    ''' template is configured, or none is found for the configured Id, nothing is written and an
    ''' empty BError is returned.
    ''' </summary>
    Private Shared Function SendNotification(transacao As SqlTransaction, colabId As Integer, utilizadorId As Integer, operacao As enumOperation, marcacao As Appointment) As BError

        Dim BError = New BError()

        ' The configuration is read through the transaction's connection string, which still holds
        ' credentials because the wrappers in this class open it with PersistSecurityInfo set.
        Dim configuracao = Configurations.GetConfiguration(transacao.Connection.ConnectionString)

        ' Stays Nothing when the configuration has no template for this operation; the whole
        ' notification step is then skipped.
        Dim templateId As Nullable(Of Integer) = Nothing

        Select Case operacao
            Case enumOperation.Insert
                templateId = configuracao.Configuration_TaskManager.AppointmentInsertTemplate
            Case enumOperation.Update
                templateId = configuracao.Configuration_TaskManager.AppointmentUpdateTemplate
            Case enumOperation.Delete
                templateId = configuracao.Configuration_TaskManager.AppointmentDeleteTemplate
            Case enumOperation.Alert
                templateId = configuracao.Configuration_TaskManager.AppointmentAlertTemplate
        End Select

        If templateId.HasValue Then

            Dim templates = Notifications.GetTemplates(transacao, New Notifications.Template.Filter With {.Id = templateId})

            If templates.Any Then

                ' Only the first template returned for the configured Id is used.
                Dim modelo = templates(0)

                Dim recursos As List(Of Resource)
                ' The full, unfiltered resource list is loaded when the operation is Alert with
                ' colabId 0, or whenever utilizadorId is 0. Otherwise GetResources applies the
                ' visibility rules of that employee and user.
                If operacao = enumOperation.Alert AndAlso colabId = 0 OrElse utilizadorId = 0 Then
                    recursos = GetResources(transacao.Connection.ConnectionString)
                Else
                    recursos = GetResources(transacao.Connection.ConnectionString, colabId, utilizadorId)
                End If

                ' Keeps only the resources linked to the appointment that have a numeric
                ' EmployeeId, copying the fields needed for recipients and for the names listed in
                ' the template.
                Dim recursosMarcacao = recursos.Where(Function(u) IsNumeric(u.EmployeeId) AndAlso marcacao.Resources.Any(Function(rr) rr.ResourceId = u.Id)).
                                                Select(Function(u) New Resource With {
                                                    .Id = u.Id,
                                                    .Name = u.Name,
                                                    .Email = u.Email,
                                                    .EmployeeId = u.EmployeeId,
                                                    .LanguageCode = u.LanguageCode
                                                }).ToList()

                ' Maps a language code to its recipient list; each key later yields one
                ' notification.
                Dim destinatariosPorLingua = New Dictionary(Of String, List(Of Notifications.Notification.Destinatary))

                ' Groups recipients by LanguageCode and puts a Nothing code in the "Default"
                ' bucket. While a debugger is attached, every internal recipient gets a fixed
                ' address instead of the resource's own e-mail.
                recursosMarcacao.GroupBy(Function(u) u.LanguageCode).ToList().ForEach(
                    Sub(u)
                        Dim lingua = "Default"
                        If u.Key IsNot Nothing Then
                            lingua = u.Key
                        End If

                        destinatariosPorLingua.Add(lingua, u.ToList().Select(Function(ut) New Notifications.Notification.Destinatary With {
                            .EmployeeId = BUtils.ACInt(ut.EmployeeId),
                            .Email = BUtils.ACStr(If(Debugger.IsAttached, "debug.user@mail.example", ut.Email)),
                            .Type = Notifications.Notification.Destinatary.enumType.Email
                        }).ToList())
                    End Sub)

                ' Each external address goes into the "Default" bucket, which is created on first
                ' use. These recipients have no EmployeeId.
                For Each externo In marcacao.ExternalResources

                    Dim destinatariosExternos = New List(Of Notifications.Notification.Destinatary)
                    destinatariosExternos.Add(New Notifications.Notification.Destinatary With {
                        .Email = externo.Email,
                        .Type = Notifications.Notification.Destinatary.enumType.Email
                    })

                    If Not destinatariosPorLingua.ContainsKey("Default") Then
                        destinatariosPorLingua.Add("Default", destinatariosExternos)
                    Else
                        destinatariosPorLingua("Default").AddRange(destinatariosExternos)
                    End If

                Next

                ' Only the value from the last bucket written survives the loop, and it is the one
                ' recorded for alerts below.
                Dim notificacaoId As Nullable(Of Integer) = Nothing

                For Each destinatarios In destinatariosPorLingua

                    ' A language version of the template whose code matches the bucket key
                    ' supplies the subject and body; otherwise the template's own subject and body
                    ' are used, which is what "Default" normally gets.
                    Dim linguaModelo = modelo.Languages.FirstOrDefault(Function(l) l.LanguageCode = destinatarios.Key)

                    Dim assunto = If(linguaModelo IsNot Nothing, linguaModelo.Subject, modelo.Subject)
                    Dim mensagem = If(linguaModelo IsNot Nothing, linguaModelo.Template, modelo.Template)

                    ' Each bucket gets its own AppointmentItemNotification built from the same
                    ' appointment and the same filtered resources, so every language sees
                    ' identical values.
                    notificacaoId = Notifications.SetNotification(transacao, New Notifications.Notification With {
                        .Account = configuracao.Configuration_TaskManager.AppointmentNotifyAccount,
                        .Destinataries = destinatarios.Value,
                        .ReplacementObject = New AppointmentItemNotification(marcacao, recursosMarcacao),
                        .Subject = assunto,
                        .Message = mensagem
                    })

                Next

                ' Storing the notification Id in UltimaNotificacaoAlertaId is what removes the
                ' appointment from the pending-alert query in GetAppointments. When there were no
                ' recipients, no notification is written, the column stays unset and the next run
                ' tries again.
                If operacao = enumOperation.Alert AndAlso notificacaoId.HasValue Then
                    Dim Params As Object() = Nothing
                    DBHelper.LimpaParametros(Params)
                    DBHelper.AdicionaParametros(Params, "@WNotifID", SqlDbType.Int, notificacaoId.Value)
                    DBHelper.AdicionaParametros(Params, "@ScheduleId", SqlDbType.Int, marcacao.Id)

                    DBHelper.ExecuteUpdate(transacao, "UPDATE Schedule SET UltimaNotificacaoAlertaId = @WNotifID WHERE ID=@ScheduleId", Params)
                End If

            End If

        End If

        Return BError

    End Function

    ''' <summary>
    ''' Instance method. It sends reminder emails for every appointment whose alert time has come,
    ''' passing colabId and utilizadorId 0 so that every resource is a candidate recipient. The
    ''' errors go back to the caller.
    ''' </summary>
    Public Function ProcessaNotificacoes(chave As String) As BError

        Dim BError = New BError()

        Dim connString = BUtils.GetConnString(chave)

        Dim connectionStrBuilder = New SqlConnectionStringBuilder(connString)
        ' PersistSecurityInfo keeps the password in the connection's ConnectionString after Open.
        ' SendNotification and the methods it calls build further connections from
        ' transaction.Connection.ConnectionString, which would otherwise lack credentials.
        connectionStrBuilder.PersistSecurityInfo = True

        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try

            ' Cria a sql connection e a command que iremos utilizar e abre a conexao a B.D.
            connection = New SqlConnection(connectionStrBuilder.ConnectionString)
            connection.Open()

            transaction = connection.BeginTransaction()

            ' The pending appointments are read through the plain connection string rather than
            ' the open transaction. Employee and user 0 are passed because the pending-alert query
            ' does not use them.
            Dim marcacoes = GetAppointments(connString, 0, 0, New Filter With {.NotificacaoAlertaPendente = True})

            For Each marcacao In marcacoes
                ' Results from every appointment are merged, so one error in the merged BError
                ' rolls back the alert records of the whole run.
                BError.Merge(SendNotification(transaction, 0, 0, enumOperation.Alert, marcacao))
            Next

            If Not BError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception

            ' Rollback is attempted only if the transaction was begun. The exception is stored in
            ' BError rather than rethrown.
            transaction?.Rollback()
            BError.SetError(ex)

        Finally

            ' Closing in Finally releases the connection after a commit, a rollback or a caught
            ' exception alike.
            connection?.Close()
            transaction = Nothing

        End Try

        Return BError

    End Function

#End Region

#Region "Settings"

    ''' <summary>
    ''' Returns the TimeZone of the first Company row, substituting 'GMT Standard Time' when that
    ''' column is null.
    ''' </summary>
    Public Shared Function GetEmpresaTimeZone(conexao As String) As String

        Return BUtils.ACStr(DBHelper.ExecuteScalar(conexao, "Select top 1 isnull(TimeZone,'GMT Standard Time') from Company"))

    End Function

#End Region

#Region "Appointments"

    ''' <summary>
    ''' Runs the transactional overload in its own connection and transaction and commits only when
    ''' no error was merged. Exceptions trigger a rollback and are reported through BError instead
    ''' of being thrown.
    ''' </summary>
    Public Shared Function SetAppointment(ConnectionString As String, EmployeeId As Integer, UserId As Integer, Appointment As Appointment) As BError

        Dim BError = New BError()

        Dim connectionStrBuilder = New SqlConnectionStringBuilder(ConnectionString)
        ' Needed because the transactional overload and SendNotification build more connections
        ' from Transaction.Connection.ConnectionString.
        connectionStrBuilder.PersistSecurityInfo = True

        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try

            ' Cria a sql connection e a command que iremos utilizar e abre a conexao a B.D.
            connection = New SqlConnection(connectionStrBuilder.ConnectionString)
            connection.Open()

            transaction = connection.BeginTransaction()

            ' Errors merged from the transactional overload, including those from its notification
            ' step, decide between commit and rollback.
            BError.Merge(SetAppointment(transaction, EmployeeId, UserId, Appointment))

            If Not BError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception

            transaction?.Rollback()
            BError.SetError(ex)

        Finally

            connection?.Close()
            transaction = Nothing

        End Try

        Return BError

    End Function

    ''' <summary>
    ''' Inserts or updates one appointment, brings its resource and external-resource rows in line
    ''' with the lists on the object, and optionally notifies. A non-numeric or "0" Id means insert,
    ''' and an Id with no Schedule row is also inserted, under a newly generated Id. Link rows are
    ''' never deleted: rows no longer listed are set inactive, and listed rows are reactivated or
    ''' added.
    ''' </summary>
    Public Shared Function SetAppointment(Transaction As SqlTransaction, EmployeeId As Integer, UserId As Integer, Appointment As Appointment) As BError

        Dim BError = New BError()
        Dim DsAgenda As New DataSet
        Dim AdaptadoresPorTabela As Dictionary(Of String, SqlDataAdapter) = Nothing

        Dim TabelaAgenda As String = Nothing
        Dim TabelaScheduleResources As String = Nothing
        Dim NLinhaScheduleResources As Integer
        Dim TabelaScheduleExternalResources As String = Nothing
        Dim NLinhaScheduleExternalResources As Integer

        Dim RowAgenda As DataRow

        Dim insert As Boolean

        'Os adaptadores tm de ser sempre criados, para obtermos os scripts de insert, update e delete
        AdaptadoresPorTabela = New Dictionary(Of String, SqlDataAdapter)
        ' Adapters are keyed by table name; later they receive the transaction and the change set.
        DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, AdaptadoresPorTabela, DsAgenda, "Schedule")
        DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, AdaptadoresPorTabela, DsAgenda, "ScheduleResources")
        DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, AdaptadoresPorTabela, DsAgenda, "ScheduleExternalResources")


        ' Any non-numeric Id, including Nothing or a composed Area_Id, is turned into "0" and so
        ' treated as a new appointment.
        If Not IsNumeric(Appointment.Id) Then
            Appointment.Id = BUtils.ACStr(0)
        End If

        BDataSet.SetDefaultsBasicos(DsAgenda)


        insert = Appointment.Id = BUtils.ACStr(0)

        Dim Params As Object() = Nothing
        DBHelper.LimpaParametros(Params)
        ' The Id is bound as Int. It is numeric at this point, and "0" for a new appointment,
        ' which matches no row.
        DBHelper.AdicionaParametros(Params, "@Id", SqlDbType.Int, Appointment.Id)

        TabelaAgenda = "Schedule"
        TabelaScheduleResources = "ScheduleResources"
        TabelaScheduleExternalResources = "ScheduleExternalResources"

        'Verifica se o registo j existe
        DBHelper.FillDataSet(Transaction.Connection.ConnectionString, "select * from Schedule where Id=@Id", Params, DsAgenda, TabelaAgenda)
        DBHelper.FillDataSet(Transaction.Connection.ConnectionString, "select * from ScheduleResources where ScheduleId=@Id", Params, DsAgenda, TabelaScheduleResources)
        DBHelper.FillDataSet(Transaction.Connection.ConnectionString, "select * from ScheduleExternalResources where ScheduleId=@Id", Params, DsAgenda, TabelaScheduleExternalResources)

        ' A numeric Id whose Schedule row does not exist also becomes an insert.
        insert = insert Or DsAgenda.Tables(0).Rows.Count = 0

        Dim currentRow As DataRow = Nothing

        If insert Then
            ' A fresh row is built from the table schema and added to the table only after all of
            ' its columns are set.
            currentRow = DsAgenda.Tables(TabelaAgenda).NewRow()

            ' The next Id is max(Id)+1, or 1 for an empty table. Updlock and holdlock keep the
            ' locks on what was read until the transaction ends, so another transaction running
            ' the same statement waits. For example, with Ids up to 41 the new appointment gets
            ' 42, and the link rows below use 42 as ScheduleId.
            Appointment.Id = DBHelper.ExecuteScalar(Transaction, "select isnull(max(Id), 0)+1 from Schedule with (updlock, holdlock)")
        Else
            currentRow = DsAgenda.Tables(TabelaAgenda).Rows(0)

            ' Editing sets the flag to False so the Sincronizado column is written as False below;
            ' only a later SetAppointmentAsSincronizado sets it back to 1.
            Appointment._Sincronizado = False

        End If

        'Colocar os valores no registo

        currentRow("Id") = Appointment.Id
        currentRow("Subject") = Appointment.Subject
        currentRow("Location") = Appointment.Location
        currentRow("LabelId") = Appointment.LabelId
        currentRow("StartDate") = Appointment.StartDate
        currentRow("EndDate") = Appointment.EndDate
        currentRow("AllDayEvent") = Appointment.AllDayEvent
        currentRow("ShowAs") = Appointment.ShowAs
        currentRow("Description") = Appointment.Description
        currentRow("AlertaValor") = BUtils.ACInt(Appointment.AlertaValor)
        currentRow("AlertaTipo") = BUtils.ACInt(Appointment.AlertaTipo)
        ' Saving always reactivates the appointment, including one that DeleteAppointment had made
        ' inactive.
        currentRow("Activo") = True

        ' The Sincronizado column is written only when the loaded table has it.
        If currentRow.Table.Columns.Contains("Sincronizado") Then
            currentRow("Sincronizado") = BUtils.ACBool(Appointment.Sincronizado)
        End If


        If insert Then
            ' Creation stamps are set only for inserts. DataAlt and UtAlt are refreshed on every
            ' save, which also guarantees the DataSet holds at least one change to push.
            currentRow("DataCriacao") = Now
            currentRow("UtCriacao") = UserId
        End If

        currentRow("DataAlt") = Now
        currentRow("UtAlt") = UserId

        If insert Then
            DsAgenda.Tables(TabelaAgenda).Rows.Add(currentRow)
        Else
            DsAgenda.Tables(TabelaAgenda).Rows(0).ItemArray = currentRow.ItemArray
        End If

        ' New resource rows continue Ln from the highest Ln already stored for this appointment,
        ' inactive rows included. For example, with Ln 1 to 3 stored, the next two new resources
        ' get 4 and 5.
        NLinhaScheduleResources = 0
        If DsAgenda.Tables(TabelaScheduleResources).Rows.Count > 0 Then
            NLinhaScheduleResources = CInt(DsAgenda.Tables(TabelaScheduleResources).Compute("max(Ln)", String.Empty))
        End If

        ' Stored resources missing from Appointment.Resources are soft-deleted by clearing Activo,
        ' with the change stamped. Their Ln values stay taken.
        DsAgenda.Tables(TabelaScheduleResources).Select().ToList.ForEach(
            Sub(r)
                If Appointment.Resources.Any(Function(a) a.ResourceId = BUtils.ACStr(r("ResourceId"))) = False Then
                    r("Activo") = False
                    r("DataAlt") = Now
                    r("UtAlt") = UserId
                End If
            End Sub)

        'Inserir os resources associados
        Appointment.Resources.ForEach(
            Sub(item)

                ' The DataTable filter expression finds an existing row for the resource, active
                ' or not. CurrentRows also includes rows added earlier in this loop, so a
                ' ResourceId repeated in the list updates the row just added instead of creating a
                ' second one.
                Dim filtro = String.Format("ResourceId='{0}'", item.ResourceId)

                Dim insertRow = Not (DsAgenda.Tables(TabelaScheduleResources).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length <> 0)

                Dim currentRowScheduleResources As DataRow = Nothing

                If insertRow Then
                    currentRowScheduleResources = DsAgenda.Tables(TabelaScheduleResources).NewRow
                    NLinhaScheduleResources += 1
                    currentRowScheduleResources("ScheduleId") = Appointment.Id
                    currentRowScheduleResources("Ln") = NLinhaScheduleResources
                Else
                    currentRowScheduleResources = DsAgenda.Tables(TabelaScheduleResources).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
                End If


                ' Setting ResourceId and Activo on a found row reactivates a resource that an
                ' earlier save had deactivated.
                currentRowScheduleResources("ResourceId") = item.ResourceId
                currentRowScheduleResources("Activo") = True

                If insertRow Then
                    currentRowScheduleResources("DataCriacao") = Now
                    currentRowScheduleResources("UtCriacao") = UserId
                End If

                currentRowScheduleResources("DataAlt") = Now
                currentRowScheduleResources("UtAlt") = UserId

                If insertRow Then
                    DsAgenda.Tables(TabelaScheduleResources).Rows.Add(currentRowScheduleResources)
                Else
                    DsAgenda.Tables(TabelaScheduleResources).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = currentRowScheduleResources.ItemArray
                End If

            End Sub)

        ' The same counter is reset for ScheduleExternalResources, whose Ln numbering is
        ' independent of ScheduleResources.
        NLinhaScheduleResources = 0
        If DsAgenda.Tables(TabelaScheduleExternalResources).Rows.Count > 0 Then
            NLinhaScheduleResources = CInt(DsAgenda.Tables(TabelaScheduleExternalResources).Compute("max(Ln)", String.Empty))
        End If

        ' External recipients are matched on the exact Email text. An address no longer listed is
        ' deactivated, one listed again is reactivated, and a new address gets the next Ln.
        DsAgenda.Tables(TabelaScheduleExternalResources).Select().ToList.ForEach(
            Sub(r)
                If Appointment.ExternalResources.Any(Function(a) a.Email = BUtils.ACStr(r("Email"))) = False Then
                    r("Activo") = False
                    r("DataAlt") = Now
                    r("UtAlt") = UserId
                End If
            End Sub)

        Appointment.ExternalResources.ForEach(
            Sub(item)

                Dim filtro = String.Format("Email='{0}'", item.Email)
                Dim insertRow = Not (DsAgenda.Tables(TabelaScheduleExternalResources).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length <> 0)

                Dim currentRowScheduleExternalResources As DataRow = Nothing

                If insertRow Then
                    currentRowScheduleExternalResources = DsAgenda.Tables(TabelaScheduleExternalResources).NewRow
                    NLinhaScheduleResources += 1
                    currentRowScheduleExternalResources("ScheduleId") = Appointment.Id
                    currentRowScheduleExternalResources("Ln") = NLinhaScheduleResources
                Else
                    currentRowScheduleExternalResources = DsAgenda.Tables(TabelaScheduleExternalResources).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
                End If

                currentRowScheduleExternalResources("Email") = item.Email
                currentRowScheduleExternalResources("Activo") = True

                If insertRow Then
                    currentRowScheduleExternalResources("DataCriacao") = Now
                    currentRowScheduleExternalResources("UtCriacao") = UserId
                End If

                currentRowScheduleExternalResources("DataAlt") = Now
                currentRowScheduleExternalResources("UtAlt") = UserId

                If insertRow Then
                    DsAgenda.Tables(TabelaScheduleExternalResources).Rows.Add(currentRowScheduleExternalResources)
                Else
                    DsAgenda.Tables(TabelaScheduleExternalResources).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = currentRowScheduleExternalResources.ItemArray
                End If

            End Sub)

        ' Every adapter receives the caller's transaction before Update, so the writes commit or
        ' roll back together with the Id lock taken above.
        AdaptadoresPorTabela.Keys.ToList.ForEach(Sub(k) DBHelper.SetDataAdapterTransaction(AdaptadoresPorTabela(k), Transaction))

        ' GetChanges collects the added and modified rows of all three tables, and each adapter is
        ' handed that whole change set. It cannot be Nothing here, because the Schedule row always
        ' has at least DataAlt assigned.
        Dim dsMudancas = DsAgenda.GetChanges()
        For Each k As String In AdaptadoresPorTabela.Keys

            AdaptadoresPorTabela(k).Update(dsMudancas)

        Next

        ' Notification runs after the rows are written, in the same transaction. Insert or Update
        ' picks the template, and EmployeeId and UserId decide which resources may become
        ' recipients.
        If Appointment.Notify Then
            If insert Then
                BError.Merge(SendNotification(Transaction, EmployeeId, UserId, enumOperation.Insert, Appointment))
            Else
                BError.Merge(SendNotification(Transaction, EmployeeId, UserId, enumOperation.Update, Appointment))
            End If
        End If

        ' On errors the Id and success status are left unset, so the wrapper rolls back and
        ' returns only the errors.
        If BError.HasErrors Then
            Return BError
        End If

        BError.SetID(Appointment.Id)

        If insert Then
            ' CInt succeeds because the Id is numeric here, either the value given or the one
            ' generated above.
            BError.SetSuccess(BError.enumOperSuccess.CreatedRecord, CInt(Appointment.Id))
        Else
            BError.SetSuccess(BError.enumOperSuccess.EditedRecord, CInt(Appointment.Id))

        End If

        Return BError

    End Function

    ''' <summary>
    ''' Same connection, transaction and error handling as the SetAppointment wrapper, around the
    ''' transactional overload below.
    ''' </summary>
    Public Shared Function SetAppointmentAsSincronizado(ConnectionString As String, EmployeeId As Integer, UserId As Integer, Id As Integer, EventoId As String, Description As String) As BError

        Dim BError = New BError()

        Dim connectionStrBuilder = New SqlConnectionStringBuilder(ConnectionString)
        connectionStrBuilder.PersistSecurityInfo = True


        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try

            ' Cria a sql connection e a command que iremos utilizar e abre a conexao a B.D.
            connection = New SqlConnection(connectionStrBuilder.ConnectionString)
            connection.Open()

            transaction = connection.BeginTransaction()

            BError.Merge(SetAppointmentAsSincronizado(transaction, EmployeeId, UserId, Id, EventoId, Description))

            If Not BError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception

            transaction?.Rollback()
            BError.SetError(ex)

        Finally

            connection?.Close()
            transaction = Nothing

        End Try


        Return BError

    End Function

    ''' <summary>
    ''' Marks one appointment as synchronised, storing the external event Id and a new Description
    ''' in a single UPDATE, without touching link rows or change stamps. EmployeeId and UserId are
    ''' not used. It always returns an empty BError, so a failure can reach the caller only as an
    ''' exception, and an Id with no row simply updates nothing.
    ''' </summary>
    Public Shared Function SetAppointmentAsSincronizado(Transaction As SqlTransaction, EmployeeId As Integer, UserId As Integer, Id As Integer, EventoId As String, Description As String) As BError

        Dim Params As Object() = Nothing
        DBHelper.LimpaParametros(Params)
        DBHelper.AdicionaParametros(Params, "Id", SqlDbType.Int, Id)
        DBHelper.AdicionaParametros(Params, "EventoId", SqlDbType.VarChar, BUtils.ACNullableStr(EventoId))
        DBHelper.AdicionaParametros(Params, "Description", SqlDbType.VarChar, BUtils.ACNullableStr(Description))

        DBHelper.ExecuteUpdate(Transaction, "Update Schedule SET Description = @Description, Sincronizado = 1, EventoId = @EventoId WHERE Id = @Id", Params)

        Return New BError()

    End Function

    ''' <summary>
    ''' Same connection, transaction and error handling as the SetAppointment wrapper, around the
    ''' soft delete below.
    ''' </summary>
    Public Shared Function DeleteAppointment(ConnectionString As String, EmployeeId As Integer, UserId As Integer, Appointment As Appointment) As BError

        Dim BError = New BError()

        Dim connectionStrBuilder = New SqlConnectionStringBuilder(ConnectionString)
        connectionStrBuilder.PersistSecurityInfo = True

        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try

            ' Cria a sql connection e a command que iremos utilizar e abre a conexao a B.D.
            connection = New SqlConnection(connectionStrBuilder.ConnectionString)
            connection.Open()

            transaction = connection.BeginTransaction()

            BError.Merge(DeleteAppointment(transaction, EmployeeId, UserId, Appointment))

            If Not BError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception

            transaction?.Rollback()
            BError.SetError(ex)

        Finally

            connection?.Close()
            transaction = Nothing

        End Try

        Return BError

    End Function

    ''' <summary>
    ''' Soft-deletes an appointment: only rows that are still active are loaded, and each gets
    ''' Activo False and new change stamps, while the Schedule row also loses its Sincronizado flag.
    ''' The Appointment argument supplies the Id and, when Notify is set, the data and resources
    ''' used in the Delete notification, rather than what was stored.
    ''' </summary>
    Public Shared Function DeleteAppointment(Transaction As SqlTransaction, EmployeeId As Integer, UserId As Integer, Appointment As Appointment) As BError

        Dim BError = New BError()

        ' Preaparar a string de selecao que ir ser utilizada para ir buscar os dados do ficheiro
        Dim Params As Object() = Nothing
        DBHelper.LimpaParametros(Params)
        DBHelper.AdicionaParametros(Params, "@Id", SqlDbType.Int, Appointment.Id)
        DBHelper.AdicionaParametros(Params, "@EmployeeId", SqlDbType.Int, EmployeeId)
        DBHelper.AdicionaParametros(Params, "@UserId", SqlDbType.Int, UserId)


        ' Vai dataset e vai buscar os dados
        Dim DsAgenda = New DataSet()
        Dim AdaptadoresPorTabela As Dictionary(Of String, SqlDataAdapter) = Nothing

        'Os adaptadores tm de ser sempre criados, para obtermos os scripts de insert, update e delete
        AdaptadoresPorTabela = New Dictionary(Of String, SqlDataAdapter)
        DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, AdaptadoresPorTabela, DsAgenda, "Schedule")
        DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, AdaptadoresPorTabela, DsAgenda, "ScheduleResources")
        DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, AdaptadoresPorTabela, DsAgenda, "ScheduleExternalResources")

        ' Because only Activo=1 rows are loaded, deleting the same appointment twice finds nothing
        ' to change the second time.
        DBHelper.FillDataSet(Transaction.Connection.ConnectionString, "select * from Schedule where Id=@Id and Activo=1", Params, DsAgenda, "Schedule")
        DBHelper.FillDataSet(Transaction.Connection.ConnectionString, "select * from ScheduleResources where ScheduleId=@Id and Activo=1", Params, DsAgenda, "ScheduleResources")
        DBHelper.FillDataSet(Transaction.Connection.ConnectionString, "select * from ScheduleExternalResources where ScheduleId=@Id and Activo=1", Params, DsAgenda, "ScheduleExternalResources")

        ' Apagar o registo

        Dim Tabela = "Schedule"

        DsAgenda.Tables(Tabela).Select().ToList.ForEach(Sub(currentRow)
                                                                   currentRow("Activo") = False
                                                                   currentRow("Sincronizado") = False
                                                                   currentRow("UtAlt") = UserId
                                                                   currentRow("DataAlt") = Now
                                                               End Sub)
        Tabela = "ScheduleResources"
        DsAgenda.Tables(Tabela).Select().ToList.ForEach(Sub(currentRow)
                                                                   currentRow("Activo") = False
                                                                   currentRow("UtAlt") = UserId
                                                                   currentRow("DataAlt") = Now
                                                               End Sub)
        Tabela = "ScheduleExternalResources"
        DsAgenda.Tables(Tabela).Select().ToList.ForEach(Sub(currentRow)
                                                                   currentRow("Activo") = False
                                                                   currentRow("UtAlt") = UserId
                                                                   currentRow("DataAlt") = Now
                                                               End Sub)

        AdaptadoresPorTabela.Keys.ToList.ForEach(Sub(k) DBHelper.SetDataAdapterTransaction(AdaptadoresPorTabela(k), Transaction))

        Dim dsMudancas = DsAgenda.GetChanges()
        ' GetChanges returns Nothing when no active rows were found, e.g. for an unknown or
        ' already deleted Id. The Update calls are then skipped, yet the method still reports
        ' DeletedRecord for that Id.
        If dsMudancas IsNot Nothing Then
            For Each k As String In AdaptadoresPorTabela.Keys

                AdaptadoresPorTabela(k).Update(dsMudancas)

            Next
        End If

        If Appointment.Notify Then
            BError.Merge(SendNotification(Transaction, EmployeeId, UserId, enumOperation.Delete, Appointment))
        End If

        If BError.HasErrors Then
            Return BError
        End If

        BError.SetID(Appointment.Id)
        BError.SetSuccess(BError.enumOperSuccess.DeletedRecord, CInt(Appointment.Id))

        Return BError

    End Function

    ''' <summary>
    ''' Looks up one appointment by Id through GetAppointments. A numeric Id hits Schedule, while a
    ''' composed Area_Id finds no Schedule row and so makes GetAppointments search ScheduleExt for
    ''' it. Filter.Activo defaults to True, so an inactive appointment yields Nothing.
    ''' </summary>
    Public Shared Function GetAppointment(ConnectionString As String, EmployeeId As Integer, UserId As Integer, Id As String) As Appointment

        Return GetAppointments(ConnectionString, EmployeeId, UserId, New Filter With {.Id = Id}).FirstOrDefault

    End Function

    ''' <summary>
    ''' Builds the Schedule query from the filter and loads the active resource and
    ''' external-resource rows of the appointments it finds. When needed, it then adds read-only
    ''' entries from ScheduleExt in the local and integrated databases and maps everything to
    ''' Appointment objects. Local rows come first in Id order, followed by ScheduleExt rows.
    ''' </summary>
    Public Shared Function GetAppointments(ConnectionString As String, EmployeeId As Integer, UserId As Integer, Filter As Filter) As List(Of Appointment)

        Dim DsAgenda = New DataSet()

        Try


            '--------------------------------------------Schedules-----------------------------------------------

            Dim Params As Object() = Nothing
            DBHelper.LimpaParametros(Params)
            ' One parameter array is shared by every query below, including those sent to
            ' integrated databases, and each query uses only the names it mentions.
            DBHelper.AdicionaParametros(Params, "@Id", SqlDbType.VarChar, Filter.Id)
            DBHelper.AdicionaParametros(Params, "@From", SqlDbType.DateTime, Filter.From)
            DBHelper.AdicionaParametros(Params, "@To", SqlDbType.DateTime, Filter.To)
            DBHelper.AdicionaParametros(Params, "@EmployeeId", SqlDbType.Int, EmployeeId)
            DBHelper.AdicionaParametros(Params, "@UserId", SqlDbType.Int, UserId)
            DBHelper.AdicionaParametros(Params, "@Todos", SqlDbType.Int, -1)
            DBHelper.AdicionaParametros(Params, "@Sincronizado", SqlDbType.Bit, BUtils.ACNullableBool(Filter.Sincronizado))
            DBHelper.AdicionaParametros(Params, "@Activo", SqlDbType.Bit, BUtils.ACNullableBool(Filter.Activo))

            ' Subject and Description become contains-patterns wrapped in %, so "meet" matches
            ' "Team meeting". An empty value stays '', which the WHERE clause treats as no filter.
            If String.IsNullOrEmpty(Filter.Subject) Then
                DBHelper.AdicionaParametros(Params, "@Subject", SqlDbType.VarChar, String.Empty)
            Else
                DBHelper.AdicionaParametros(Params, "@Subject", SqlDbType.VarChar, $"%{BUtils.ACStr(Filter.Subject)}%")
            End If

            If String.IsNullOrEmpty(Filter.Description) Then
                DBHelper.AdicionaParametros(Params, "@Description", SqlDbType.VarChar, String.Empty)
            Else
                DBHelper.AdicionaParametros(Params, "@Description", SqlDbType.VarChar, $"%{BUtils.ACStr(Filter.Description)}%")
            End If

            Dim query = New StringBuilder
            query.Append($"select  ")
            query.Append($"   * ")
            query.Append($"   ,'Agenda' as Area ")
            query.Append($"from ")
            query.Append($"{vbTab}Schedule ")
            query.Append($"where ")
            ' @Id='' turns the Id test off, and Filter.Id defaults to an empty string.
            query.Append($"{vbTab}(cast(Id as varchar)=@Id or @Id='') ")
            ' A null @Activo or @Sincronizado, coming from a Nothing filter value, turns that test
            ' off.
            query.Append($"{vbTab}and ([Activo] = @Activo or @Activo is NULL) ")
            query.Append($"{vbTab}and ([Subject] like @Subject or @Subject='') ")
            query.Append($"{vbTab}and ([Description] like @Description or @Description='') ")
            query.Append($"{vbTab}and ([Sincronizado] = @Sincronizado or @Sincronizado is NULL) ")

            ' A pending alert needs a future StartDate, no recorded alert notification, and the
            ' current time past StartDate minus AlertaValor units of AlertaTipo. For example,
            ' StartDate 15:00 with AlertaTipo 2 and AlertaValor 30 is due from 14:30 until 15:00.
            ' Rows with an AlertaTipo other than 0, 1 or 2 never qualify, and this branch skips
            ' both the Areas check and the date window.
            If Filter.NotificacaoAlertaPendente Then
                query.Append($" and StartDate > GETDATE()")
                query.Append($" and (UltimaNotificacaoAlertaID is null or UltimaNotificacaoAlertaID = 0)")
                query.Append($" and ( ")
                query.Append($"   (AlertaTipo = 0 And getdate() > DATEADD(day, - AlertaValor, StartDate)) ")
                query.Append($" Or ")
                query.Append($"   (AlertaTipo = 1 And getdate() > DATEADD(hour, - AlertaValor, StartDate)) ")
                query.Append($" Or ")
                query.Append($"   (AlertaTipo = 2 And getdate() > DATEADD(minute, - AlertaValor, StartDate)) ")
                query.Append($" ) ")

            ElseIf String.IsNullOrEmpty(Filter.Id) OrElse Filter.Id = "0" Then

                ' 1=2 makes the local query return nothing when "Agenda" is not among the
                ' requested areas, leaving only ScheduleExt entries.
                If Not Filter.Areas.Contains("Agenda") Then
                    query.Append($"{vbTab}And (1=2) ")
                End If

                ' An appointment matches when it starts inside the window, ends inside it, or
                ' spans it entirely. With From 10:00 and To 12:00, 11:00-13:00 matches by its
                ' start, 09:00-11:00 by its end and 09:00-13:00 by the third test, while
                ' 08:00-09:00 does not match.
                query.Append($"{vbTab}And ")
                query.Append($"{vbTab}( ")
                query.Append($"  {vbTab}( ")
                query.Append($"  {vbTab}{vbTab}StartDate >= @From ")
                query.Append($"  {vbTab}{vbTab}And StartDate <= @To ")
                query.Append($"  {vbTab}) ")
                query.Append($"  {vbTab}Or ")
                query.Append($"  {vbTab}( ")
                query.Append($"  {vbTab}{vbTab}EndDate >= @From ")
                query.Append($"  {vbTab}{vbTab}And EndDate <= @To ")
                query.Append($"  {vbTab}) ")
                query.Append($"  {vbTab}Or ")
                query.Append($"  {vbTab}( ")
                query.Append($"  {vbTab}{vbTab}StartDate < @From ")
                query.Append($"  {vbTab}{vbTab}And EndDate > @To ")
                query.Append($"  {vbTab}) ")
                query.Append($"{vbTab}) ")
            End If

            ' An appointment qualifies if some ScheduleResources row links it to one of the given
            ' ResourceIds, which are written as quoted literals with embedded single quotes
            ' doubled. That link row must also pass the same Activo test.
            If Filter.Resources.Any Then
                query.Append($"{vbTab}And exists (select 1 from ScheduleResources where ScheduleId=Schedule.Id And ResourceId in ({String.Join(", ", Filter.Resources.Select(Function(r) $"'{Replace(r, "'", "''")}'"))}) And ([Activo] = @Activo Or @Activo Is NULL)) ")

            End If

            ' LabelId is compared against the given labels, written as quoted literals.
            If Filter.Labels.Any Then
                query.Append($"{vbTab}and LabelId in ({String.Join(", ", Filter.Labels.Select(Function(l) $"'{Replace(l, "'", "''")}'"))}) ")

            End If

            query.Append($"order by ")
            query.Append($"{vbTab}ID Asc ")

            DBHelper.FillDataSet(ConnectionString, query.ToString, Params, DsAgenda, "Schedule")

            ' With no Schedule rows, the IN list gets -1 so the following queries stay valid SQL
            ' and return nothing. Otherwise it lists the found Ids, e.g. "3, 8, 15".
            Dim idString = "-1"
            If DsAgenda.Tables(0).Rows.Count > 0 Then
                idString = String.Join(", ", DsAgenda.Tables(0).Select.Select(Function(r) CType(r("Id"), String)))

            End If

            query = New StringBuilder
            query.Append($"select ")
            query.Append($"{vbTab}* ")
            query.Append($"from  ")
            query.Append($"{vbTab}ScheduleResources ")
            query.Append($"where  ")
            ' Only active links are loaded, so the mapped Resources and ExternalResources lists
            ' omit those SetAppointment deactivated.
            query.Append($"  Activo=1 ")
            query.Append($"{vbTab}and ScheduleId in ({idString})  ")

            DBHelper.FillDataSet(ConnectionString, query.ToString, Params, DsAgenda, "ScheduleResources")

            query = New StringBuilder
            query.Append($"select ")
            query.Append($"{vbTab}* ")
            query.Append($"from  ")
            query.Append($"{vbTab}ScheduleExternalResources ")
            query.Append($"where  ")
            query.Append($"  Activo=1 ")
            query.Append($"{vbTab}and ScheduleId in ({idString})  ")

            DBHelper.FillDataSet(ConnectionString, query.ToString, Params, DsAgenda, "ScheduleExternalResources")

            '--------------------------------------------ScheduleExt---------------------------------------------

            ' Pending alerts are read from Schedule alone, which holds the alert columns.
            If Not Filter.NotificacaoAlertaPendente AndAlso ((String.IsNullOrEmpty(Filter.Id) Or Filter.Id = "0") AndAlso Filter.Areas.Any OrElse DsAgenda.Tables(0).Rows.Count = 0) Then
                ' This block runs outside pending-alert mode when no Id is given and Areas is not
                ' empty, or when the Schedule query found nothing, which is how a composed Area_Id
                ' from GetAppointment is resolved. An empty area list means all areas.
                Dim params_areas = String.Join(", ", Filter.Areas.Select(Function(a) $"'{Replace(a, "'", "''")}'"))
                query = New StringBuilder
                query.Append($"select ")
                query.Append($"{vbTab}* ")
                query.Append($"from ")
                query.Append($"{vbTab}ScheduleExt ")
                query.Append($"where ")
                query.Append($" 1=1 ")

                If Not String.IsNullOrEmpty(params_areas) Then
                    query.Append($"and  Area in ({params_areas}) ")
                End If

                ' ScheduleExt rows are identified as Area_Id, the same form given to
                ' Appointment.Id when mapping. For example, area "Lab" with Id 17 is "Lab_17".
                query.Append($"{vbTab}and (cast(Area+'_'+Id as varchar)=@Id or @Id='') ")
                query.Append($"{vbTab}and ([Subject] like @Subject or @Subject='') ")
                query.Append($"{vbTab}and ([Description] like @Description or @Description='') ")

                If String.IsNullOrEmpty(Filter.Id) OrElse Filter.Id = "0" Then
                    query.Append($"{vbTab}and ")
                    query.Append($"{vbTab}( ")
                    query.Append($"  {vbTab}( ")
                    query.Append($"  {vbTab}{vbTab}StartDate >= @From ")
                    query.Append($"  {vbTab}{vbTab}and StartDate <= @To ")
                    query.Append($"  {vbTab}) ")
                    query.Append($"  {vbTab}or ")
                    query.Append($"  {vbTab}( ")
                    query.Append($"  {vbTab}{vbTab}EndDate >= @From ")
                    query.Append($"  {vbTab}{vbTab}and EndDate <= @To ")
                    query.Append($"  {vbTab}) ")
                    query.Append($"  {vbTab}or ")
                    query.Append($"  {vbTab}( ")
                    query.Append($"  {vbTab}{vbTab}StartDate < @From ")
                    query.Append($"  {vbTab}{vbTab}and EndDate > @To ")
                    query.Append($"  {vbTab}) ")
                    query.Append($"{vbTab}) ")
                End If

                If Filter.Resources.Any Then
                    query.Append($"{vbTab}and exists (select 1 from ScheduleResourcesExt where ScheduleId=ScheduleExt.Id and ResourceId in ({String.Join(", ", Filter.Resources.Select(Function(r) $"'{Replace(r, "'", "''")}'"))})) ")

                End If

                DBHelper.FillDataSet(ConnectionString, query.ToString, Params, DsAgenda, "ScheduleExt")

                ' Resource links are fetched only when ScheduleExt returned rows.
                ' ObterQueryResources repeats the same conditions, so only the links of those
                ' entries are loaded.
                If DsAgenda.Tables("ScheduleExt").Rows.Count > 0 Then
                    Dim areas = DsAgenda.Tables("ScheduleExt").Select.
                                                Select(Function(r) BUtils.ACStr(r("Area"))).Distinct.
                                                ToList()

                    Dim QueryScheduleResourcesExt = ObterQueryResources(Filter)

                    DBHelper.FillDataSet(ConnectionString, QueryScheduleResourcesExt, Params, DsAgenda, "ScheduleResourcesExt")

                End If

                ' Each integrated database adds its own ScheduleExt rows into the same DataTable.
                ' Area gets the station Id and a bar as prefix, e.g. Id 3 and area "Lab" become
                ' "3|Lab", so the Areas filter and the composed Ids match what GetAreas offered
                ' for that database.
                For Each LabStation In Scheduler.ConnectionString.GetConnectionStringLabWay(ConnectionString)

                    If Not String.IsNullOrEmpty(LabStation.ConnectionString) Then

                        ' Any failure while reading a station is swallowed, so the remaining
                        ' stations and the local results are still returned.
                        Try

                            Dim params_areas2 = String.Join(", ", Filter.Areas.Select(Function(a) $"'{Replace(a, "'", "''")}'"))

                            query = New StringBuilder
                            query.Append($"select ")
                            query.Append($"{vbTab}'{LabStation.Id}|' + Area as Area ")
                            query.Append($"{vbTab},Id ")
                            query.Append($"{vbTab},[Subject] ")
                            query.Append($"{vbTab},Location ")
                            query.Append($"{vbTab},LabelId ")
                            query.Append($"{vbTab},AllDayEvent ")
                            query.Append($"{vbTab},StartDate ")
                            query.Append($"{vbTab},EndDate ")
                            query.Append($"{vbTab},[Description] ")

                            query.Append($"from ")
                            query.Append($"{vbTab}ScheduleExt ")
                            query.Append($"where ")
                            query.Append($" 1 = 1")

                            ' The area test compares the prefixed form, so only Areas entries
                            ' carrying this station's prefix select its rows.
                            If Not String.IsNullOrEmpty(params_areas2) Then
                                query.Append($"  AND '{LabStation.Id}|' + Area in ({params_areas2}) ")
                            End If

                            query.Append($"{vbTab}and ([Subject] like @Subject or @Subject='') ")
                            query.Append($"{vbTab}and ([Description] like @Description or @Description='') ")
                            ' Unlike the local ScheduleExt query there is no Id test here; the
                            ' date window always applies.
                            query.Append($"{vbTab}and ")
                            query.Append($"{vbTab}( ")
                            query.Append($"  {vbTab}( ")
                            query.Append($"  {vbTab}{vbTab}StartDate >= @From ")
                            query.Append($"  {vbTab}{vbTab}and StartDate <= @To ")
                            query.Append($"  {vbTab}) ")
                            query.Append($"  {vbTab}or ")
                            query.Append($"  {vbTab}( ")
                            query.Append($"  {vbTab}{vbTab}EndDate >= @From ")
                            query.Append($"  {vbTab}{vbTab}and EndDate <= @To ")
                            query.Append($"  {vbTab}) ")
                            query.Append($"  {vbTab}or ")
                            query.Append($"  {vbTab}( ")
                            query.Append($"  {vbTab}{vbTab}StartDate < @From ")
                            query.Append($"  {vbTab}{vbTab}and EndDate > @To ")
                            query.Append($"  {vbTab}) ")
                            query.Append($"{vbTab}) ")

                            If Filter.Resources.Any Then
                                query.Append($"{vbTab}and exists (select 1 from ScheduleResourcesExt where ScheduleId=ScheduleExt.Id and ResourceId in ({String.Join(", ", Filter.Resources.Select(Function(r) $"'{Replace(r, "'", "''")}'"))})) ")

                            End If

                            DBHelper.FillDataSet(LabStation.ConnectionString, query.ToString, Params, DsAgenda, "ScheduleExt")
                        Catch ex As Exception

                        End Try

                    End If

                    ' Links are then read from the same station for the ScheduleExt rows loaded so
                    ' far. Each row contributes one test, pairing its Area (already prefixed for
                    ' station rows) and its Id, and the tests are joined with OR; the results are
                    ' appended to ScheduleResourcesExt with the prefixed Area.
                    If DsAgenda.Tables("ScheduleExt").Rows.Count > 0 Then

                        Dim textFilterResource = String.Join(" or ", DsAgenda.Tables("ScheduleExt").Select.Select(Function(r) $"('{LabStation.Id}|' + Area='{CStr(r("Area"))}' and ScheduleId='{CStr(r("Id"))}')"))

                        query = New StringBuilder
                        query.Append($"select ")
                        query.Append($"{vbTab}'{LabStation.Id}|' + Area as Area ")
                        query.Append($"{vbTab},ScheduleId ")
                        query.Append($"{vbTab},ResourceId ")
                        query.Append($"from ")
                        query.Append($"{vbTab}ScheduleResourcesExt ")
                        query.Append($"where ")
                        query.Append($"  1=1 ")
                        query.Append($"  and ResourceId is not null ")
                        query.Append($"  and ({textFilterResource}) ")

                        If Not String.IsNullOrEmpty(LabStation.ConnectionString) Then

                            Try

                                DBHelper.FillDataSet(LabStation.ConnectionString, query.ToString, Params, DsAgenda, "ScheduleResourcesExt")
                            Catch ex As Exception

                            End Try

                        End If

                    End If

                Next

            End If

            ' Local rows map to editable appointments whose Area is the literal 'Agenda' from the
            ' query. Resources and ExternalResources are picked from the loaded link tables by
            ' ScheduleId through a DataTable filter expression.
            Dim todos As List(Of Appointment) = DsAgenda.Tables("Schedule").Select.Select(
                Function(currentRow) New Appointment With {
                .Id = CStr(currentRow("Id")),
                .Area = CStr(currentRow("Area")),
                .Subject = CStr(currentRow("Subject")),
                .Location = CStr(currentRow("Location")),
                .LabelId = CInt(currentRow("LabelId")),
                .StartDate = CDate(currentRow("StartDate")),
                .EndDate = CDate(currentRow("EndDate")),
                .AllDayEvent = CBool(currentRow("AllDayEvent")),
                .ShowAs = CInt(currentRow("ShowAs")),
                .Description = CStr(currentRow("Description")),
                .DataCriacao = CDate(currentRow("DataCriacao")),
                .UtCriacao = CInt(currentRow("UtCriacao")),
                .DataAlt = CDate(currentRow("DataAlt")),
                .UtAlt = CInt(currentRow("UtAlt")),
                .AlertaValor = BUtils.ACIntNullable(currentRow("AlertaValor")),
                .AlertaTipo = BUtils.ACIntNullable(currentRow("AlertaTipo")),
                .UltimaNotificacaoAlertaId = BUtils.ACIntNullable(currentRow("UltimaNotificacaoAlertaId")),
                ._Activo = CBool(currentRow("Activo")),
                ._Sincronizado = GetSincronizado(currentRow),
                ._EventoId = GetEventoId(currentRow),
                ._Editable = True,
                .Resources = DsAgenda.Tables("ScheduleResources").Select($"ScheduleId={currentRow("Id")}").ToList.Select(
                    Function(currentRow2) New Appointment.Resource With {
                        .ResourceId = BUtils.ACStr(currentRow2("ResourceId"))
                    }).ToList(),
                .ExternalResources = DsAgenda.Tables("ScheduleExternalResources").Select($"ScheduleId={currentRow("Id")}").ToList.Select(
                    Function(currentRow2) New Appointment.ExternalResource With {
                        .Email = BUtils.ACStr(currentRow2("Email"))
                    }).ToList()
                }).ToList

            ' ScheduleExt exists in the DataSet only when the block above ran. Its rows become
            ' read-only appointments with Id Area_Id, e.g. "3|Lab_17" for a station row, with no
            ' external recipients and with resources matched on both Area and ScheduleId.
            If DsAgenda.Tables.Contains("ScheduleExt") Then

                todos.AddRange(DsAgenda.Tables("ScheduleExt").Select.Select(
                    Function(currentRow) New Appointment With {
                    .Id = $"{currentRow("Area")}_{currentRow("Id")}",
                    .Area = BUtils.ACStr(currentRow("Area")),
                    .Subject = BUtils.ACStr(currentRow("Subject")),
                    .Location = BUtils.ACStr(currentRow("Location")),
                    .LabelId = BUtils.ACInt(currentRow("LabelId")),
                    .StartDate = BUtils.ACDate(currentRow("StartDate")),
                    .EndDate = BUtils.ACDate(currentRow("EndDate")),
                    .Description = BUtils.ACStr(currentRow("Description")),
                    .AllDayEvent = BUtils.ACBool(currentRow("AllDayEvent")),
                    .ModuleId = GetModuleId(currentRow),
                    .ModuleEntry = GetModuleEntry(currentRow),
                    .RecordId = GetRecordId(currentRow),
                    ._Editable = False,
                    .ExternalResources = New List(Of Appointment.ExternalResource),
                    .Resources = DsAgenda.Tables("ScheduleResourcesExt").
                                                 Select($"Area='{BUtils.ACStr(currentRow("Area"))}' and ScheduleId='{currentRow("Id")}'").ToList.
                                                 Select(Function(currentRow2) New Appointment.Resource With {
                                                        .ResourceId = BUtils.ACStr(currentRow2("ResourceId"))}).ToList()
                        }).ToList())

            End If


            Return todos

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    Private Shared Function ObterQueryResources(filtro As Filter) As String
        Dim areas = String.Join(", ", filtro.Areas.Select(Function(a) $"'{Replace(a, "'", "''")}'"))

        Dim QueryScheduleResourcesExt As New StringBuilder
        QueryScheduleResourcesExt.Append($" with AuxMaster As ( ")

        QueryScheduleResourcesExt.Append($" select ")
        QueryScheduleResourcesExt.Append($" {vbTab}Id, Area ")

        QueryScheduleResourcesExt.Append($" from ")
        QueryScheduleResourcesExt.Append($" {vbTab}ScheduleExt ")
        QueryScheduleResourcesExt.Append($" where ")
        QueryScheduleResourcesExt.Append($"  1=1 ")

        If Not String.IsNullOrEmpty(areas) Then
            QueryScheduleResourcesExt.Append($"and  Area in ({areas}) ")
        End If

        QueryScheduleResourcesExt.Append($"{vbTab}and (cast(Area+'_'+Id as varchar)=@Id or @Id='') ")
        QueryScheduleResourcesExt.Append($"{vbTab}and ([Subject] like @Subject or @Subject='') ")
        QueryScheduleResourcesExt.Append($"{vbTab}and ([Description] like @Description or @Description='') ")

        If String.IsNullOrEmpty(filtro.Id) OrElse filtro.Id = "0" Then
            QueryScheduleResourcesExt.Append($"{vbTab}and ")
            QueryScheduleResourcesExt.Append($"{vbTab}( ")
            QueryScheduleResourcesExt.Append($"  {vbTab}( ")
            QueryScheduleResourcesExt.Append($"  {vbTab}{vbTab}StartDate >= @From ")
            QueryScheduleResourcesExt.Append($"  {vbTab}{vbTab}and StartDate <= @To ")
            QueryScheduleResourcesExt.Append($"  {vbTab}) ")
            QueryScheduleResourcesExt.Append($"  {vbTab}or ")
            QueryScheduleResourcesExt.Append($"  {vbTab}( ")
            QueryScheduleResourcesExt.Append($"  {vbTab}{vbTab}EndDate >= @From ")
            QueryScheduleResourcesExt.Append($"  {vbTab}{vbTab}and EndDate <= @To ")
            QueryScheduleResourcesExt.Append($"  {vbTab}) ")
            QueryScheduleResourcesExt.Append($"  {vbTab}or ")
            QueryScheduleResourcesExt.Append($"  {vbTab}( ")
            QueryScheduleResourcesExt.Append($"  {vbTab}{vbTab}StartDate < @From ")
            QueryScheduleResourcesExt.Append($"  {vbTab}{vbTab}and EndDate > @To ")
            QueryScheduleResourcesExt.Append($"  {vbTab}) ")
            QueryScheduleResourcesExt.Append($"{vbTab}) ")
        End If

        If filtro.Resources.Any Then
            QueryScheduleResourcesExt.Append($"{vbTab}and exists (select 1 from ScheduleResourcesExt where ScheduleId=ScheduleExt.Id and ResourceId in ({String.Join(", ", filtro.Resources.Select(Function(r) $"'{Replace(r, "'", "''")}'"))})) ")

        End If

        QueryScheduleResourcesExt.Append($" ) ")
        QueryScheduleResourcesExt.AppendLine("  ")

        QueryScheduleResourcesExt.AppendLine($" select * from ScheduleResourcesExt INNER JOIN AuxMaster ON ScheduleResourcesExt.AREA = AuxMaster.Area AND  ScheduleResourcesExt.Scheduleid = AuxMaster.Id ")

        Return QueryScheduleResourcesExt.ToString()
    End Function

    ''' <summary>
    ''' These helpers read optional columns: when the loaded table lacks the column they return
    ''' Nothing, so the mapping works with whatever columns the query returned.
    ''' </summary>
    Private Shared Function GetRecordId(currentRow As DataRow) As String
        If Not currentRow.Table.Columns.Contains("RecordId") Then Return Nothing

        Return BUtils.ACStrNullable(currentRow("RecordId"))
    End Function

    ''' <summary>
    ''' In this Boolean function, returning Nothing gives False when the column is missing.
    ''' </summary>
    Private Shared Function GetSincronizado(currentRow As DataRow) As Boolean
        If Not currentRow.Table.Columns.Contains("Sincronizado") Then Return Nothing

        Return BUtils.ACBool(currentRow("Sincronizado"))
    End Function

    Private Shared Function GetEventoId(currentRow As DataRow) As String
        If Not currentRow.Table.Columns.Contains("EventoId") Then Return Nothing

        Return BUtils.ACStrNullable(currentRow("EventoId"))
    End Function

    Private Shared Function GetModuleEntry(currentRow As DataRow) As String
        If Not currentRow.Table.Columns.Contains("ModuleEntry") Then Return Nothing

        Return BUtils.ACStrNullable(currentRow("ModuleEntry"))
    End Function

    Private Shared Function GetModuleId(currentRow As DataRow) As Nullable(Of Integer)
        If Not currentRow.Table.Columns.Contains("ModuleId") Then Return Nothing

        Return BUtils.ACIntNullable(currentRow("ModuleId"))
    End Function

    ''' <summary>
    ''' Lists the IM_Users entries the employee may schedule. Every active entry is admitted when
    ''' the employee holds the SCHEDULESEEALL vision; otherwise persons (Type 1) in the employee's
    ''' sectors from getSectoresByColab, equipment (Type 20004) placed in those sectors, and the
    ''' user's own entry are admitted. A UserId of -1 admits every row, and the result is sorted by
    ''' Name.
    ''' </summary>
    Public Shared Function GetResources(ConnectionString As String, EmployeeId As Integer, UserId As Integer) As List(Of Resource)

        Dim ds As New DataSet

        Try

            ' PARAMETROS DA QUERY

            Dim Params As Object() = Nothing
            DBHelper.LimpaParametros(Params)
            DBHelper.AdicionaParametros(Params, "@EmployeeId", SqlDbType.Int, EmployeeId)

            ' visaoEmpresa only decides whether equipment must be placed in the employee's
            ' sectors; with the vision, the equipment branch admits any Type 20004 row.
            Dim visaoEmpresa As Boolean = CType(DBHelper.ExecuteScalar(ConnectionString, "SELECT COUNT(colabId) FROM colabvisao WHERE VisaoID LIKE 'SCHEDULESEEALL' AND ColabId= @EmployeeId", Params), Integer) > 0

            Dim Params2 As Object() = Nothing
            DBHelper.LimpaParametros(Params2)
            DBHelper.AdicionaParametros(Params2, "@EmployeeId", SqlDbType.Int, EmployeeId)
            DBHelper.AdicionaParametros(Params2, "@UserId", SqlDbType.Int, UserId)

            Dim query = New StringBuilder
            query.AppendLine("SELECT  ")
            query.AppendLine($"{vbTab}Id ,Name ,Employee_Id ,Email, Type, Photo ")
            ' LanguageCode is the LinguaId of the country of the employee linked by Employee_Id.
            ' When that is null or empty, NULLIF and ISNULL fall back to the Code of the
            ' WLanguages row flagged Principal.
            query.AppendLine(",ISNULL(NULLIF((SELECT ")
            query.AppendLine("      LinguaId ")
            query.AppendLine("    FROM Pais ")
            query.AppendLine("    WHERE ID = (SELECT ")
            query.AppendLine("        PaisID ")
            query.AppendLine("      FROM Colab ")
            query.AppendLine("      WHERE CAST(ID AS VARCHAR) = Employee_Id)) ")
            query.AppendLine("  , ''), (SELECT TOP 1 ")
            query.AppendLine("      Code ")
            query.AppendLine("    FROM WLanguages ")
            query.AppendLine("    WHERE Principal = 1) ")
            query.AppendLine("  ) LanguageCode ")
            query.AppendLine("FROM IM_Users ")
            query.AppendLine("WHERE  ")
            query.AppendLine("  Active = 1 AND  ")

            query.AppendLine($"{vbTab}EXISTS ( ")
            query.AppendLine($"{vbTab}{vbTab}SELECT 1 FROM ColabVisao ")
            query.AppendLine($"{vbTab}{vbTab}WHERE  ")
            query.AppendLine($"{vbTab}{vbTab}{vbTab}ColabId = @EmployeeId ")
            query.AppendLine($"{vbTab}{vbTab}{vbTab}AND VisaoId = 'SCHEDULESEEALL' ")
            query.AppendLine($"{vbTab}) ")

            query.AppendLine($"{vbTab}OR ( ")
            query.AppendLine($"{vbTab}{vbTab}Type=1 ")
            query.AppendLine($"{vbTab}{vbTab}and EXISTS ( ")
            query.AppendLine($"{vbTab}{vbTab}{vbTab}SELECT 1 FROM ColabSec ")
            query.AppendLine($"{vbTab}{vbTab}{vbTab}WHERE  ")
            query.AppendLine($"{vbTab}{vbTab}{vbTab}{vbTab}ColabId = Employee_Id ")
            query.AppendLine($"{vbTab}{vbTab}{vbTab}{vbTab}AND SectorId IN ( ")
            query.AppendLine($"{vbTab}{vbTab}{vbTab}{vbTab}{vbTab}SELECT Identifier  ")
            query.AppendLine($"{vbTab}{vbTab}{vbTab}{vbTab}{vbTab}FROM [dbo].[getSectoresByColab](@EmployeeId) ")
            query.AppendLine($"{vbTab}{vbTab}{vbTab}{vbTab}) ")
            query.AppendLine($"{vbTab}{vbTab}) ")
            query.AppendLine($"{vbTab}) ")

            query.AppendLine($"{vbTab}OR  ")
            query.AppendLine($"{vbTab}( ")
            query.AppendLine($"{vbTab}{vbTab}Type=20004 ")

            If Not visaoEmpresa Then
                query.AppendLine($"{vbTab}{vbTab}and EXISTS ( ")
                query.AppendLine($"{vbTab}{vbTab}{vbTab}SELECT 1 FROM EquipLoc ")
                query.AppendLine($"{vbTab}{vbTab}{vbTab}WHERE  ")
                query.AppendLine($"{vbTab}{vbTab}{vbTab}{vbTab}EquipID = IM_Users.Id ")
                ' The equipment needs an EquipLoc entry in one of the employee's sectors, and
                ' there must also exist an Equip row whose LocActualSectorId is one of those
                ' sectors.
                query.AppendLine($"{vbTab}{vbTab}{vbTab}{vbTab}AND SectorId IN ( SELECT Identifier FROM [getSectoresByColab](@EmployeeId)  ) ")
                query.AppendLine($"{vbTab}{vbTab}) ")
                query.AppendLine("      AND EXISTS (SELECT 1 FROM Equip WHERE LocActualSectorId in ")
                query.AppendLine($"{vbTab}{vbTab}{vbTab}{vbTab}( SELECT Identifier FROM [getSectoresByColab](@EmployeeId)  ) ")
                query.AppendLine("          )")
            End If
            query.AppendLine($"{vbTab}) ")

            ' The caller's own user row is always admitted, compared as text against Id.
            query.AppendLine($"{vbTab}OR Id = cast(@UserId as varchar) ")
            query.AppendLine($"{vbTab}OR @UserId = -1 ")

            query.AppendLine("ORDER BY Name ")

            DBHelper.FillDataSet(ConnectionString, query.ToString, Params2, ds, "IM_Users")

            ' Type becomes Equipment only for code 20004, while null or any other code maps to
            ' Employee. NameAndType gets the matching (E) or (P) suffix.
            Return ds.Tables(0).Select.Select(Function(currentRow) New Resource With {
                    .Id = BUtils.ACStr(currentRow("Id")),
                    .Name = CStr(currentRow("Name")),
                    .EmployeeId = BUtils.ACStr(currentRow("Employee_Id")),
                    .Email = CStr(currentRow("Email")),
                    .NameAndType = If(BUtils.ACInt(currentRow("Type")) = ResourceType.Equipment, CStr(currentRow("Name")) & " (E)", CStr(currentRow("Name")) & " (P)"),
                    .Type = If(IsDBNull(currentRow("Type")) OrElse CInt(currentRow("Type")) <> ResourceType.Equipment, ResourceType.Employee, ResourceType.Equipment),
                    .Photo = BUtils.ACByteNullable(currentRow("Photo")),
                    .LanguageCode = BUtils.ACStrNullable(currentRow("LanguageCode"))
                }).ToList()

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Lists every IM_Users row with no Active test and no visibility rules, ordered by Name.
    ''' SendNotification uses it for alert runs, where there is no employee context.
    ''' </summary>
    Public Shared Function GetResources(ConnectionString As String) As List(Of Resource)

        Dim ds As New DataSet

        Try

            Dim query = New StringBuilder
            query.AppendLine("SELECT  ")
            query.AppendLine($"{vbTab}Id ,Name ,Employee_Id ,Email, Type, Photo ")
            query.AppendLine(",ISNULL(NULLIF((SELECT ")
            query.AppendLine("      LinguaId ")
            query.AppendLine("    FROM Pais ")
            query.AppendLine("    WHERE ID = (SELECT ")
            query.AppendLine("        PaisID ")
            query.AppendLine("      FROM Colab ")
            query.AppendLine("      WHERE CAST(ID AS VARCHAR) = Employee_Id)) ")
            query.AppendLine("  , ''), (SELECT TOP 1 ")
            query.AppendLine("      Code ")
            query.AppendLine("    FROM WLanguages ")
            query.AppendLine("    WHERE Principal = 1) ")
            query.AppendLine("  ) LanguageCode ")
            query.AppendLine("FROM IM_Users ")
            query.AppendLine("ORDER BY Name ")

            DBHelper.FillDataSet(ConnectionString, query.ToString, Nothing, ds, "IM_Users")

            ' Fields are read through BUtils conversions rather than CStr, unlike the filtered
            ' overload.
            Return ds.Tables(0).Select.Select(Function(currentRow) New Resource With {
                    .Id = BUtils.ACStr(currentRow("Id")),
                    .Name = BUtils.ACStr(currentRow("Name")),
                    .EmployeeId = BUtils.ACStr(currentRow("Employee_Id")),
                    .Email = BUtils.ACStr(currentRow("Email")),
                    .NameAndType = If(BUtils.ACInt(currentRow("Type")) = ResourceType.Equipment, $"{BUtils.ACStr(currentRow("Name"))} (E)", $"{BUtils.ACStr(currentRow("Name"))} (P)"),
                    .Type = If(IsDBNull(currentRow("Type")) OrElse BUtils.ACInt(currentRow("Type")) <> ResourceType.Equipment, ResourceType.Employee, ResourceType.Equipment),
                    .Photo = BUtils.ACByteNullable(currentRow("Photo")),
                    .LanguageCode = BUtils.ACStrNullable(currentRow("LanguageCode"))
                }).ToList()

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Loads every responsibility ordered by Descr together with all RespColab links, then attaches
    ''' the links in memory by comparing RespId and Id as strings. EmployeeId and UserId are bound
    ''' as parameters, but neither query uses them, so no visibility filter applies.
    ''' </summary>
    Public Shared Function GetResponsibilities(ConnectionString As String, EmployeeId As Integer, UserId As Integer) As List(Of Responsibility)

        Dim ds As New DataSet

        Try

            ' PARAMETROS DA QUERY

            Dim Params As Object() = Nothing
            DBHelper.LimpaParametros(Params)
            DBHelper.AdicionaParametros(Params, "@EmployeeId", SqlDbType.Int, EmployeeId)
            DBHelper.AdicionaParametros(Params, "@UserId", SqlDbType.Int, UserId)

            Dim query = New StringBuilder
            query.Append($"select ")
            query.Append($"   Id ")
            query.Append($"   ,Descr as Name ")
            query.Append($"from ")
            query.Append($"{vbTab}Resp ")
            query.Append($"order by ")
            query.Append($"{vbTab}Descr ")

            DBHelper.FillDataSet(ConnectionString, query.ToString, Params, ds, "Resp")

            query = New StringBuilder
            query.Append($"select ")
            query.Append($"   RespId ")
            query.Append($"   ,ColabId ")
            query.Append($"from ")
            query.Append($"{vbTab}RespColab ")

            DBHelper.FillDataSet(ConnectionString, query.ToString, ds, "RespColab")

            Return ds.Tables(0).Select.Select(Function(currentRow)

                                                  Dim responsibility = New Responsibility With {
                                                        .Id = CStr(currentRow("Id")),
                                                        .Name = CStr(currentRow("Name"))
                                                         }

                                                  responsibility.Resources = ds.Tables("RespColab").Select.Where(Function(r2) CStr(r2("RespId")) = CStr(currentRow("Id"))).
                                                                                                       Select(Function(r2) New Resource With {.EmployeeId = BUtils.ACStr(r2("ColabId"))}).ToList()

                                                  Return responsibility

                                              End Function).ToList()

        Catch ex As Exception

            Throw ex

        End Try


    End Function

    ''' <summary>
    ''' Returns the sectors the employee may see: all of them with the SCHEDULESEEALL vision, those
    ''' from getSectoresByColab, and any sector where an equipment item (IM_Users Type 20004) is
    ''' placed.
    ''' </summary>
    Public Shared Function GetSectors(ConnectionString As String, EmployeeId As Integer, UserId As Integer) As List(Of Sector)

        Dim ds As New DataSet

        Try

            ' PARAMETROS DA QUERY

            Dim Params As Object() = Nothing
            DBHelper.LimpaParametros(Params)
            DBHelper.AdicionaParametros(Params, "@EmployeeId", SqlDbType.Int, EmployeeId)
            DBHelper.AdicionaParametros(Params, "@UserId", SqlDbType.Int, UserId)


            Dim query = New StringBuilder
            query.Append($"select ")
            query.Append($"   Id ")
            query.Append($"   ,Descr as Name ")
            query.Append($"from ")
            query.Append($"{vbTab}Sector ")
            query.Append($"where ")
            query.Append($"{vbTab}exists (select ")
            query.Append($"{vbTab}{vbTab}{vbTab}{vbTab}1 ")
            query.Append($"{vbTab}{vbTab}{vbTab}from ")
            query.Append($"{vbTab}{vbTab}{vbTab}{vbTab}ColabVisao ")
            query.Append($"{vbTab}{vbTab}{vbTab}where ")
            query.Append($"{vbTab}{vbTab}{vbTab}{vbTab}ColabId=@EmployeeId ")
            query.Append($"{vbTab}{vbTab}{vbTab}{vbTab}and VisaoId='SCHEDULESEEALL') ")
            query.Append($"{vbTab}or ")
            query.Append($"{vbTab}Id in (select Identifier from [dbo].[getSectoresByColab](@EmployeeId)) ")
            query.Append($"{vbTab}OR Id IN ( ")
            query.Append($"{vbTab}{vbTab}SELECT EquipLoc.SectorId FROM EquipLoc  ")
            query.Append($"{vbTab}{vbTab}Where  ")
            query.Append($"{vbTab}{vbTab}{vbTab}exists ( ")
            query.Append($"{vbTab}{vbTab}{vbTab}{vbTab}select 1 from IM_Users Where [Type] = 20004 and IM_Users.Id = EquipLoc.EquipID ")
            query.Append($"{vbTab}{vbTab}{vbTab}) ")
            query.Append($"{vbTab}{vbTab}) ")
            query.Append($"order by ")
            query.Append($"{vbTab}Descr ")

            DBHelper.FillDataSet(ConnectionString, query.ToString, Params, ds, "Sector")

            ' People from ColabSec and equipment from EquipLoc come back in one result. ColabId is
            ' cast to varchar to line up with EquipID in the UNION ALL, and every member ends up
            ' in Resource.EmployeeId.
            query = New StringBuilder
            query.Append($"select ")
            query.Append($"   SectorId ")
            query.Append($"   , cast(ColabId as varchar) ColabId ")
            query.Append($"from ")
            query.Append($"{vbTab}ColabSec ")

            query.AppendLine($"{vbTab}UNION ALL ")
            query.AppendLine($"select ")
            query.AppendLine($"   SectorId ")
            query.AppendLine($"   , EquipID ")
            query.AppendLine($"from ")
            query.AppendLine($"{vbTab}EquipLoc ")

            DBHelper.FillDataSet(ConnectionString, query.ToString, ds, "ColabSec")

            Return ds.Tables(0).Select.Select(Function(currentRow)

                                                  Dim sector = New Sector With {
                                                        .Id = CStr(currentRow("Id")),
                                                        .Name = CStr(currentRow("Name"))
                                                         }

                                                  ' Members are matched to sectors by comparing
                                                  ' SectorId and Id as strings.
                                                  sector.Resources = ds.Tables("ColabSec").Select.Where(Function(r2) CStr(r2("SectorId")) = CStr(currentRow("Id"))).
                                                                                                       Select(Function(r2) New Resource With {.EmployeeId = BUtils.ACStr(r2("ColabId"))}).ToList()

                                                  Return sector

                                              End Function).ToList()

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Get the Areas that will be possible to the filter of the scheduler
    ''' </summary>
    ''' <param name="connectionString">Connection String to the Database</param>
    ''' <param name="employeeId">The Id of the Employee (if 0, it is an Administrator)</param>
    ''' <param name="userId">The Id of the User in the Connected Database</param>
    ''' <returns>{List Of Scheduler.Area}. The Id and the name of the Areas to the Filter</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAreas(connectionString As String, employeeId As Integer, userId As Integer) As List(Of Area)
        Return GetAreas(connectionString, New Area.Filter With {.EmployeeId = employeeId, .UserId = userId})
    End Function

    ''' <summary>
    '''Get the Areas that will be possible to the filter of the scheduler
    ''' </summary>
    ''' <param name="connectionString">Connection String to the Database</param>
    ''' <param name="filter">Scheduler.Area.Filter. The Filter to Select the Areas. If Areas is empty - No filter applied</param>
    ''' <returns>{List Of Scheduler.Area}. The Id and the name of the Areas to the Filter</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAreas(connectionString As String, filter As Area.Filter) As List(Of Area)

        ' Lists every distinct Area in the local ScheduleExt plus a fixed 'Agenda' entry for local
        ' Schedule appointments, optionally restricted to filter.Areas and sorted by Name. Each
        ' integrated database then adds its areas with Id "station Id|Area" and Name "Area -
        ' database name", e.g. "3|Lab" named "Lab - DbA".
        Dim ds As New DataSet

        Try

            ' PARAMETROS DA QUERY
            Dim Params As Object() = Nothing
            DBHelper.LimpaParametros(Params)
            DBHelper.AdicionaParametros(Params, "@EmployeeId", SqlDbType.Int, filter.EmployeeId)
            DBHelper.AdicionaParametros(Params, "@UserId", SqlDbType.Int, filter.UserId)

            Dim query = New StringBuilder
            query.Append($"select ")
            query.Append($"{vbTab}* ")
            query.Append($"from ")
            query.Append($"( ")
            query.Append($"{vbTab}select ")
            query.Append($"{vbTab}   Area as Id ")
            query.Append($"{vbTab}   ,Area as Name ")
            query.Append($"{vbTab}from ")
            query.Append($"{vbTab}{vbTab}ScheduleExt ")
            query.Append($"{vbTab}group by ")
            query.Append($"{vbTab}{vbTab}Area ")
            query.Append(" ")
            query.Append($"{vbTab}union all ")
            query.Append(" ")
            query.Append($"{vbTab}select ")
            query.Append($"{vbTab}{vbTab}'Agenda' ")
            query.Append($"{vbTab}{vbTab},'Agenda' ")
            query.Append($") as Areas ")
            ' Values in filter.Areas become quoted literals with embedded quotes doubled.
            If filter.Areas IsNot Nothing AndAlso filter.Areas.Any Then
                query.Append($"{vbTab}Where Areas.Id in ('{String.Join("', '", filter.Areas.Select(Function(a) Replace(a, "'", "''")))}') ")
            End If
            query.Append($"order by ")
            query.Append($"{vbTab}Name ")

            DBHelper.FillDataSet(connectionString, query.ToString, Params, ds, "Area")

            ' Station rows are appended after the sorted local rows, so the sort by Name holds
            ' only within each query's own block.
            For Each LabStation In Scheduler.ConnectionString.GetConnectionStringLabWay(connectionString)

                If Not String.IsNullOrEmpty(LabStation.ConnectionString) Then

                    Try

                        query = New StringBuilder
                        query.Append($"select ")
                        query.Append($"   '{LabStation.Id}|' + Area as Id ")
                        query.Append($"   ,Area + ' - {LabStation.Name}' as Name ")
                        query.Append($"from ")
                        query.Append($"{vbTab}ScheduleExt ")
                        If filter.Areas IsNot Nothing AndAlso filter.Areas.Any Then
                            query.Append($"{vbTab}Where Area in ('{String.Join("', '", filter.Areas.Select(Function(a) Replace(a, "'", "''")))}') ")
                        End If
                        query.Append($"group by ")
                        query.Append($"{vbTab}Area ")

                        ' When a station fails, its areas are simply missing from the result.
                        DBHelper.FillDataSet(LabStation.ConnectionString, query.ToString, Params, ds, "Area", 5)
                    Catch ex As Exception

                    End Try

                End If

            Next

            Return ds.Tables(0).Select.Select(
                Function(currentRow) New Area With {
                    .Id = CStr(currentRow("Id")),
                    .Name = CStr(currentRow("Name"))
                    }
                ).ToList()

        Catch ex As Exception

            ' Any error in the local part returns an empty list instead of throwing.
            Return New List(Of Area)

        End Try

    End Function

    ''' <summary>
    ''' Checks if is active the creation/edit of Responsibilities
    ''' </summary>
    ''' <param name="connectionString">Connection String to the Database</param>
    ''' <returns>Boolean. If False and controls the tabs of the modal to Operation, with Participants and Resources</returns>
    ''' <remarks></remarks>
    Public Shared Function ShowResponsibilityTab(connectionString As String) As Boolean

        ' Reads the MostraAbaResponsabilidades value for module Schedule. A numeric value gives
        ' True unless it is 0, so "0" gives False and "2" gives True. A missing, empty or
        ' non-numeric value, or any error (which is logged), yields True.
        Try

            Dim strValorModuleConfig As String = BUtils.ACStr(DBHelper.ExecuteScalar(connectionString, "Select Valor From AMS_Configuracoes_Modulo Where Modulo = 'Schedule' and Chave = 'MostraAbaResponsabilidades'"))

            If Not String.IsNullOrEmpty(strValorModuleConfig) AndAlso IsNumeric(strValorModuleConfig) Then
                Return BUtils.ACInt(strValorModuleConfig) <> 0
            End If

        Catch ex As Exception

            BError.LogSystemError(ex)

        End Try

        Return True

    End Function

#End Region

#End Region

End Class
