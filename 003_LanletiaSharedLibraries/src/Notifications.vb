' Sends e-mail for pending rows in the Notif table, either one message per row or a periodic
' digest per employee, and marks each row as processed. ProcessNotifications opens one connection
' and one transaction, loads three templates from the global configuration, then repeatedly
' selects employees who still have unprocessed e-mail rows. For each employee it loads their rows
' into a "Notifications" table and builds Notification objects for the inherited SetNotification.
' It uses the nested NotificationItem or NotificationTemplate objects as replacement values. Every
' query, update and SetNotification call shares the one transaction, which is committed only at
' the end and rolled back on any exception.
Imports System.ComponentModel.Composition
Imports Microsoft.Data.SqlClient
Imports Lanletia.GalveTor.[Shared].Libraries
Imports Lanletia.GalveTor.[Shared].Libraries.Notifications
Imports System.Text

''' <summary>
''' Extends the shared Notifications base class, whose GetTemplates, GetAccounts, ParseNotification
''' and SetNotification members are used below.
''' </summary>
Public Class Notifications
    Inherits Global.Lanletia.GalveTor.Shared.Libraries.Notifications

    ''' <summary>
    ''' Key is resolved to a connection string by BUtils.GetConnString. Errors are logged through
    ''' BError and never rethrown, so callers get no failure signal.
    ''' </summary>
    Public Sub ProcessNotifications(ByVal Key As String)
        ' The outer Try only catches failures before the inner Try starts, such as resolving the
        ' connection string or opening the connection.
        Try
            ' Checked only at commit time; nothing in this method adds errors to it.
            Dim Err As New BError

            Dim ConnectionString = BUtils.GetConnString(Key)
            Dim Connection As New SqlConnection(ConnectionString)
            Connection.Open()

            Dim Transaction As SqlTransaction = Connection.BeginTransaction

            Dim ds As New DataSet

            Try
                Dim config = Configurations.GetConfiguration(ConnectionString)

                ' These three ids choose the per-row template, the digest line template and the
                ' digest wrapper template.
                Dim notificationTemplateID As Integer = config.Configuration_Global.NotificationTemplateId
                Dim notificationItemTemplateID As Integer = config.Configuration_Global.NotificationItemTemplateId
                Dim notificationTemplateTemplateID As Integer = config.Configuration_Global.NotificationTemplateTemplateId

                Dim templates = GetTemplates(ConnectionString)
                Dim templateNotifications As Template = Nothing
                Dim templateNotificationItem As Template = Nothing
                Dim templateNotificationTemplate As Template = Nothing

                ' Any before First avoids an exception when an id has no template; a missing
                ' template stays Nothing and is caught by the check below.
                If templates.Any(Function(t) t.Id = notificationTemplateID) Then templateNotifications = templates.First(Function(t) t.Id = notificationTemplateID)
                If templates.Any(Function(t) t.Id = notificationItemTemplateID) Then templateNotificationItem = templates.First(Function(t) t.Id = notificationItemTemplateID)
                If templates.Any(Function(t) t.Id = notificationTemplateTemplateID) Then templateNotificationTemplate = templates.First(Function(t) t.Id = notificationTemplateTemplateID)

                ' All three templates are required even if every pending employee uses only one
                ' mode; the transaction is rolled back before exiting, although nothing has been
                ' written yet.
                If templateNotifications Is Nothing OrElse templateNotificationItem Is Nothing OrElse templateNotificationTemplate Is Nothing Then
                    BError.LogSystemError("Não estão configurados os templates para as notificações NOTIF-->WNOTIF.")
                    If Transaction IsNot Nothing Then Transaction.Rollback()
                    Exit Sub
                End If

                ' Only the per-row template's Active flag is checked, and it gates digests too.
                If Not templateNotifications.Active Then
                    BError.LogSystemError("O template da notificação não se encontra ativo.")
                    If Transaction IsNot Nothing Then Transaction.Rollback()
                    Exit Sub
                End If

                ' Selects employees with at least one Notif row flagged for e-mail and not yet
                ' processed, who are active, have DefaultEmail set and an address matching the
                ' LIKE pattern. That pattern needs one character before the @, one after it, and
                ' one after a later dot. An AlertType of 0 always qualifies; other values qualify
                ' only once DataProxAlertasNotif is in the past. Name falls back to Nome when
                ' NomeAbrev is empty or null.
                Dim sql = New StringBuilder
                sql.Append("select ")
                sql.Append("	Id ")
                sql.Append("	,isnull(nullif(NomeAbrev, ''), Nome) as Name ")
                sql.Append("	,Email ")
                sql.Append("	,PeriodAlertasNotif as AlertType ")
                sql.Append("from ")
                sql.Append("	( ")
                sql.Append("		select distinct ")
                sql.Append("			ColabId ")
                sql.Append("		from ")
                sql.Append("			Notif ")
                sql.Append("		where ")
                sql.Append("			NotifEmail=1 ")
                sql.Append("			and ProcessadoEmail=0 ")
                sql.Append("	) as Notif ")
                sql.Append("	,Colab ")
                sql.Append("where ")
                sql.Append("	Notif.ColabID=Colab.ID ")
                sql.Append("	and Activo=1 ")
                sql.Append("	and DefaultEmail=1 ")
                sql.Append("	and Email like '_%@_%._%' ")
                sql.Append("	and ")
                sql.Append("	( ")
                sql.Append("		PeriodAlertasNotif=0 ")
                sql.Append("		or (PeriodAlertasNotif<>0 and  DataProxAlertasNotif<getdate()) ")
                sql.Append("	) ")
                sql.Append("order by ")
                sql.Append("	ColabId ")

                ds = DBHelper.ExecuteDataSet(Transaction, sql.ToString)

                ' Per-employee row query bound to @EmployeeId. Module and Employee default to
                ' empty strings, but DescrDoc and Doc stay NULL when the row has no matching
                ' NotifAttach entry.
                Dim sqlNotificationItems = New StringBuilder
                sqlNotificationItems.Append("select ")
                sqlNotificationItems.Append("	NotifId ")
                sqlNotificationItems.Append("	,RegistoID as LogId ")
                sqlNotificationItems.Append("	,ModuloID as ModuleId ")
                sqlNotificationItems.Append("	,isnull((select Descr from ModConfig where ModuloID=Notif.ModuloId), '') as Module ")
                sqlNotificationItems.Append("	,ColabId as EmployeeId ")
                sqlNotificationItems.Append("	,isnull((select isnull(nullif(NomeAbrev, ''), Nome) from Colab where Id=ColabID), '') as Employee ")
                sqlNotificationItems.Append("	,Assunto as Subject ")
                sqlNotificationItems.Append("	,Msg as Message ")
                sqlNotificationItems.Append("	,(select DescrDoc from NotifAttach where Attach=Notif.Attach) as DescrDoc ")
                sqlNotificationItems.Append("	,(select Doc from NotifAttach where Attach=Notif.Attach) as Doc ")
                sqlNotificationItems.Append("from ")
                sqlNotificationItems.Append("	Notif ")
                sqlNotificationItems.Append("where ")
                sqlNotificationItems.Append("	NotifEmail=1 ")
                sqlNotificationItems.Append("	and ProcessadoEmail=0 ")
                sqlNotificationItems.Append("	and ColabID=@EmployeeId ")

                ' Moves the employee's next digest date by one day, week or month for AlertType 1,
                ' 2 or 3, counted from what dbo.GetDataProxAlertasNotif returns. For example,
                ' AlertType 2 sets it to that function's result plus one week. Any other type
                ' falls through the CASE and sets NULL.
                Dim sqlColabUpdate = New StringBuilder
                sqlColabUpdate.Append("update ")
                sqlColabUpdate.Append("	Colab ")
                sqlColabUpdate.Append("set ")
                sqlColabUpdate.Append("	DataProxAlertasNotif=case PeriodAlertasNotif ")
                sqlColabUpdate.Append("						 		when 1 then dateadd(DAY, 1, dbo.GetDataProxAlertasNotif(DataProxAlertasNotif, PeriodAlertasNotif)) ")
                sqlColabUpdate.Append("						 		when 2 then dateadd(WEEK, 1, dbo.GetDataProxAlertasNotif(DataProxAlertasNotif, PeriodAlertasNotif)) ")
                sqlColabUpdate.Append("						 		when 3 then dateadd(MONTH, 1, dbo.GetDataProxAlertasNotif(DataProxAlertasNotif, PeriodAlertasNotif)) ")
                sqlColabUpdate.Append("						 	end ")
                sqlColabUpdate.Append("where ")
                sqlColabUpdate.Append("	Id = @EmployeeId ")

                ' The account flagged IsDefault is looked up once, only when at least one employee
                ' qualifies. It is used only when the per-row template has no positive
                ' ContaEnvioDefault.
                Dim defaultAccount As Account = Nothing

                If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                    Dim accounts = GetAccounts(ConnectionString, New Account.Filter)
                    If accounts IsNot Nothing AndAlso accounts.Count > 0 Then defaultAccount = accounts.Where(Function(a) a.IsDefault).FirstOrDefault
                End If

                ' Processing marks rows ProcessadoEmail=1 and pushes digest dates forward, so
                ' re-running the selection at the end of each pass drops handled employees. The
                ' loop stops when the query returns no one. Rows added in the same transaction
                ' while looping are picked up by later passes.
                Do While ds.Tables(0).Rows.Count > 0
                    For Each dr As DataRow In ds.Tables(0).Rows

                        Dim parameters As Object() = Nothing
                        ' The shared parameters array is reset and reused for every statement.
                        ' Later statements rely on what it holds at that moment.
                        DBHelper.LimpaParametros(parameters)
                        DBHelper.AdicionaParametros(parameters, "EmployeeId", SqlDbType.Int, CType(dr("Id"), Integer))

                        ' Cleared so FillDataSet does not append this employee's rows to the
                        ' previous employee's rows in the same named table.
                        If ds.Tables.Contains("Notifications") Then ds.Tables("Notifications").Clear()
                        DBHelper.FillDataSet(Transaction, sqlNotificationItems.ToString, parameters, ds, "Notifications")

                        ' AlertType 0 sends one e-mail per pending row; any other value sends a
                        ' single digest of all the employee's pending rows.
                        If CType(dr("AlertType"), Integer) = 0 Then
                            ds.Tables("Notifications").AsEnumerable.ToList.ForEach(
                           Sub(notif As DataRow)
                               Dim ni As New NotificationItem With {
                                    .LogId = CType(notif("LogId"), String),
                                    .ModuleId = CType(notif("ModuleId"), String),
                                    .Module = CType(notif("Module"), String),
                                    .EmployeeId = CType(notif("EmployeeId"), String),
                                    .Employee = CType(notif("Employee"), String),
                                    .Subject = CType(notif("Subject"), String),
                                    .Message = CType(notif("Message"), String)
                               }

                               Dim destinataries = New List(Of Notification.Destinatary)
                               destinataries.Add(New Notification.Destinatary With {
                                                 .EmployeeId = CType(dr("Id"), String),
                                                 .Type = Notification.Destinatary.enumType.TO,
                                                 .Email = IIf(Debugger.IsAttached, "tester@mail.example", CType(dr("Email"), String))
                               })

                               Dim attachments = New List(Of Notification.Attachment)
                               ' An attachment is added only when both the description and a
                               ' non-empty byte array are present, so a NULL from the attachment
                               ' subqueries means no attachment.
                               If notif("DescrDoc") IsNot DBNull.Value AndAlso Not String.IsNullOrEmpty(CType(notif("DescrDoc"), String)) AndAlso
                                   notif("Doc") IsNot DBNull.Value AndAlso CType(notif("Doc"), Byte()).Length > 0 Then
                                   attachments.Add(New Notification.Attachment With {.Name = CType(notif("DescrDoc"), String), .File = CType(notif("Doc"), Byte())})
                               End If

                               ' The NotificationItem is the replacement object whose properties
                               ' fill the per-row template's fields.
                               Dim itemNotification = New Notification With {.Message = templateNotifications.Template, .Subject = templateNotifications.Subject, .Destinataries = destinataries, .Attachments = attachments, .ReplacementObject = ni}
                               ' Account precedence: a positive ContaEnvioDefault on the per-row
                               ' template wins, then the IsDefault account. If neither applies,
                               ' Account is left unset.
                               If templateNotifications.ContaEnvioDefault IsNot Nothing AndAlso templateNotifications.ContaEnvioDefault > 0 Then
                                   itemNotification.Account = templateNotifications.ContaEnvioDefault
                               ElseIf defaultAccount IsNot Nothing Then
                                   itemNotification.Account = defaultAccount.ID
                               End If
                               SetNotification(Transaction, itemNotification)

                               DBHelper.LimpaParametros(parameters)
                               DBHelper.AdicionaParametros(parameters, "NotifId", SqlDbType.Int, CType(notif("NotifId"), Integer))
                               ' Each row is marked processed right after its notification is
                               ' handed to SetNotification. A later failure still rolls this back
                               ' with everything else.
                               DBHelper.ExecuteUpdate(Transaction, "UPDATE Notif SET ProcessadoEmail=1, DataProc=getdate() WHERE NotifId = @NotifId", parameters)
                           End Sub)
                        Else
                            ' The digest's replacement object; its Notifications text is filled in
                            ' only after all line items are rendered.
                            Dim replacementTemplate As New NotificationTemplate With {
                                .EmployeeId = CType(dr("Id"), String),
                                .Employee = CType(dr("Name"), String)
                            }

                            Dim destinataries = New List(Of Notification.Destinatary)
                            destinataries.Add(New Notification.Destinatary With {
                                              .EmployeeId = CType(dr("Id"), String),
                                              .Type = Notification.Destinatary.enumType.TO,
                                              .Email = IIf(Debugger.IsAttached, "tester@mail.example", CType(dr("Email"), String))
                            })

                            Dim summaryNotification = New Notification With {.Message = templateNotificationTemplate.Template, .Subject = templateNotificationTemplate.Subject, .Destinataries = destinataries, .ReplacementObject = replacementTemplate, .IsHtmlMessage = True, .Attachments = New List(Of Notification.Attachment)}
                            ' The digest takes its account from the per-row template, not from the
                            ' digest template.
                            If templateNotifications.ContaEnvioDefault IsNot Nothing AndAlso templateNotifications.ContaEnvioDefault > 0 Then
                                summaryNotification.Account = templateNotifications.ContaEnvioDefault
                            ElseIf defaultAccount IsNot Nothing Then
                                summaryNotification.Account = defaultAccount.ID
                            End If

                            Dim sbListaNotificacoes = New StringBuilder
                            ds.Tables("Notifications").AsEnumerable.ToList.ForEach(
                           Sub(notif As DataRow)

                               Dim ni As New NotificationItem With {
                                    .LogId = CType(notif("LogId"), String),
                                    .ModuleId = CType(notif("ModuleId"), String),
                                    .Module = CType(notif("Module"), String),
                                    .EmployeeId = CType(notif("EmployeeId"), String),
                                    .Employee = CType(notif("Employee"), String),
                                    .Subject = CType(notif("Subject"), String),
                                    .Message = CType(notif("Message"), String)
                               }

                               ' Each row is rendered through the line template by
                               ' ParseNotification, and the resulting Message is appended as one
                               ' line of the digest body.
                               Dim listItem = New Notification With {.Message = templateNotificationItem.Template, .Subject = templateNotificationItem.Subject, .ReplacementObject = ni, .IsHtmlMessage = True}
                               ParseNotification(listItem)
                               sbListaNotificacoes.AppendLine(listItem.Message)

                               If notif("DescrDoc") IsNot DBNull.Value AndAlso Not String.IsNullOrEmpty(CType(notif("DescrDoc"), String)) AndAlso
                                   notif("Doc") IsNot DBNull.Value AndAlso CType(notif("Doc"), Byte()).Length > 0 Then

                                   Dim fileName = CType(notif("DescrDoc"), String)
                                   ' Duplicate attachment names in one digest are prefixed with
                                   ' the row's NotifId; for example, a second "report.pdf" from
                                   ' NotifId 57 becomes "57_report.pdf".
                                   If summaryNotification.Attachments.Any(Function(a) a.Name = fileName) Then
                                       fileName = String.Format("{0}_{1}", CType(notif("NotifId"), String), fileName)
                                   End If
                                   summaryNotification.Attachments.Add(New Notification.Attachment With {.Name = fileName, .File = CType(notif("Doc"), Byte())})
                               End If

                               DBHelper.LimpaParametros(parameters)
                               DBHelper.AdicionaParametros(parameters, "NotifId", SqlDbType.Int, CType(notif("NotifId"), Integer))
                               ' EmployeeId is added here so the parameters left after the last
                               ' row still carry @EmployeeId for the Colab date update after this
                               ' loop.
                               DBHelper.AdicionaParametros(parameters, "EmployeeId", SqlDbType.Int, CType(dr("Id"), Integer))
                               DBHelper.ExecuteUpdate(Transaction, "UPDATE Notif SET ProcessadoEmail=1, DataProc=getdate() WHERE NotifId = @NotifId", parameters)
                           End Sub)

                            ' Assigned before SetNotification; summaryNotification holds a
                            ' reference to this same object, so the filled text is what gets used.
                            replacementTemplate.Notifications = sbListaNotificacoes.ToString
                            SetNotification(Transaction, summaryNotification)

                            ' With no rows, parameters still hold only EmployeeId from before the
                            ' fill, so the date update still finds its parameter.
                            DBHelper.ExecuteUpdate(Transaction, sqlColabUpdate.ToString, parameters)
                        End If
                    Next

                    ' Replaces the whole DataSet, which also discards the "Notifications" table;
                    ' it is recreated by the next FillDataSet.
                    ds = DBHelper.ExecuteDataSet(Transaction, sql.ToString)
                Loop

                ' Commit requires an open connection and no errors recorded in Err; otherwise the
                ' transaction is not committed and nothing is kept.
                If Transaction IsNot Nothing AndAlso Not Err.HasErrors() AndAlso Connection.State = ConnectionState.Open Then Transaction.Commit()
            Catch ex As Exception
                ' Any exception undoes every Notif and Colab update and every write made through
                ' SetNotification on this transaction, so those rows are picked up again on the
                ' next run.
                If Transaction IsNot Nothing Then Transaction.Rollback()
                BError.LogSystemError(ex)
            Finally
                If Connection IsNot Nothing Then
                    If Connection.State = ConnectionState.Open Then
                        Connection.Close()
                    End If
                End If
                Transaction = Nothing
            End Try
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replacement object for digest e-mails, exported through MEF as INotificationAttributes.
    ''' NonShared gives each import its own instance. Name and Identifier are fixed labels;
    ''' EmployeeId, Employee and Notifications carry the per-digest values.
    ''' </summary>
    <Export(GetType(INotificationAttributes))>
    <PartCreationPolicy(CreationPolicy.NonShared)>
    Public Class NotificationTemplate
        Implements INotificationAttributes

        Public Property Name As String = "Notificações (Template)" Implements INotificationAttributes.Name
        Public Property Identifier As String = "NotificationTeamplate" Implements INotificationAttributes.Identifier
        Public Property EmployeeId As String
        Public Property Employee As String
        Public Property Notifications As String

        Public Property AditionalFields As New Dictionary(Of String, Object) Implements INotificationAttributes.AditionalFields
        Public Property PropertyDescriptions As New Dictionary(Of String, String) Implements INotificationAttributes.PropertyDescriptions
    End Class

    ''' <summary>
    ''' Replacement object for one Notif row, used both for single e-mails and for each digest line.
    ''' It is exported through MEF as INotificationAttributes with a fresh instance per import.
    ''' Subject and Message default to empty strings, while the other value properties default to
    ''' Nothing.
    ''' </summary>
    <Export(GetType(INotificationAttributes))>
    <PartCreationPolicy(CreationPolicy.NonShared)>
    Public Class NotificationItem
        Implements INotificationAttributes

        Public Property Name As String = "Notificações (Item)" Implements INotificationAttributes.Name
        Public Property Identifier As String = "NotificationItem" Implements INotificationAttributes.Identifier
        Public Property LogId As String
        Public Property EmployeeId As String
        Public Property Employee As String
        Public Property ModuleId As String
        Public Property [Module] As String
        Public Property Subject As String = String.Empty
        Public Property Message As String = String.Empty

        Public Property AditionalFields As New Dictionary(Of String, Object) Implements INotificationAttributes.AditionalFields
        Public Property PropertyDescriptions As New Dictionary(Of String, String) Implements INotificationAttributes.PropertyDescriptions
    End Class

End Class
