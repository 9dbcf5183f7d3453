' Writes and reads audit-trail entries for module operations in the AuditLog, AuditLogChanges and
' AuditLogConfiguration tables. A caller loads the Configuration for a module name and entry, then
' fills an Audit with key values. It captures a before-snapshot with SetPreAudit or GetPreAudit,
' and after the data changes it captures an after-snapshot and saves with SetPosAudit. Snapshots
' are XML text produced by the configuration's Query and stored as bytes through BUtils.Zip.
' Audit.Changes rebuilds them into paired PRE/POS rows per NodeKey, and AuditChanges flattens
' those into field-level before/after lists. Most operations come as a pair: a connection-string
' form that opens, commits or rolls back its own transaction, and a form that joins the caller's
' transaction.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.Exceptions
Imports Lanletia.QuavaTia.OfficeTools
Imports Microsoft.Data.SqlClient
Imports System.Text

''' <summary>
''' Holds only shared methods at this level. The data travels in the nested Configuration, Audit and
''' AuditChanges classes.
''' </summary>
Public Class AuditLog
    ''' <summary>
    ''' Only the Id is set on the filter, and every other field keeps a default that switches its
    ''' SQL condition off. A non-zero Id also bypasses the responsible-user check in the query. The
    ''' ?. yields Nothing when GetAudits finds no row, because GetAudits returns Nothing rather than
    ''' an empty list. An Id of 0 switches the Id condition off too, so it returns the first of all
    ''' rows the other defaults let through.
    ''' </summary>
    Public Shared Function GetAudit(ConnectionString As String, UserId As Integer, Id As Integer) As Audit
        Return GetAudits(ConnectionString, UserId, New Audit.Filter() With {.Id = Id})?.FirstOrDefault
    End Function
    ''' <summary>
    ''' Same lookup as the connection-string overload, but the read joins the caller's open
    ''' transaction.
    ''' </summary>
    Public Shared Function GetAudit(Transaction As SqlTransaction, UserId As Integer, Id As Integer) As Audit
        Return GetAudits(Transaction, UserId, New Audit.Filter() With {.Id = Id})?.FirstOrDefault
    End Function

    ''' <summary>
    ''' Read-only wrapper. It opens a private connection and transaction, runs the transaction
    ''' overload, then rolls back because nothing was written. Unlike the write wrappers, it
    ''' rethrows exceptions after the rollback instead of folding them into a BError.
    ''' </summary>
    Public Shared Function GetAudits(ConnectionString As String, UserId As Integer, Filter As Audit.Filter) As List(Of Audit)
        Dim audits As List(Of Audit) = Nothing
        ' PersistSecurityInfo=True keeps the password in the connection's ConnectionString after
        ' Open. The transaction-level methods rebuild adapters and fills from
        ' Transaction.Connection.ConnectionString, so without it those calls would lose the
        ' credentials. Callers who pass their own transaction need the same setting on their
        ' connection.
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing
        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction
            audits = GetAudits(transaction, UserId, Filter)

            ' The rollback is the normal ending, not an error path: the transaction existed only
            ' to scope the read.
            transaction.Rollback()
        Catch exc As Exception
            ' The ?. covers a failure before BeginTransaction returned, when there is still no
            ' transaction to roll back.
            transaction?.Rollback()
            Throw
        Finally
            connection.Close()
            transaction = Nothing
        End Try
        Return audits
    End Function

    ''' <summary>
    ''' Builds one parameter per filter field and runs a single query in which a zero or empty
    ''' parameter disables its own condition. It maps each returned row to an Audit. It returns
    ''' Nothing when no row matches, and it wraps any failure, including a bad column cast, in
    ''' BErrorException.
    ''' </summary>
    Public Shared Function GetAudits(Transaction As SqlTransaction, UserId As Integer, Filter As Audit.Filter) As List(Of Audit)
        Dim audits As List(Of Audit)
        Dim ds As New DataSet
        Try
            Dim strTabela As String = "AuditLog"
            Dim parms As Object() = Nothing

            DBHelper.LimpaParametros(parms)
            DBHelper.AdicionaParametros(parms, "@Id", SqlDbType.Int, Filter.Id)
            DBHelper.AdicionaParametros(parms, "@ModuleName", SqlDbType.VarChar, Filter.ModuleName)
            DBHelper.AdicionaParametros(parms, "@ModuleEntry", SqlDbType.VarChar, Filter.ModuleEntry)
            ' Keys are compared as text in the GetKeys format, so a stored row matches only when
            ' names, values and order are identical. For example, keys Doc=7 and Line=3 give
            ' "[Doc:7]|[Line:3]". An empty key list gives an empty string, which turns the Keys
            ' condition off.
            DBHelper.AdicionaParametros(parms, "@Keys", SqlDbType.VarChar, GetKeys(Filter.Keys))
            ' The prefix and the key filter are each passed through BUtils.GetTextForSQLLike and
            ' then joined into one pattern for the "Keys like" condition below.
            DBHelper.AdicionaParametros(parms, "@KeyFilter", SqlDbType.VarChar, String.Format("{0}{1}", BUtils.GetTextForSQLLike(Filter.SearchPrefix, True, True), BUtils.GetTextForSQLLike(Filter.KeyFilter, True, True)))
            DBHelper.AdicionaParametros(parms, "@ReasonFilter", SqlDbType.VarChar, BUtils.GetTextForSQLLike(Filter.ReasonFilter, True, True))
            DBHelper.AdicionaParametros(parms, "@FromDate", SqlDbType.DateTime, BUtils.ACNullableDate(Filter.FromDate))
            DBHelper.AdicionaParametros(parms, "@ToDate", SqlDbType.DateTime, BUtils.ACNullableDate(Filter.ToDate))
            DBHelper.AdicionaParametros(parms, "@ShowAccesses", SqlDbType.Bit, BUtils.ACBool(Filter.ShowAccesses))
            DBHelper.AdicionaParametros(parms, "@UserId", SqlDbType.Int, UserId)

            Dim sql As New Text.StringBuilder

            sql.Append("select ")
            sql.Append("	* ")
            ' Rows without a matching AuditLogUsers entry show the numeric UserId in place of a
            ' name, so UserName is never null for the later String cast.
            sql.Append("	,isnull((select Name from AuditLogUsers where Id=UserId), UserId) as UserName ")
            sql.Append("from  ")
            sql.AppendFormat("	{0} ", strTabela)
            sql.Append("where ")
            ' Each "or @x=0" / "or @x=''" pair makes its condition optional. Passing the default
            ' value returns rows regardless of that column.
            sql.Append("	(Id=@Id or @Id=0) ")
            sql.Append("	and (ModuleName=@ModuleName or @ModuleName='') ")
            sql.Append("	and (ModuleEntry=@ModuleEntry or @ModuleEntry='') ")
            ' With ShowAccesses set, rows whose Keys are empty are also returned alongside the
            ' ones matching @Keys. For example, @Keys "[Doc:7]" with ShowAccesses 1 returns the
            ' rows for Doc 7 plus every row saved without keys.
            sql.Append("	and (Keys=@Keys or @Keys='' or (@ShowAccesses = 1 and Keys='')) ")
            sql.Append("	and (Keys like @KeyFilter) ")
            sql.Append("	and (Reason like @ReasonFilter) ")
            sql.Append("	and  ")
            sql.Append("	( ")
            ' Four date cases. With no dates there is no date filter. With only ToDate, rows up to
            ' it are returned; with only FromDate, rows from it on. With both, BETWEEN applies,
            ' and it is inclusive at both ends.
            sql.Append("		(@FromDate is null and @ToDate is null) ")
            sql.Append("      or (@FromDate is null and [Date] <= @ToDate) ")
            sql.Append("      or ([Date] >= @FromDate and @ToDate is null) ")
            sql.Append("      or ([Date] between @FromDate and @ToDate) ")
            sql.Append("	) ")
            sql.Append("and ")
            sql.Append("( ")
            ' Visibility rule, read from the 'Global'/'AuditLogResp' setting. A row passes when a
            ' specific Id was asked for, when the setting is absent or empty, or when its value is
            ' one of the RespID values linked through RespColab to the ColabID of the Utilizadores
            ' row with ID = @UserId. A user with no linked responsible sees nothing while the
            ' setting holds a value.
            sql.Append("	@Id<>0 ")
            sql.Append("	or ")
            sql.Append("	not exists (select ")
            sql.Append("					Valor ")
            sql.Append("				from ")
            sql.Append("					AMS_Configuracoes_Modulo ")
            sql.Append("				where ")
            sql.Append("					Modulo = 'Global' ")
            sql.Append("					AND Chave = 'AuditLogResp') ")
            sql.Append("	or ")
            sql.Append("	( ")
            sql.Append("		(select ")
            sql.Append("				Valor ")
            sql.Append("			from ")
            sql.Append("				AMS_Configuracoes_Modulo ")
            sql.Append("			where ")
            sql.Append("				Modulo = 'Global' ")
            sql.Append("				and Chave = 'AuditLogResp') = '' ")
            sql.Append("	) ")
            sql.Append("	or ")
            sql.Append("	( ")
            sql.Append("		(select ")
            sql.Append("			Valor ")
            sql.Append("		from ")
            sql.Append("			AMS_Configuracoes_Modulo ")
            sql.Append("		where ")
            sql.Append("			Modulo = 'Global' ")
            sql.Append("			and Chave = 'AuditLogResp') in (select ")
            sql.Append("												RespID ")
            sql.Append("											from ")
            sql.Append("												RespColab ")
            sql.Append("											where ")
            sql.Append("												ColabID = (select ")
            sql.Append("																ColabID ")
            sql.Append("															from ")
            sql.Append("																Utilizadores ")
            sql.Append("															where ")
            sql.Append("																ID = @UserId)) ")
            sql.Append("	) ")
            sql.Append(") ")

            ' Fills the results into a DataSet table named after AuditLog, which is the name the
            ' mapping below reads from.
            DBHelper.FillDataSet(Transaction, sql.ToString, parms, ds, strTabela)

            If ds.Tables(strTabela).Rows.Count > 0 Then
                ' Each mapped column except IP must be non-null, because CType of DBNull to
                ' String, Integer or Byte() throws. IP goes through BUtils.ACStrNullable instead.
                ' Only the key text is restored into _KeysAsString. The Keys list stays empty on
                ' loaded audits, so KeysAsString falls back to the stored text.
                audits = ds.Tables(strTabela).Select.Select(Function(CurrentRow)
                                                                Return New Audit() With {._Id = CType(CurrentRow.Item("Id"), Integer),
                                                                                    ._Date = CType(CurrentRow.Item("Date"), Date),
                                                                                    ._UserId = CType(CurrentRow.Item("UserId"), Integer),
                                                                                    ._ModuleName = CType(CurrentRow.Item("ModuleName"), String),
                                                                                    ._ModuleEntry = CType(CurrentRow.Item("ModuleEntry"), String),
                                                                                    .Operation = CType(CurrentRow.Item("Operation"), Audit.enumOperation),
                                                                                    ._KeysAsString = CType(CurrentRow.Item("Keys"), String),
                                                                                    ._PreData = CType(CurrentRow.Item("PreXML"), Byte()),
                                                                                    ._PosData = CType(CurrentRow.Item("PosXML"), Byte()),
                                                                                    ._UserName = CType(CurrentRow.Item("UserName"), String),
                                                                                    .Reason = CType(CurrentRow.Item("Reason"), String),
                                                                                    ._MachineName = CType(CurrentRow.Item("MachineName"), String),
                                                                                    ._DomainName = CType(CurrentRow.Item("DomainName"), String),
                                                                                    ._UserAccount = CType(CurrentRow.Item("UserAccount"), String),
                                                                                    ._IP = BUtils.ACStrNullable(CurrentRow.Item("IP")),
                                                                                    .Mode = CType(CurrentRow.Item("Mode"), Audit.enumMode)
                                                                        }
                                                            End Function).ToList
            Else
                ' Nothing, not an empty list, signals "no rows". Callers must test for Nothing
                ' before enumerating.
                audits = Nothing
            End If
        Catch exc As Exception
            ' Every failure leaves as BErrorException, including a failed fill or a failed cast of
            ' one row.
            Throw New BErrorException(exc)
        End Try

        Return audits
    End Function

    ''' <summary>
    ''' Unlike the read wrappers, exceptions do not propagate. They are recorded on the returned
    ''' BError after a rollback, so callers must inspect HasErrors.
    ''' </summary>
    Public Shared Function SetPreAudit(ConnectionString As String, UserId As Integer, Configuration As Configuration, Audit As Audit) As BError
        Dim bError As New BError()
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction

            ' Merging lets the inner validation or save errors decide between commit and rollback
            ' below.
            bError.Merge(SetPreAudit(transaction, UserId, Configuration, Audit))

            If Not bError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If
        Catch exc As Exception
            ' Rolling back here also discards a half-written audit row when the save threw
            ' part-way.
            transaction?.Rollback()
            bError.SetError(exc)
        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return bError
    End Function

    ''' <summary>
    ''' Validates, stamps and saves the audit immediately as a new AuditLog row. For Change, Delete
    ''' and Anull it requires at least one key and stores a before-snapshot. Other operations are
    ''' saved with empty snapshots. On success the single-item save writes the new identity into
    ''' audit.Id, which is the value later passed to SetPosAudit by auditId.
    ''' </summary>
    Public Shared Function SetPreAudit(transaction As SqlTransaction, userId As Integer, configuration As Configuration, audit As Audit) As BError
        Dim bError As New BError()
        ' These three operations are the ones that alter an existing record, and so the only ones
        ' that need a before-image.
        Dim oprs As List(Of Audit.enumOperation) = (New Audit.enumOperation() {Audit.enumOperation.Change, Audit.enumOperation.Delete, Audit.enumOperation.Anull}).ToList

        If oprs.Contains(audit.Operation) Then
            ' Both a Nothing list and an empty list fail validation, and the audit is then not
            ' written at all.
            If audit.Keys Is Nothing OrElse Not audit.Keys.Any Then
                bError.SetError("Falta configurar as chaves do módulo. O registo de log de alterações não funcionará.", BError.enumErrorType.Validate)
            End If
        End If

        If bError.HasNoErrors Then

            With audit
                ' The timestamp comes from BUtils.GetDataHoraAtual on the same transaction, not
                ' from Now, so audits share the database's notion of time.
                ._Date = BUtils.GetDataHoraAtual(transaction)
                ._UserId = userId
                ._ModuleName = configuration.ModuleName
                ._ModuleEntry = configuration.ModuleEntry
                ._KeysAsString = GetKeys(audit.Keys)
                ' Both snapshots are reset so a reused Audit object cannot carry an old image into
                ' this row.
                ._PreData = New Byte() {}
                ._PosData = New Byte() {}
            End With

            ' GetData returns an empty string when the configuration has no Query, so the zipped
            ' value may still hold no XML.
            If oprs.Contains(audit.Operation) Then
                audit._PreData = BUtils.Zip(GetData(transaction, userId, configuration, audit))
            End If

            ' This path saves without a Configuration, so no AuditLogChanges rows are written
            ' here, even when DetailedChanges is on.
            Return SetAudit(transaction, userId, audit)
        Else
            Return bError
        End If
    End Function

    ''' <summary>
    ''' Returns the first address the resolver lists for the local host name, which may be IPv4 or
    ''' IPv6. It returns an empty string on any failure, after logging it. Each inserted AuditLog
    ''' row stores this value.
    ''' </summary>
    Public Shared Function GetIP() As String
        Dim result As String = String.Empty

        Try

            ' An empty address list makes GetValue(0) throw, and that exception also lands in the
            ' Catch, so the result is an empty string.
            result = System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName).GetValue(0).ToString

        Catch exc As Exception
            BError.LogSystemError(exc)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Prepares the audit in memory without saving it. It returns Nothing when validation fails;
    ''' otherwise it returns the same instance with a before-snapshot for Change, Delete and Anull.
    ''' The caller saves it later, for example with the SetPosAudit overload that takes an Audit.
    ''' </summary>
    Public Shared Function GetPreAudit(transaction As SqlTransaction, userId As Integer, configuration As Configuration, audit As Audit) As Audit
        ' A throwaway BError is passed, so the validation message is lost and only the Nothing
        ' result tells the caller it failed.
        Dim isOk = GetPreAudit(BUtils.GetDataHoraAtual(transaction), userId, configuration, audit, New BError)

        If isOk.HasValue Then
            If isOk.Value Then
                audit._PreData = BUtils.Zip(GetData(transaction, userId, configuration, audit))
            End If

            Return audit
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Same as the overload above, but the caller's BError receives the validation message.
    ''' If(berror, New BError) lets a caller pass Nothing safely.
    ''' </summary>
    Public Shared Function GetPreAudit(transaction As SqlTransaction, userId As Integer, configuration As Configuration, audit As Audit, berror As BError) As Audit
        ' The date is taken from the same transaction that the snapshot query below will read
        ' through.
        Dim isOk = GetPreAudit(BUtils.GetDataHoraAtual(transaction), userId, configuration, audit, If(berror, New BError))

        If isOk.HasValue Then
            If isOk.Value Then
                audit._PreData = BUtils.Zip(GetData(transaction, userId, configuration, audit))
            End If

            Return audit
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The date and the snapshot each come from their own short-lived connection, so the
    ''' before-image is read outside any transaction the caller may have open.
    ''' </summary>
    Public Shared Function GetPreAudit(connectionString As String, userId As Integer, configuration As Configuration, audit As Audit) As Audit
        Dim isOk = GetPreAudit(BUtils.GetDataHoraAtual(connectionString), userId, configuration, audit, New BError)
        If isOk.HasValue Then
            If isOk.Value Then
                audit._PreData = BUtils.Zip(GetData(connectionString, userId, configuration, audit))
            End If

            Return audit
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' berror is passed straight to the private overload, which calls SetError and HasErrors on it,
    ''' so this overload needs a non-Nothing BError.
    ''' </summary>
    Public Shared Function GetPreAudit(connectionString As String, userId As Integer, configuration As Configuration, audit As Audit, berror As BError) As Audit
        ' Same three-way outcome as the other overloads: Nothing, snapshot needed, or no snapshot.
        Dim isOk = GetPreAudit(BUtils.GetDataHoraAtual(connectionString), userId, configuration, audit, berror)
        If isOk.HasValue Then
            If isOk.Value Then
                audit._PreData = BUtils.Zip(GetData(connectionString, userId, configuration, audit))
            End If

            Return audit
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Core of the GetPreAudit overloads. It returns Nothing after recording a validation error,
    ''' True when a before-snapshot is needed (Change, Delete, Anull), and False otherwise. The
    ''' audit is stamped in place in both non-Nothing cases.
    ''' </summary>
    Private Shared Function GetPreAudit(dateAudit As DateTime, userId As Integer, configuration As Configuration, audit As Audit, berror As BError) As Nullable(Of Boolean)
        Dim oprs As List(Of Audit.enumOperation) = (New Audit.enumOperation() {Audit.enumOperation.Change, Audit.enumOperation.Delete, Audit.enumOperation.Anull}).ToList

        If oprs.Contains(audit.Operation) Then
            ' Unlike SetPreAudit, this does not test for Nothing, so audit.Keys must be a list (it
            ' defaults to an empty one).
            If Not audit.Keys.Any Then
                berror.SetError("Falta configurar as chaves do módulo. O registo de log de alterações não funcionará.", BError.enumErrorType.Validate)
            End If
        End If

        If Not berror.HasErrors Then
            With audit
                ._Date = dateAudit
                ._UserId = userId
                ._ModuleName = configuration.ModuleName
                ._ModuleEntry = configuration.ModuleEntry
                ._KeysAsString = GetKeys(audit.Keys)
                ._PreData = New Byte() {}
                ._PosData = New Byte() {}
            End With


            ' The Boolean converts to a non-null Nullable, so the caller can tell it apart from
            ' the Nothing returned on error.
            Return oprs.Contains(audit.Operation)
        Else
            ' Nothing here is the "validation failed" signal; callers then return Nothing instead
            ' of the audit.
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' True only when the operation alters an existing record (Change, Delete, Anull) and the
    ''' configuration is AskMandatory. For example, New with AskMandatory gives False, and Delete
    ''' with AskNotMandatory gives False.
    ''' </summary>
    Public Shared Function IsAuditReasonMandatory(Operation As Audit.enumOperation, Configuration As Configuration) As Boolean
        Return {
                    Audit.enumOperation.Change,
                    Audit.enumOperation.Delete,
                    Audit.enumOperation.Anull
                }.Contains(Operation) AndAlso {Configuration.enumReasonInput.AskMandatory}.Contains(Configuration.ReasonInput)
    End Function
    ''' <summary>
    ''' Broader than IsAuditReasonMandatory. It also covers the three RGPD operations listed and
    ''' both Ask modes. NotAsk always gives False; RGPDAsk and New are not in the list, so they give
    ''' False as well.
    ''' </summary>
    Public Shared Function AskForAuditReason(Operation As Audit.enumOperation, Configuration As Configuration) As Boolean
        Return {
                    Audit.enumOperation.Change,
                    Audit.enumOperation.Delete,
                    Audit.enumOperation.Anull,
                    Audit.enumOperation.RGPDAccept,
                    Audit.enumOperation.RGPDForget,
                    Audit.enumOperation.RGPDExport
                }.Contains(Operation) AndAlso {Configuration.enumReasonInput.AskMandatory, Configuration.enumReasonInput.AskNotMandatory}.Contains(Configuration.ReasonInput)
    End Function
    ''' <summary>
    ''' Produces the canonical key text stored in AuditLog.Keys and compared by GetAudits:
    ''' "[Name:Value]" pairs joined by "|", in list order. Two keys Doc=7 and Line=3 give
    ''' "[Doc:7]|[Line:3]", and an empty list gives an empty string. A Nothing list makes the LINQ
    ''' query throw.
    ''' </summary>
    Public Shared Function GetKeys(Keys As List(Of Configuration.Key)) As String
        Return String.Join("|",
                           (From k In Keys
                            Select String.Format("[{0}:{1}]", k.Name, k.Value))
                          )
    End Function

    ''' <summary>
    ''' Completes an audit already saved by SetPreAudit. It reloads the audit by Id and checks for a
    ''' stored reason when AskMandatory applies to the stored operation. It takes an after-snapshot
    ''' only when the operation argument is Change or New, then saves the row again as an update.
    ''' The reason cannot be passed here, so it must already be on the stored row.
    ''' </summary>
    Public Shared Function SetPosAudit(transaction As SqlTransaction,
                                       userId As Integer,
                                       operation As Audit.enumOperation,
                                       configuration As Configuration,
                                       auditId As Integer
                                       ) As BError
        Dim bError As New BError()
        ' Looking up by Id skips the responsible-user filter in GetAudits, so the audit is found
        ' whatever the setting.
        Dim audit As Audit = GetAudit(transaction, userId, auditId)

        If audit Is Nothing Then
            bError.SetError("A auditoria não existe.", BError.enumErrorType.Validate)
        Else
            ' The check reads the stored audit's operation, while the snapshot decision below uses
            ' the operation argument. The two can differ.
            If configuration.ReasonInput = Configuration.enumReasonInput.AskMandatory Then
                If String.IsNullOrEmpty(audit.Reason) Then
                    ' New counts here but Anull does not, unlike IsAuditReasonMandatory, which
                    ' covers Anull and not New.
                    If audit.Operation = Audit.enumOperation.Change OrElse audit.Operation = Audit.enumOperation.New OrElse audit.Operation = Audit.enumOperation.Delete Then
                        bError.SetError("Não definiu o motivo da alteração.", BError.enumErrorType.Validate)
                    End If
                End If
            End If
        End If

        If Not bError.HasErrors Then
            ' Delete and Anull get no after-image, since there is no record left to read.
            If operation = Audit.enumOperation.Change OrElse operation = Audit.enumOperation.New Then
                ' An audit read back has only its keys as text ("[Id:5]|[Line:2]"); the snapshot needs them as keys.
                If Not audit.Keys.Any AndAlso audit.KeysAsString <> String.Empty Then audit.Keys = audit.KeysAsString.Split("|"c).Select(Function(k) k.Trim("["c, "]"c).Split({":"c}, 2)).Select(Function(k) New Configuration.Key(k(0), k(1), GetType(String))).ToList()
                ' The keys rebuilt just above are typed as String, so GetSQLType sends every key
                ' parameter as VarChar.
                audit._PosData = BUtils.Zip(GetData(transaction, userId, configuration, audit))
            End If

            ' The loaded audit keeps its Id, so SetAudit finds the row and updates it
            ' (EditedRecord) instead of inserting a new one.
            Return SetAudit(transaction, userId, audit)
        Else
            Return bError
        End If

    End Function

    ''' <summary>
    ''' Transactional wrapper over the by-Id overload. It commits only when completion produced no
    ''' error.
    ''' </summary>
    Public Shared Function SetPosAudit(connectionString As String,
                                       userId As Integer,
                                       operation As Audit.enumOperation,
                                       configuration As Configuration,
                                       auditId As Integer
                                       ) As BError
        Dim bError As New BError()
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(connectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction

            bError.Merge(SetPosAudit(transaction, userId, operation, configuration, auditId))

            If Not bError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If
        Catch exc As Exception
            transaction?.Rollback()
            bError.SetError(exc)
        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return bError
    End Function

    ''' <summary>
    ''' Completes an in-memory audit, typically one returned by GetPreAudit, and saves it together
    ''' with its Configuration. It always takes the after-snapshot, whatever the operation. The save
    ''' can therefore write AuditLogChanges rows when DetailedChanges is set. An audit with Id 0 is
    ''' inserted as a new row.
    ''' </summary>
    Public Shared Function SetPosAudit(transaction As SqlTransaction, userId As Integer, configuration As Configuration, audit As Audit) As BError
        Dim bError As New BError()

        ' Only Change, Delete and Anull under AskMandatory require a reason. Other operations pass
        ' even with an empty Reason.
        If IsAuditReasonMandatory(audit.Operation, configuration) Then
            If String.IsNullOrEmpty(audit.Reason) Then
                bError.SetError("É obrigatório definir o motivo da alteração.", BError.enumErrorType.Validate)
            End If
        End If

        If Not bError.HasErrors Then
            ' GetData yields an empty string for an empty Query or an empty key list, so the
            ' stored after-image may hold no XML.
            audit._PosData = BUtils.Zip(GetData(transaction, userId, configuration, audit))
            ' Passing the configuration routes through the four-argument SetAudit, which is the
            ' only path that writes detailed field changes.
            Return SetAudit(transaction, userId, audit, configuration)
        Else
            Return bError
        End If

    End Function
    ''' <summary>
    ''' The after-snapshot is read inside this wrapper's own transaction, in the same transaction as
    ''' the save.
    ''' </summary>
    Public Shared Function SetPosAudit(ConnectionString As String, UserId As Integer, Configuration As Configuration, Audit As Audit) As BError
        Dim bError As New BError()
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction

            bError.Merge(SetPosAudit(transaction, UserId, Configuration, Audit))

            If Not bError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If
        Catch exc As Exception
            transaction?.Rollback()
            bError.SetError(exc)
        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return bError
    End Function
    ''' <summary>
    ''' Single-audit save in a private transaction, with no configuration, so no detailed changes
    ''' are written.
    ''' </summary>
    Public Shared Function SetAudit(ConnectionString As String, UserId As Integer, Audit As Audit) As BError
        Dim bError As New BError()
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction

            bError.Merge(SetAudit(transaction, UserId, Audit))

            If Not bError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If
        Catch exc As Exception
            transaction?.Rollback()
            bError.SetError(exc)
        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return bError
    End Function

    ''' <summary>
    ''' Wrapping in a one-item list makes SetAudit take its single-audit branch, which writes back
    ''' the new Id and sets the success result.
    ''' </summary>
    Public Shared Function SetAudit(Transaction As SqlTransaction, UserId As Integer, Audit As Audit, Configuration As Configuration) As BError
        Return SetAudit(Transaction, UserId, (New Audit() {Audit}).ToList, Configuration)
    End Function

    ''' <summary>
    ''' Same single-item wrapping, without a configuration.
    ''' </summary>
    Public Shared Function SetAudit(Transaction As SqlTransaction, UserId As Integer, Audit As Audit) As BError
        Return SetAudit(Transaction, UserId, (New Audit() {Audit}).ToList)
    End Function

    ''' <summary>
    ''' Transactional wrapper for deleting one AuditLog row by Id.
    ''' </summary>
    Public Shared Function DeleteAudit(ConnectionString As String, UserId As Integer, AuditId As Integer) As BError
        Dim bError As New BError()
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction

            bError.Merge(DeleteAudit(transaction, UserId, AuditId))

            If Not bError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If
        Catch exc As Exception
            transaction?.Rollback()
            bError.SetError(exc)
        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return bError
    End Function

    ''' <summary>
    ''' Loads the AuditLog row with the given Id, marks it deleted and sends the change through
    ''' adapters bound to the caller's transaction. It reports DeletedRecord with the Id even when
    ''' no row had that Id. It only touches AuditLog; rows in AuditLogChanges are not removed here.
    ''' </summary>
    Public Shared Function DeleteAudit(Transaction As SqlTransaction, UserId As Integer, AuditId As Integer) As BError
        Dim bError As New BError()

        If Not bError.HasErrors Then
            Try
                Dim strTabela As String = "AuditLog"
                Dim ds As New DataSet
                Dim dataAdaptersDictionary As New Dictionary(Of String, SqlDataAdapter)
                ' Adapters are built from the connection string, so that connection must still
                ' carry its credentials; see the PersistSecurityInfo setting in the wrappers.
                DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, dataAdaptersDictionary, ds, strTabela)

                BDataSet.SetDefaultsBasicos(ds)
                BDataSet.SetNoNulls(ds)
                ds.Tables(strTabela).Columns.Item("Id").ReadOnly = False

                Dim parms As Object() = Nothing
                DBHelper.LimpaParametros(parms)
                DBHelper.AdicionaParametros(parms, "@Id", SqlDbType.Int, AuditId)
                ' This fill runs through the connection string rather than the transaction object.
                DBHelper.FillDataSet(Transaction.Connection.ConnectionString, String.Format("select * from {0} where Id=@Id", strTabela), parms, ds, strTabela)

                If ds.Tables(strTabela).Rows.Count > 0 Then
                    ' Delete only marks the row, and GetChanges below picks it up as a pending
                    ' deletion for the adapter.
                    ds.Tables(strTabela).Rows.Item(0).Delete()
                End If


                ' SqlClient refuses to run a command on a connection with a pending local
                ' transaction unless the command carries that transaction, so every adapter is
                ' bound to it before Update.
                dataAdaptersDictionary.Keys.ToList.ForEach(Sub(k)
                                                               DBHelper.SetDataAdapterTransaction(dataAdaptersDictionary(k), Transaction)
                                                           End Sub)
                Dim changes As DataSet = ds.GetChanges
                ' GetChanges gives Nothing when no row has the Id, and then there is nothing to send.
                If changes IsNot Nothing Then
                    For Each v As String In dataAdaptersDictionary.Keys
                        dataAdaptersDictionary(v).Update(changes)
                    Next
                End If

                ' The Id is echoed back whether or not a row was actually removed.
                bError.SetID(AuditId)
                bError.SetSuccess(BError.enumOperSuccess.DeletedRecord, AuditId)

                Return bError
            Catch exc As Exception
                Throw exc
            End Try
        Else
            Return bError
        End If
    End Function

    ''' <summary>
    ''' Maps a .NET type to the SqlDbType used when typing query parameters, for key values and for
    ''' copied row columns in GetData. Object maps to Udt. Any type not listed throws
    ''' ArgumentOutOfRangeException. This includes Nothing, Char, TimeSpan and nullable types such
    ''' as Integer?, because GetType(Integer?) is not Int32.
    ''' </summary>
    Private Shared Function GetSQLType(sqlType As Type) As SqlDbType
        If sqlType Is GetType(Long) Then
            Return SqlDbType.BigInt
        ElseIf sqlType Is GetType(Byte()) Then
            Return SqlDbType.VarBinary
        ElseIf sqlType Is GetType([Boolean]) Then
            Return SqlDbType.Bit
        ElseIf sqlType Is GetType([String]) Then
            Return SqlDbType.VarChar
        ElseIf sqlType Is GetType(DateTime) Then
            Return SqlDbType.DateTime
        ElseIf sqlType Is GetType([Decimal]) Then
            Return SqlDbType.[Decimal]
        ElseIf sqlType Is GetType([Double]) Then
            Return SqlDbType.[Float]
        ElseIf sqlType Is GetType([Int32]) Then
            Return SqlDbType.Int
        ElseIf sqlType Is GetType([Single]) Then
            Return SqlDbType.[Real]
        ElseIf sqlType Is GetType(Guid) Then
            Return SqlDbType.UniqueIdentifier
        ElseIf sqlType Is GetType([Int16]) Then
            Return SqlDbType.SmallInt
        ElseIf sqlType Is GetType([Byte]) Then
            Return SqlDbType.TinyInt
        ElseIf sqlType Is GetType(Object) Then
            ' Only an exact Object type reaches this branch. Derived types fall through to the
            ' exception.
            Return SqlDbType.Udt
        Else
            ' A key built with the parameterless Key constructor has no Type and ends up here.
            Throw New ArgumentOutOfRangeException("sqlType")
        End If
    End Function
    ''' <summary>
    ''' Runs the snapshot query in a private transaction that is always rolled back. It returns the
    ''' XML text, or an empty string when the inner query fails. It returns Nothing only when the
    ''' connection or transaction cannot be set up, after logging the error.
    ''' </summary>
    Public Shared Function GetData(connectionString As String, userId As Integer, configuration As Configuration, audit As Audit) As String
        Dim xml As String = Nothing
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(connectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction

            xml = GetData(transaction, userId, configuration, audit)

            ' Snapshot reading never writes, so the rollback is the normal ending.
            transaction.Rollback()
        Catch exc As Exception
            transaction?.Rollback()
            ' Errors are logged, not rethrown. Callers receive Nothing and go on to zip it.
            BError.LogSystemError(exc)
        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return xml
    End Function

    ''' <summary>
    ''' Builds a before- or after-image as XML text in two steps. First, when TableName is set, it
    ''' reads the single record identified by the keys and uses all of its columns as parameters.
    ''' Second, it runs the configuration's Query with those parameters, joins the first column of
    ''' every result row into one XML string, and re-serializes it as UTF-8 with a declaration. Any
    ''' failure is logged and gives an empty string.
    ''' </summary>
    Private Shared Function GetData(transaction As SqlTransaction, userId As Integer, configuration As Configuration, audit As Audit) As String
        ' Without a query there is nothing to run, and without keys the record cannot be
        ' identified. Either way the image is empty.
        If String.IsNullOrEmpty(configuration.Query) OrElse Not audit.Keys.Any Then
            Return String.Empty
        Else
            Try

                Dim parameters As Object() = Nothing
                DBHelper.LimpaParametros(parameters)
                Dim dsDados As New DataSet()
                ' Initially the parameters are only the audit's keys, each typed through
                ' GetSQLType from Key.Type.
                parameters = GetParametrosBaseDeDados(audit, parameters)

                ' TableName is optional. Without it the query receives only the key parameters.
                If Not String.IsNullOrEmpty(configuration.TableName) Then
                    Dim q As New Text.StringBuilder()

                    q.Append("select ")
                    q.Append("	* ")
                    q.Append("from ")
                    q.AppendFormat("	{0} ", configuration.TableName)
                    q.Append("where ")
                    ' Key names serve as both column names and parameter names. For example, table
                    ' Orders with keys Doc and Line gives "select * from Orders where Doc=@Doc and
                    ' Line=@Line".
                    q.AppendFormat("	{0} ", String.Join(" and ", audit.Keys.Select(Function(k) String.Format("{0}=@{0}", k.Name))))

                    DBHelper.FillDataSet(transaction, q.ToString, parameters, dsDados, configuration.TableName)

                    ' Only an exact single-row match replaces the parameters. Zero or several rows
                    ' leave the key parameters in place for the query.
                    If dsDados.Tables(configuration.TableName).Rows.Count = 1 Then
                        DBHelper.LimpaParametros(parameters)
                        dsDados.Tables(configuration.TableName).Select.ToList.ForEach(Sub(r)
                                                                                          For Each c As DataColumn In dsDados.Tables(configuration.TableName).Columns
                                                                                              ' Every column of the record becomes a parameter
                                                                                              ' named after it, holding its value, DBNull
                                                                                              ' included. A column whose type GetSQLType does not
                                                                                              ' map, such as TimeSpan, throws and the whole image
                                                                                              ' becomes an empty string.
                                                                                              DBHelper.AdicionaParametros(parameters, c.ColumnName, GetSQLType(c.DataType), r(c.ColumnName))
                                                                                          Next
                                                                                      End Sub
                                                                       )
                    End If
                End If

                ' A fresh DataSet keeps the query results from being filled into the table already
                ' holding the record when the two share a table name.
                dsDados.Dispose()
                dsDados = New DataSet

                Dim tabelaName As String = configuration.TableName
                ' The name only labels the filled table; the read below uses Tables(0).
                If String.IsNullOrEmpty(tabelaName) Then tabelaName = "Tabela"

                DBHelper.FillDataSet(transaction, configuration.Query, parameters, dsDados, tabelaName)

                Dim sb As New StringBuilder()
                ' The first column of all rows is joined in order, so XML text split across
                ' several rows, as long FOR XML results can be, is reassembled.
                dsDados.Tables(0).AsEnumerable().ToList.ForEach(Function(r) sb.Append(r(0)))

                dsDados.Dispose()

                Dim doc As New Xml.XmlDocument(New Xml.NameTable)
                Dim ms As New IO.MemoryStream
                ' An empty result or text that is not well-formed XML throws here, and the Catch
                ' then returns an empty string.
                doc.Load(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(sb.ToString)))

                Dim xmlDeclaration As Xml.XmlDeclaration = doc.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
                Dim root As Xml.XmlElement = doc.DocumentElement

                ' The declaration is placed before the root element so the saved text starts with
                ' it.
                doc.InsertBefore(xmlDeclaration, root)
                doc.Normalize()

                ' UTF8Encoding(False) writes no byte-order mark, so the decoded string does not
                ' start with an invisible BOM character before the declaration.
                Dim writer As New IO.StreamWriter(ms, New System.Text.UTF8Encoding(False))
                doc.Save(writer)
                writer.Close()

                Return System.Text.Encoding.UTF8.GetString(ms.ToArray())

            Catch exc As Exception
                BError.LogSystemError(exc)
                Return String.Empty
            End Try
        End If
    End Function

    ''' <summary>
    ''' Appends one parameter per key, named by Key.Name, typed by Key.Type and holding Key.Value,
    ''' and returns the parameter array for the caller to use.
    ''' </summary>
    Private Shared Function GetParametrosBaseDeDados(audit As Audit, parms As Object()) As Object()
        audit.Keys.ToList.ForEach(Sub(k)
                                      DBHelper.AdicionaParametros(parms, k.Name, GetSQLType(k.Type), k.Value)
                                  End Sub
                                 )
        Return parms
    End Function

    ''' <summary>
    ''' Exact lookup of the active configuration for one module name and entry. AllowEmptyFilter is
    ''' False, so empty names match only rows whose names are empty too, and do not match
    ''' everything. Returns Nothing when none matches, and the first by Description when several do.
    ''' </summary>
    Public Shared Function GetConfiguration(ConnectionString As String, UserId As Integer, ModuleName As String, ModuleEntry As String) As Configuration
        Return GetConfigurations(ConnectionString, UserId, New Configuration.Filter() With {.ModuleName = ModuleName, .ModuleEntry = ModuleEntry, .Active = True, .AllowEmptyFilter = False}).FirstOrDefault
    End Function
    ''' <summary>
    ''' Same lookup inside the caller's transaction.
    ''' </summary>
    Public Shared Function GetConfiguration(Transaction As SqlTransaction, UserId As Integer, ModuleName As String, ModuleEntry As String) As Configuration
        Return GetConfigurations(Transaction, UserId, New Configuration.Filter() With {.ModuleName = ModuleName, .ModuleEntry = ModuleEntry, .Active = True, .AllowEmptyFilter = False}).FirstOrDefault
    End Function
    ''' <summary>
    ''' Read-only wrapper: it rolls back after reading and rethrows failures.
    ''' </summary>
    Public Shared Function GetConfigurations(ConnectionString As String, UserId As Integer, Filter As Configuration.Filter) As List(Of Configuration)
        Dim configurations As List(Of Configuration) = Nothing
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction
            configurations = GetConfigurations(transaction, UserId, Filter)

            transaction.Rollback()
        Catch exc As Exception
            transaction?.Rollback()
            Throw
        Finally
            connection.Close()
            transaction = Nothing
        End Try
        Return configurations
    End Function

    ''' <summary>
    ''' Lists configurations. An empty ModuleName or ModuleEntry matches every row only when
    ''' AllowEmptyFilter is on, which is the Filter default. Active=Nothing drops the Active test,
    ''' and OnlyWithLog keeps only modules with at least one AuditLog row. Results are ordered by
    ''' Description, and no match gives an empty list, not Nothing.
    ''' </summary>
    Public Shared Function GetConfigurations(Transaction As SqlTransaction, UserId As Integer, Filter As Configuration.Filter) As List(Of Configuration)
        Dim configurations As List(Of Configuration)
        Dim ds As New DataSet
        Try
            Dim strTabela As String = "AuditLogConfiguration"
            Dim parms As Object() = Nothing

            DBHelper.LimpaParametros(parms)
            ' Nothing becomes an empty string so the "=''" tests in the query can switch the
            ' condition off.
            DBHelper.AdicionaParametros(parms, "@ModuleName", SqlDbType.VarChar, IIf(Filter.ModuleName Is Nothing, String.Empty, Filter.ModuleName))
            DBHelper.AdicionaParametros(parms, "@ModuleEntry", SqlDbType.VarChar, IIf(Filter.ModuleEntry Is Nothing, String.Empty, Filter.ModuleEntry))
            DBHelper.AdicionaParametros(parms, "@AllowEmptyFilter", SqlDbType.Bit, Filter.AllowEmptyFilter)
            ' The parameter and its condition are added together below. Adding one without the
            ' other would break the query.
            If Filter.Active.HasValue Then
                DBHelper.AdicionaParametros(parms, "@Active", SqlDbType.Bit, Filter.Active.Value)
            End If
            DBHelper.AdicionaParametros(parms, "@OnlyWithLog", SqlDbType.Bit, Filter.OnlyWithLog)

            Dim sql As New Text.StringBuilder

            sql.Append("select ")
            sql.Append("	* ")
            sql.Append("from  ")
            sql.AppendFormat("	{0} T ", strTabela)
            sql.Append("where ")
            ' Example: @ModuleName '' with @AllowEmptyFilter 0 matches only rows whose ModuleName
            ' is an empty string.
            sql.Append("	(ModuleName=@ModuleName or (@ModuleName='' and @AllowEmptyFilter=1)) ")
            sql.Append("	and (ModuleEntry=@ModuleEntry or (@ModuleEntry='' and @AllowEmptyFilter=1)) ")
            If Filter.Active.HasValue Then
                sql.Append("	and (Active=@Active) ")
            End If
            ' The alias T ties the EXISTS check to the current configuration's module name and
            ' entry.
            sql.Append("	and (@OnlyWithLog=0 or exists (select 1 from AuditLog where ModuleName=T.ModuleName and ModuleEntry=T.ModuleEntry)) ")
            sql.Append("order by ")
            sql.Append("  Description ")

            DBHelper.FillDataSet(Transaction, sql.ToString, parms, ds, strTabela)

            ' The integer ReasonInput column is cast to the enum without validation, so a stored
            ' value outside 1 to 3 keeps its number. Null values in any mapped column make CType
            ' throw.
            configurations = ds.Tables(strTabela).Select.Select(Function(CurrentRow)
                                                                    Return New Configuration() With {.Description = CType(CurrentRow.Item("Description"), String),
                                                                                                     .SearchPrefix = CType(CurrentRow.Item("SearchPrefix"), String),
                                                                                                     .ModuleName = CType(CurrentRow.Item("ModuleName"), String),
                                                                                                     .ModuleEntry = CType(CurrentRow.Item("ModuleEntry"), String),
                                                                                                     .TableName = CType(CurrentRow.Item("TableName"), String),
                                                                                                     .Query = CType(CurrentRow.Item("Query"), String),
                                                                                                     .ReasonInput = CType(CurrentRow.Item("ReasonInput"), Configuration.enumReasonInput),
                                                                                                     .LogAccesses = CType(CurrentRow.Item("LogAccesses"), Boolean),
                                                                                                     .Active = CType(CurrentRow.Item("Active"), Boolean),
                                                                                                     .DetailedChanges = CType(CurrentRow.Item("DetailedChanges"), Boolean)
                                                                        }
                                                                End Function).ToList
        Catch exc As Exception
            Throw New BErrorException(exc)
        End Try

        Return configurations
    End Function
    ''' <summary>
    ''' Transactional wrapper; the inner upsert is private, so this is the only way to save a
    ''' configuration.
    ''' </summary>
    Public Shared Function SetConfiguration(ConnectionString As String, UserId As Integer, Configuration As Configuration) As BError
        Dim bError As New BError()
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction

            bError.Merge(SetConfiguration(transaction, UserId, Configuration))

            If Not bError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If
        Catch exc As Exception
            transaction?.Rollback()
            bError.SetError(exc)
        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return bError
    End Function
    ''' <summary>
    ''' Upserts one AuditLogConfiguration row keyed by ModuleName and ModuleEntry. It adds a new row
    ''' when none matches and edits the first match otherwise. It reports CreatedRecord or
    ''' EditedRecord without an Id.
    ''' </summary>
    Private Shared Function SetConfiguration(transaction As SqlTransaction, userId As Integer, configuration As Configuration) As BError
        Dim bError As New BError()

        If Not bError.HasErrors Then
            Try
                Dim strTabela As String = "AuditLogConfiguration"
                Dim ds As New DataSet
                Dim dataAdaptersDictionary As New Dictionary(Of String, SqlDataAdapter)
                DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, dataAdaptersDictionary, ds, strTabela)

                BDataSet.SetDefaultsBasicos(ds)
                BDataSet.SetNoNulls(ds)

                Dim parms As Object() = Nothing
                DBHelper.LimpaParametros(parms)
                DBHelper.AdicionaParametros(parms, "@ModuleName", SqlDbType.VarChar, configuration.ModuleName)
                DBHelper.AdicionaParametros(parms, "@ModuleEntry", SqlDbType.VarChar, configuration.ModuleEntry)

                ' The fill uses the connection string; the adapters get the transaction only just
                ' before Update.
                DBHelper.FillDataSet(transaction.Connection.ConnectionString, String.Format("select * from {0} where ModuleName=@ModuleName and ModuleEntry=@ModuleEntry", strTabela), parms, ds, strTabela)

                ' The DataSet holds only this table, so Tables(0) is the same table as the named
                ' one.
                Dim isInsert As Boolean = ds.Tables(0).Rows.Count = 0
                Dim rowConfig As DataRow = Nothing
                If isInsert Then
                    rowConfig = ds.Tables(strTabela).NewRow
                Else
                    rowConfig = ds.Tables(strTabela).Rows.Item(0)
                End If

                ' Every value, including the enum and the Booleans, goes through BUtils.ACStr
                ' before being stored.
                rowConfig.Item("Description") = BUtils.ACStr(configuration.Description)
                rowConfig.Item("ModuleName") = BUtils.ACStr(configuration.ModuleName)
                rowConfig.Item("ModuleEntry") = BUtils.ACStr(configuration.ModuleEntry)
                rowConfig.Item("TableName") = BUtils.ACStr(configuration.TableName)
                rowConfig.Item("Query") = BUtils.ACStr(configuration.Query)
                rowConfig.Item("ReasonInput") = BUtils.ACStr(configuration.ReasonInput)
                rowConfig.Item("Active") = BUtils.ACStr(configuration.Active)
                rowConfig.Item("LogAccesses") = BUtils.ACStr(configuration.LogAccesses)
                rowConfig.Item("SearchPrefix") = BUtils.ACStr(configuration.SearchPrefix)
                rowConfig.Item("DetailedChanges") = BUtils.ACStr(configuration.DetailedChanges)

                If isInsert Then
                    ds.Tables(strTabela).Rows.Add(rowConfig)
                Else
                    ds.Tables(strTabela).Rows.Item(0).ItemArray = rowConfig.ItemArray
                End If

                dataAdaptersDictionary.Keys.ToList.ForEach(Sub(k)
                                                               DBHelper.SetDataAdapterTransaction(dataAdaptersDictionary(k), transaction)
                                                           End Sub)
                ' GetChanges returns only the added or modified row, which is then sent through
                ' each adapter bound to the transaction.
                Dim changes As DataSet = ds.GetChanges()
                For Each v As String In dataAdaptersDictionary.Keys
                    dataAdaptersDictionary(v).Update(changes)
                Next

                ' The result is chosen from whether a matching row existed before the save.
                If isInsert Then
                    bError.SetSuccess(BError.enumOperSuccess.CreatedRecord)
                Else
                    bError.SetSuccess(BError.enumOperSuccess.EditedRecord)
                End If

                Return bError
            Catch exc As Exception
                Throw exc
            End Try
        Else
            Return bError
        End If
    End Function

    ''' <summary>Grava um Audit</summary>
    ''' <param name="ConnectionString">Connection string</param>
    ''' <param name="UserId">Id do Utilizador</param>
    ''' <param name="Configuration">Configuração da Auditoria</param>
    ''' <param name="Audits">Lista de Audit a gravar.
    ''' Se for uma inserção, então não pode ter Id, se for uma alteração ou delete, então tem que ter Id
    ''' </param>
    Public Shared Function SetAudit(ConnectionString As String, UserId As Integer, Configuration As Configuration, Audits As List(Of Audit)) As BError
        ' Commits only when saving the whole list raised no error. The configuration is passed on,
        ' so a single audit can also get detailed change rows.
        Dim bError As New BError()
        Dim connectionStringBuilder As New SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(connectionStringBuilder.ConnectionString)
            connection.Open()
            transaction = connection.BeginTransaction

            ' Exceptions from the save land in the Catch below and roll back every audit in the
            ' list.
            bError.Merge(SetAudit(transaction, UserId, Audits, Configuration))

            If Not bError.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If
        Catch exc As Exception
            transaction?.Rollback()
            bError.SetError(exc)
        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return bError
    End Function

    ''' <summary>Grava um Audit</summary>
    ''' <param name="Transaction">Transação aberta</param>
    ''' <param name="UserId">Id do Utilizador</param>
    ''' <param name="Audits">Lista de Audit a gravar.
    ''' Se for uma inserção, então não pode ter Id, se for uma alteração ou delete, então tem que ter Id
    ''' </param>
    Public Shared Function SetAudit(Transaction As SqlTransaction, UserId As Integer, Audits As List(Of Audit)) As BError
        ' Passing Nothing as configuration skips the detailed-changes step.
        Return SetAudit(Transaction, UserId, Audits, Nothing)
    End Function

    ''' <summary>
    ''' Core save. It loads the existing AuditLog rows for the given Ids, adds or edits one row per
    ''' audit, and sends all changes in the caller's transaction. For a single audit it also stores
    ''' the new identity in the audit, writes AuditLogChanges rows when the configuration asks for
    ''' detailed changes, and sets the Id and the success result.
    ''' </summary>
    Public Shared Function SetAudit(Transaction As SqlTransaction,
                                    UserId As Integer,
                                    Audits As List(Of Audit),
                                    AuditConfiguration As Configuration
                                    ) As BError
        Dim bError As New BError()

        If Not bError.HasErrors Then
            Dim strTabela As String = "AuditLog"
            Dim ds As New DataSet
            Dim dataAdapters As New Dictionary(Of String, SqlDataAdapter)
            ' The adapters come from the connection string, which therefore needs its credentials
            ' intact.
            DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, dataAdapters, ds, strTabela)

            Dim dataAdaptersLogChanges As New Dictionary(Of String, SqlDataAdapter)
            Dim dsLog As New DataSet
            Const strLogChangesTable As String = "AuditLogChanges"
            ' A second adapter set serves the field-level AuditLogChanges table.
            DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, dataAdaptersLogChanges, dsLog, strLogChangesTable)

            BDataSet.SetDefaultsBasicos(ds)
            BDataSet.SetNoNulls(ds)
            ds.Tables(strTabela).Columns.Item("Id").ReadOnly = False

            ' Distinct Ids feed the IN list. For example, audits with Ids 0, 12 and 12 give "in
            ' (0, 12)".
            Dim filteredIdList = (From a As Audit In Audits
                                  Select a.Id).Distinct.ToList()

            ' An empty list would produce "in ()", which is invalid SQL. The Id -1 keeps the query
            ' valid and matches nothing.
            If Not filteredIdList.Any() Then
                filteredIdList.Add(-1)
            End If

            ' The Ids are integers, so joining them into the text cannot break the query.
            DBHelper.FillDataSet(Transaction.Connection.ConnectionString, String.Format("select * from {0} where Id in ({1})", strTabela, String.Join(", ", filteredIdList)), ds, strTabela)

            DBHelper.FillDataSet(Transaction.Connection.ConnectionString, String.Format("select * from {0} where AuditLogId in ({1})", strLogChangesTable, String.Join(", ", filteredIdList)), dsLog, strLogChangesTable)

            Dim isInsert As Boolean = False
            For Each a As Audit In Audits
                ' An audit is inserted when its Id is 0 or no loaded row has that Id. For example,
                ' Id 12 with no stored row becomes a fresh insert with a new identity. isInsert
                ' keeps the last audit's value after the loop, and the single-audit block below
                ' relies on that.
                isInsert = ds.Tables(strTabela).Select(String.Format("Id={0}", a.Id)).Length = 0 OrElse a.Id = 0
                Try
                    Dim rowAudit As DataRow = Nothing
                    If isInsert Then
                        rowAudit = ds.Tables(strTabela).NewRow
                        ' Machine, domain, account and IP are captured only on insert, so later
                        ' updates keep the values of the process that first wrote the row.
                        rowAudit.Item("MachineName") = System.Environment.MachineName
                        rowAudit.Item("DomainName") = System.Environment.UserDomainName
                        rowAudit.Item("UserAccount") = System.Environment.UserName
                        rowAudit.Item("IP") = GetIP()
                    Else
                        rowAudit = ds.Tables(strTabela).Select(String.Format("Id={0}", a.Id))(0)
                    End If
                    ' Date, module and user come from the Audit as stamped by the pre-audit step,
                    ' not from the current moment.
                    rowAudit.Item("Date") = a.Date
                    rowAudit.Item("ModuleName") = a.ModuleName
                    rowAudit.Item("ModuleEntry") = a.ModuleEntry
                    rowAudit.Item("Operation") = CInt(a.Operation)
                    rowAudit.Item("UserId") = a.UserId
                    rowAudit.Item("Keys") = a.KeysAsString
                    ' The snapshots are stored exactly as the zipped bytes held by the Audit.
                    rowAudit.Item("PreXML") = a._PreData
                    rowAudit.Item("PosXML") = a._PosData
                    rowAudit.Item("Reason") = a.Reason
                    rowAudit.Item("Mode") = CInt(a.Mode)

                    If isInsert Then
                        ds.Tables(strTabela).Rows.Add(rowAudit)
                    Else
                        ds.Tables(strTabela).Select(String.Format("Id={0}", a.Id))(0).ItemArray = rowAudit.ItemArray
                    End If
                Catch exc As Exception
                    ' The error is logged, the Id of an unsaved insert is cleared, and the
                    ' exception is rethrown, so the wrapper's rollback drops the whole batch.
                    BError.LogSystemError(exc)

                    If isInsert Then
                        a._Id = 0
                    End If

                    Throw exc
                Finally
                    If isInsert AndAlso bError.HasErrors Then
                        a._Id = 0
                    End If
                End Try
            Next

            dataAdapters.Keys.ToList.ForEach(Sub(k)
                                                 DBHelper.SetDataAdapterTransaction(dataAdapters(k), Transaction)
                                             End Sub)
            ' GetChanges collects every added and edited row, so the whole list is sent in one
            ' Update per adapter.
            Dim changes As DataSet = ds.GetChanges()
            For Each v As String In dataAdapters.Keys
                dataAdapters(v).Update(changes)
            Next

            ' Id write-back, detailed changes and the success result apply only when exactly one
            ' audit was saved.
            If Audits.Count = 1 Then
                If isInsert Then
                    ' SELECT @@IDENTITY on the same transaction returns the last identity value
                    ' the session generated, read right after the single insert.
                    Audits.Item(0)._Id = CType(DBHelper.ExecuteScalar(Transaction, "SELECT @@IDENTITY"), Integer)
                End If

                ' Detailed rows are written only when the configuration asks for them and at least
                ' one snapshot holds data.
                If AuditConfiguration IsNot Nothing AndAlso AuditConfiguration.DetailedChanges Then
                    If (Audits.Item(0)._PreData IsNot Nothing AndAlso Audits.Item(0)._PreData.Length > 0) OrElse (Audits.Item(0)._PosData IsNot Nothing AndAlso Audits.Item(0)._PosData.Length > 0) Then
                        ' Rows.Clear removes the loaded rows from memory without marking them
                        ' deleted. Existing AuditLogChanges rows in the database stay, and only
                        ' the new rows below are sent.
                        dsLog.Tables(strLogChangesTable).Rows.Clear()
                        ' Only New, Change and Delete audits produce change rows, so other
                        ' operations write nothing here even with DetailedChanges on.
                        Dim auditChangesList = AuditChanges.GetAuditChanges(New List(Of Audit) From {Audits.Item(0)})
                        If auditChangesList IsNot Nothing AndAlso auditChangesList.Count > 0 Then
                            ' Every entry carries the same audit Id, so the stable OrderBy keeps
                            ' the order produced by GetAuditChanges.
                            auditChangesList.OrderBy(Function(r) r.Id).ToList.
                                             ForEach(Sub(changesRow)
                                                         Dim rowInsert As DataRow = dsLog.Tables(strLogChangesTable).NewRow
                                                         rowInsert.Item("AuditLogId") = Audits.Item(0).Id
                                                         rowInsert.Item("TableName") = changesRow._Table
                                                         rowInsert.Item("Field") = changesRow.Field
                                                         rowInsert.Item("Pre") = changesRow.Pre
                                                         rowInsert.Item("Post") = changesRow.Post
                                                         dsLog.Tables(strLogChangesTable).Rows.Add(rowInsert)
                                                     End Sub)
                        End If
                        ' GetChanges returns Nothing when no row was added, and then no update is
                        ' sent.
                        Dim logChangesDsForUpd As DataSet = dsLog.GetChanges()
                        If logChangesDsForUpd IsNot Nothing Then
                            dataAdaptersLogChanges.Keys.ToList.ForEach(Sub(k)
                                                                           DBHelper.SetDataAdapterTransaction(dataAdaptersLogChanges(k), Transaction)
                                                                           dataAdaptersLogChanges.Item(k).Update(logChangesDsForUpd)
                                                                       End Sub)
                        End If
                    End If
                End If
                ' The reported Id is the new identity on insert, or the unchanged Id on update.
                bError.SetID(Audits.Item(0).Id)
                If isInsert Then
                    bError.SetSuccess(BError.enumOperSuccess.CreatedRecord, Audits.Item(0).Id)
                Else
                    bError.SetSuccess(BError.enumOperSuccess.EditedRecord, Audits.Item(0).Id)
                End If
            End If

            Return bError
        Else
            Return bError
        End If


    End Function


#Region "Auditoria automática de Tipo Notify (envio de notificações.."
    ''' <summary>
    ''' Wraps one notification in a one-entry dictionary keyed by its key list, so it goes through
    ''' the same batch path.
    ''' </summary>
    Public Shared Function SetAuditLogTipoNotificacao(conexaoString As String, utilizadorId As Integer, nomeModulo As String, parEntrada As String, chaves As List(Of Configuration.Key), notificacao As Notifications.Notification) As BError
        Dim notificacaoDic As New Dictionary(Of List(Of Configuration.Key), Notifications.Notification)
        notificacaoDic.Add(chaves, notificacao)
        Return SetAuditLogsTipoNotificacao(conexaoString, utilizadorId, nomeModulo, parEntrada, notificacaoDic)
    End Function


    ''' <summary>
    ''' Função que cria o Audit do tipo Notify para todos os elementos existentes que irão ter notificações e atualiza em bd
    ''' </summary>
    Public Shared Function SetAuditLogsTipoNotificacao(conexaoString As String, utilizadorId As Integer, nomeModulo As String, parEntrada As String, dicionarioIdsNotificacao As Dictionary(Of List(Of Configuration.Key), Notifications.Notification)) As BError
        ' Configuração do módulo que possui o Audit
        Dim auditLogConfig As Configuration = AuditLog.GetConfiguration(conexaoString, utilizadorId, nomeModulo, parEntrada)

        ' Lista de novos audits que irão conter o tipo Notify que será atualizada em bd
        Dim auditList As New List(Of Audit)

        ' Para cada Id que vai possuir notificações é criado um Audit de acordo com o tipo
        For Each constAtoKeyValue In dicionarioIdsNotificacao
            ' The reason text is a "Para:" line with the recipients' emails joined by ";", a blank
            ' line, and the message converted from HTML to plain text.
            Dim msgAudit As New StringBuilder()
            msgAudit.AppendLine(String.Format("Para: {0}", String.Join(";", constAtoKeyValue.Value.Destinataries.Select(Function(d) d.Email).ToList())))
            msgAudit.AppendLine()
            msgAudit.AppendLine(DevExpressTools.HtmlParaTextoSimples(constAtoKeyValue.Value.Message))

            ' An active configuration must exist for the module, because the Audit constructor
            ' reads its ModuleName and ModuleEntry. The timestamp is fetched from the database
            ' once per notification. Notify is not a record-changing operation, so no snapshot is
            ' taken.
            Dim auditNotificacao = New Audit(utilizadorId, auditLogConfig, BUtils.GetDataHoraAtual(conexaoString)) With {
                                        .Keys = constAtoKeyValue.Key,
                                        .Mode = Audit.enumMode.Auto,
                                        .Operation = Audit.enumOperation.Notify,
                                        .Reason = msgAudit.ToString()
                                        }
            auditList.Add(auditNotificacao)
        Next

        ' Atualiza em bd a lista de audit tipo Notify
        ' All audits are saved in one transaction. With more than one, the returned BError carries
        ' no Id or success result.
        Return AuditLog.SetAudit(conexaoString, utilizadorId, auditLogConfig, auditList)
    End Function
#End Region

    ''' <summary>
    ''' One AuditLogConfiguration row. It names the table and query used for snapshots, how the
    ''' reason is asked for, and whether field-level changes are logged.
    ''' </summary>
    Public Class Configuration
        ''' <summary>
        ''' Stored as an integer in the ReasonInput column.
        ''' </summary>
        Public Enum enumReasonInput As Integer
            AskNotMandatory = 1
            AskMandatory = 2
            NotAsk = 3
        End Enum

#Region "Constructor"
        Public Sub New()
        End Sub
#End Region

#Region "Properties"
        Public Property Description As String = String.Empty
        Public Property ModuleName As String = String.Empty
        Public Property ModuleEntry As String = String.Empty
        ''' <summary>
        ''' Optional table whose single keyed record supplies the query's parameters in GetData.
        ''' </summary>
        Public Property TableName As String = String.Empty
        Public Property Query As String = String.Empty
        ''' <summary>
        ''' The default makes a reason mandatory for Change, Delete and Anull until configured
        ''' otherwise.
        ''' </summary>
        Public Property ReasonInput As enumReasonInput = enumReasonInput.AskMandatory
        Public Property LogAccesses As Boolean = False
        Public Property Active As Boolean = True
        Public Property SearchPrefix As String = String.Empty
        ''' <summary>
        ''' When True, a single-audit save through a Configuration also writes one AuditLogChanges
        ''' row per changed field.
        ''' </summary>
        Public Property DetailedChanges As Boolean = False

#End Region

#Region "Complex Properties"
        ''' <summary>
        ''' Selection criteria for GetConfigurations. With the defaults it lists all active
        ''' configurations.
        ''' </summary>
        Public Class Filter
            Public Sub New()
            End Sub

#Region "Properties"
            Public Property ModuleName As String = String.Empty
            Public Property ModuleEntry As String = String.Empty
            ''' <summary>
            ''' Set to Nothing to include inactive configurations as well.
            ''' </summary>
            Public Property Active As Boolean? = True

            Public Property OnlyWithLog As Boolean = False
            ''' <summary>
            ''' Friend, so code outside this assembly always gets the True default, where empty
            ''' names match every row.
            ''' </summary>
            Friend Property AllowEmptyFilter As Boolean = True

#End Region
        End Class

        ''' <summary>
        ''' One key column of the audited record. Name is used as column name, parameter name and
        ''' label in the key text. Type selects the SqlDbType through GetSQLType. The parameterless
        ''' constructor leaves Type as Nothing, which GetSQLType rejects.
        ''' </summary>
        Public Class Key
            Public Sub New()
            End Sub
            Public Sub New(name As String, value As Object, type As Type)
                Me.Name = name
                Me.Value = value
                Me.Type = type
            End Sub

            ''' <summary>
            ''' Appears verbatim in SQL text built by GetData, so it must be a plain column name.
            ''' </summary>
            Public Property Name As String = String.Empty
            Public Property Value As Object
            ''' <summary>
            ''' Must be one of the types GetSQLType maps whenever the key reaches GetData.
            ''' </summary>
            Public Property Type As Type
        End Class

#End Region

    End Class

    ''' <summary>
    ''' One AuditLog row. Identity, user, module, machine data and snapshots are set through Friend
    ''' members by this assembly's load and save code and are read-only to other callers. Operation,
    ''' Keys, Reason and Mode stay settable.
    ''' </summary>
    Public Class Audit
        Public Enum enumMode
            Manual = 1
            Auto = 2
        End Enum

        ''' <summary>
        ''' Stored as integers in the Operation column. Change, Delete and Anull drive snapshot and
        ''' reason rules throughout this class.
        ''' </summary>
        Public Enum enumOperation As Integer
            [New] = 1
            Change = 2
            Delete = 3
            View = 4
            Print = 5
            Anull = 6
            Search = 7
            Warning = 8
            Notify = 9
            Validate = 10
            Result = 11 '[COVID19]
            Login = 12
            Invalidate = 13
            Segregate = 14
            Logout = 15
            RGPDAccept = 16
            RGPDExport = 17
            RGPDForget = 18
            RGPDAsk = 19
            ''' <summary>
            ''' Open is the default Operation of a new Audit.
            ''' </summary>
            Open = 99
        End Enum

#Region "Constructor"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Uses the local clock (Now) for the timestamp. The overload below accepts a time, for
        ''' example one read from the database.
        ''' </summary>
        Public Sub New(UserId As Integer, Configuration As Configuration)
            _Date = Now
            _UserId = UserId
            _ModuleName = Configuration.ModuleName
            _ModuleEntry = Configuration.ModuleEntry

            _PreData = New Byte() {}
            _PosData = New Byte() {}
        End Sub

        ''' <summary>
        ''' Same as above, with the timestamp supplied by the caller.
        ''' </summary>
        Public Sub New(UserId As Integer, Configuration As Configuration, data As DateTime)
            _Date = data
            _UserId = UserId
            _ModuleName = Configuration.ModuleName
            _ModuleEntry = Configuration.ModuleEntry

            _PreData = New Byte() {}
            _PosData = New Byte() {}
        End Sub
        ''' <summary>
        ''' Copies every field except Id, so saving the copy inserts a new row. The Keys list is
        ''' shared by reference with the source.
        ''' </summary>
        Public Sub New(audit As Audit)
            MyBase.New()

            With Me
                ._UserId = audit.UserId
                ._UserName = audit.UserName
                ._Date = audit.Date
                ._ModuleName = audit.ModuleName
                ._ModuleEntry = audit.ModuleEntry
                .Operation = audit.Operation
                ._MachineName = audit.MachineName
                ._DomainName = audit.DomainName
                ._UserAccount = audit.UserAccount
                ._IP = audit.IP
                ._KeysAsString = audit.KeysAsString
                ' The same List instance is assigned, so changes to the keys of one audit show in
                ' the other.
                .Keys = audit.Keys
                .Reason = audit.Reason
                .Mode = audit.Mode
                ._PreData = audit._PreData
                ._PosData = audit._PosData
                ' Reading audit.Changes builds and caches the source's change set before it is
                ' copied.
                ._Changes = audit.Changes
            End With

        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' 0 means "not yet saved"; SetAudit treats it as an insert.
        ''' </summary>
        Friend Property _Id As Integer = 0
        Public ReadOnly Property Id As Integer
            Get
                Return _Id
            End Get
        End Property

        Friend Property _UserId As Integer = 0
        Public ReadOnly Property UserId As Integer
            Get
                Return _UserId
            End Get
        End Property

        Friend Property _UserName As String
        Public ReadOnly Property UserName As String
            Get
                Return _UserName
            End Get
        End Property

        ''' <summary>
        ''' The default is the local clock. Both the pre-audit steps and loading overwrite it.
        ''' </summary>
        Friend Property _Date As DateTime = Now
        Public ReadOnly Property [Date] As DateTime
            Get
                Return _Date
            End Get
        End Property

        Friend Property _ModuleName As String = String.Empty
        Public ReadOnly Property ModuleName As String
            Get
                Return _ModuleName
            End Get
        End Property

        Friend Property _ModuleEntry As String = String.Empty
        Public ReadOnly Property ModuleEntry As String
            Get
                Return _ModuleEntry
            End Get
        End Property

        ''' <summary>
        ''' Settable so callers can choose the operation before the pre-audit step.
        ''' </summary>
        Public Property Operation As enumOperation = enumOperation.Open

        Friend Property _MachineName As String = String.Empty
        Public ReadOnly Property MachineName As String
            Get
                Return _MachineName
            End Get
        End Property

        Friend Property _DomainName As String = String.Empty
        Public ReadOnly Property DomainName As String
            Get
                Return _DomainName
            End Get
        End Property

        Friend Property _UserAccount As String = String.Empty
        Public ReadOnly Property UserAccount As String
            Get
                Return _UserAccount
            End Get
        End Property

        Friend Property _IP As String = String.Empty
        Public ReadOnly Property IP As String
            Get
                Return _IP
            End Get
        End Property

        ''' <summary>
        ''' Holds the stored key text. Loaded audits have an empty Keys list and rely on it.
        ''' </summary>
        Friend Property _KeysAsString As String = String.Empty
        Public ReadOnly Property KeysAsString As String
            Get
                ' Live keys win over the stored text. For example, keys Doc=7 give "[Doc:7]" even
                ' if _KeysAsString holds something else.
                If Keys IsNot Nothing AndAlso (Keys.Any) Then
                    Return GetKeys(Keys)
                Else
                    Return _KeysAsString
                End If
            End Get
        End Property

        Public Property Keys As List(Of Configuration.Key) = New List(Of Configuration.Key)

        Public Property Reason As String = String.Empty

        Public Property Mode As enumMode = enumMode.Manual

        ''' <summary>
        ''' Zipped snapshot bytes. PreData unzips them again on every read, without caching.
        ''' </summary>
        Friend Property _PreData As Byte() = New Byte() {}
        ''' <summary>
        ''' Each call runs BUtils.Unzip over the bytes. Changes reads it once per build.
        ''' </summary>
        Public ReadOnly Property PreData As String
            Get
                Return BUtils.Unzip(_PreData)
            End Get
        End Property

        Friend Property _PosData As Byte() = New Byte() {}
        Public ReadOnly Property PosData As String
            Get
                Return BUtils.Unzip(_PosData)
            End Get
        End Property

        ''' <summary>
        ''' Built lazily on first read and cached. Every snapshot table must have a NodeKey column.
        ''' On failure the error is logged and the partly filled DataSet is cached and returned.
        ''' </summary>
        Private Property _Changes As DataSet = Nothing
        Public ReadOnly Property Changes As DataSet
            Get
                If _Changes Is Nothing Then
                    Try

                        ' Assigned before the work, so a failure below still leaves a non-Nothing
                        ' result that later reads return as it is.
                        _Changes = New DataSet

                        Dim dsPre As New DataSet
                        ' ReadXml turns each repeating element of the snapshot into a table whose
                        ' columns are inferred from the XML.
                        If Not String.IsNullOrEmpty(PreData) Then
                            Dim readerPre As New IO.StringReader(PreData)
                            dsPre.ReadXml(readerPre)
                        End If

                        Dim dsPos As New DataSet
                        If Not String.IsNullOrEmpty(PosData) Then
                            Dim readerPos As New IO.StringReader(PosData)
                            dsPos.ReadXml(readerPos)
                        End If

                        ' NodeKey becomes a string primary key so prefixed values fit and merging
                        ' can pair rows by key.
                        For Each table As DataTable In dsPre.Tables
                            table.Columns.Item("NodeKey").DataType = GetType(String)
                            table.PrimaryKey = New DataColumn() {table.Columns.Item("NodeKey")}

                            For Each row As DataRow In table.Rows
                                ' The prefixes keep the before and after rows for the same node
                                ' distinct under the primary key. For example, NodeKey 7 becomes
                                ' "PRE-7" and "POS-7".
                                row.Item("NodeKey") = String.Format("PRE-{0}", row.Item("NodeKey"))
                            Next
                        Next
                        For Each table As DataTable In dsPos.Tables
                            table.Columns.Item("NodeKey").DataType = GetType(String)
                            table.PrimaryKey = New DataColumn() {table.Columns.Item("NodeKey")}

                            For Each row As DataRow In table.Rows
                                row.Item("NodeKey") = String.Format("POS-{0}", row.Item("NodeKey"))
                            Next
                        Next

                        Dim merged As New DataSet

                        ' Each after-table absorbs the before-table of the same name, then the
                        ' result joins merged. Rows are matched on the prefixed NodeKey.
                        If dsPos IsNot Nothing AndAlso dsPos.Tables.Count > 0 Then
                            For Each table As DataTable In dsPos.Tables
                                If dsPre.Tables.Contains(table.TableName) Then table.Merge(dsPre.Tables(table.TableName), False)
                            Next
                            merged.Merge(dsPos)
                        End If

                        ' The reverse pass brings in tables present only in the before-image, such
                        ' as rows of a deleted record.
                        If dsPre IsNot Nothing AndAlso dsPre.Tables.Count > 0 Then
                            For Each table As DataTable In dsPre.Tables
                                If dsPos.Tables.Contains(table.TableName) Then table.Merge(dsPos.Tables(table.TableName), False)
                            Next
                            merged.Merge(dsPre)
                        End If

                        If merged IsNot Nothing Then
                            For Each table As DataTable In merged.Tables
                                ' Substring(4) strips the four-character "PRE-" or "POS-" prefix,
                                ' so each original node key is listed once.
                                Dim distinctList = (From r As DataRow In table.Select
                                                    Select CStr(r.Item("NodeKey")).Substring(4)).Distinct
                                For Each nodeKey As String In distinctList
                                    ' Each node gets its own table holding its before and after
                                    ' rows, named like "Line | 7" for table Line and key 7.
                                    Dim dtBySearchingNodeKeyOnly As DataTable = table.Select(String.Format("NodeKey='PRE-{0}' or NodeKey='POS-{0}'", nodeKey), String.Empty).CopyToDataTable
                                    dtBySearchingNodeKeyOnly.TableName = String.Format("{0} | {1}", table.TableName, nodeKey)
                                    _Changes.Tables.Add(dtBySearchingNodeKeyOnly)
                                Next
                            Next


                            ' Columns whose value is identical in both rows carry no change and
                            ' are dropped. A node present on only one side keeps its columns,
                            ' because it has a single row.
                            For Each table As DataTable In _Changes.Tables
                                Dim listColumns As New List(Of DataColumn)
                                For Each column As DataColumn In table.Columns
                                    If column.ColumnName <> "NodeKey" Then
                                        ' For example, before Qty 3 and Price 10, after Qty 5 and
                                        ' Price 10: Price is removed and Qty stays.
                                        If table.Rows.Count > 1 AndAlso (From r As DataRow In table.Select Select r.Item(column.ColumnName)).Distinct.Count = 1 Then
                                            listColumns.Add(column)
                                        End If
                                    End If
                                    ' These bookkeeping columns are always removed, whether or not
                                    ' they changed.
                                    If {"DataCriacao", "UtCriacao", "DataAlt", "UtAlt", "Versao", "DataVersao", "ControlTS"}.Contains(column.ColumnName) Then listColumns.Add(column)

                                Next
                                For Each column As DataColumn In listColumns
                                    If table.Columns.Contains(column.ColumnName) Then table.Columns.Remove(column)
                                Next
                            Next

                            ' Accepting clears pending states left by the column removals before
                            ' tables are dropped.
                            _Changes.AcceptChanges()

                            ' Going backwards keeps the remaining indices valid while tables are
                            ' removed. A table left with a single column has no field that
                            ' changed.
                            For i As Integer = _Changes.Tables.Count - 1 To 0 Step -1
                                If _Changes.Tables(i).Columns.Count = 1 Then _Changes.Tables.Remove(_Changes.Tables(i).TableName)
                            Next

                            _Changes.AcceptChanges()
                        End If
                    Catch exc As Exception
                        BError.LogSystemError(exc)
                    End Try
                End If
                Return _Changes
            End Get
        End Property


        ''' <summary>
        ''' Finds the row in PosDataTable whose primary-key values equal those of PreDataRow, or
        ''' returns Nothing.
        ''' </summary>
        Private Function GetRow(PreDataTable As DataTable, PreDataRow As DataRow, PosDataTable As DataTable) As DataRow
            ' Each key value is quoted as text, for example "NodeKey='PRE-7'", with conditions
            ' joined by " and ".
            Dim filter As String = String.Join(" and ", PreDataTable.PrimaryKey.Select(Function(c) String.Format("{0}='{1}'", c.ColumnName, PreDataRow.Item(c.ColumnName))))

            If PosDataTable.Select(filter).Any Then
                Return PosDataTable.Select(filter).First
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' True when the column takes part, as parent or child, in any relation of the DataSet.
        ''' </summary>
        Private Function IsColumnInRelation(PreDataSet As DataSet, TableName As String, ColumnName As String) As Boolean
            For Each Relation As DataRelation In PreDataSet.Relations
                If Relation.ParentColumns.Any(Function(c) c.Table.TableName = TableName AndAlso c.ColumnName = ColumnName) OrElse Relation.ChildColumns.Any(Function(c) c.Table.TableName = TableName AndAlso c.ColumnName = ColumnName) Then Return True
            Next
            Return False
        End Function

#End Region

#Region "Complex Properties"
        ''' <summary>
        ''' Criteria for GetAudits. Every default switches its SQL condition off.
        ''' </summary>
        Public Class Filter
            Public Sub New()
            End Sub


#Region "Properties"
            ''' <summary>
            ''' 0 means any Id; a non-zero Id also lifts the responsible-user restriction.
            ''' </summary>
            Public Property Id As Integer = 0
            Public Property ModuleName As String = String.Empty
            Public Property ModuleEntry As String = String.Empty
            Public Property Keys As List(Of Configuration.Key) = New List(Of Configuration.Key)
            Public Property KeyFilter As String = String.Empty
            Public Property ReasonFilter As String = String.Empty

            Public Property SearchPrefix As String = String.Empty

            ''' <summary>
            ''' Either bound may be left empty; see the four date cases in the GetAudits query.
            ''' </summary>
            Public Property FromDate As Nullable(Of Date)
            Public Property ToDate As Nullable(Of Date)

            ''' <summary>
            ''' When True, rows with empty Keys are returned alongside the key matches.
            ''' </summary>
            Public Property ShowAccesses As Boolean

#End Region
        End Class

#End Region


    End Class


#Region "Comparador de Log com Changes para User Friendly"
    ''' <summary>
    ''' One changed field of one audited node, with its before and after text. The class also groups
    ''' the shared helpers that build these lists and describe modules.
    ''' </summary>
    Public Class AuditChanges
        Public Property Id As Integer
        Public Property Reason As String
        Public Property UserID As Integer
        Public Property UserName As String
        Public Property DateHour As DateTime
        Public Property Key As String
        Public Property ChangeType As String
        ''' <summary>
        ''' Friend backing field, read directly by SetAudit when writing AuditLogChanges.
        ''' </summary>
        Friend Property _Table As String
        Public Property Table As String
            Get
                Return _Table
            End Get
            Set(value As String)
                _Table = value
            End Set
        End Property
        Public Property Field As String
        Public Property Pre As String
        Public Property Post As String

        ''' <summary>
        ''' Lists active configurations as Modules with resolved descriptions. Each module's Id is
        ''' its position, 0 to n-1. IndexOf compares references, so each module finds its own
        ''' position.
        ''' </summary>
        Public Shared Function GetModules(StConnection As String) As List(Of Modules)
            Dim lstConfigMods As List(Of Configuration) = GetConfigurations(StConnection, 0, New Configuration.Filter() With {.Active = True, .OnlyWithLog = False})
            Dim lstModules As List(Of Modules) = lstConfigMods.ToList.Select(Function(r) New Modules With {
                                                                          .ModuleName = r.ModuleName,
                                                                          .ModuleEntry = r.ModuleEntry,
                                                                          .Description = GetModuleDescription(r, StConnection, r.ModuleName, r.ModuleEntry)
                                                                          }).ToList()

            If lstModules IsNot Nothing AndAlso lstModules.Any Then
                ' Modules does not override Equals, so IndexOf returns each instance's own index.
                lstModules.ForEach(Sub(r) r.Id = lstModules.IndexOf(r))
            End If

            Return lstModules
        End Function

        ''' <summary>
        ''' The configured description wins; otherwise the name is looked up in ModConfig.
        ''' </summary>
        Public Shared Function GetModuleDescription(ByRef ConfigData As Configuration, StConnection As String, ModuleName As String, ModuleEntry As String) As String
            If ConfigData IsNot Nothing AndAlso Not String.IsNullOrEmpty(ConfigData.Description) Then
                Return ConfigData.Description
            Else
                Return GetModuleDescription(StConnection, ModuleName, ModuleEntry)
            End If
        End Function
        ''' <summary>
        ''' Describes a module by name. Ents.EntForm with a non-empty entry is answered from two
        ''' fixed entries, and other entries give an empty string. Any other name is looked up in
        ''' ModConfig; a missing row gives the module name back, and an error gives an empty string.
        ''' </summary>
        Public Shared Function GetModuleDescription(StConnection As String, ModuleName As String, ModuleEntry As String) As String
            Try
                ' For this module name the ModConfig lookup is skipped entirely, even for entries
                ' not listed below.
                If ModuleName = "Ents.EntForm" AndAlso Not String.IsNullOrEmpty(ModuleEntry) Then
                    Select Case ModuleEntry
                        ' Matching is exact, so this entry must include its leading space.
                        Case " ;CLI"
                            Return "Clientes"
                        Case ";FOR"
                            Return "Fornecedores"
                    End Select
                Else
                    ' Single quotes in the name are doubled so it fits inside the quoted literal.
                    ' The highest ModuloID wins when several rows share the name.
                    Using reader = DBHelper.ExecuteReader(StConnection, $"Select top 1 Descr From ModConfig Where NomeModulo = '{Replace(ModuleName, "'", "''")}' Order By ModuloID Desc", -1)
                        If reader.HasRows Then
                            While reader.Read
                                Return reader.GetString(0)
                            End While
                        Else
                            ' With no matching row the raw module name serves as its own
                            ' description.
                            Return ModuleName
                        End If
                    End Using
                End If
            Catch exc As Exception
                Return String.Empty
            End Try

            Return String.Empty
        End Function

        ''' <summary>
        ''' Same as the overload below, with no key restriction.
        ''' </summary>
        Public Shared Function GetAuditChanges(StConnection As String, ModuleName As String, ModuleEntry As String, FromDate As Date, ToDate As Date) As List(Of AuditChanges)
            Return GetAuditChanges(StConnection, ModuleName, ModuleEntry, FromDate, ToDate, New List(Of Configuration.Key))
        End Function
        ''' <summary>
        ''' Loads audits of a module and date range, without access rows, and flattens their
        ''' changes. Errors are logged and give an empty list.
        ''' </summary>
        Public Shared Function GetAuditChanges(StConnection As String, ModuleName As String, ModuleEntry As String, FromDate As Date, ToDate As Date, KeyList As List(Of Configuration.Key)) As List(Of AuditChanges)
            Try
                Dim filter As New Audit.Filter() With {.ModuleName = ModuleName, .FromDate = FromDate, .ToDate = ToDate, .ShowAccesses = False}    ' Preencher o filtro do objecto de procura

                ' Without an entry, audits of every entry of the module are included.
                If Not String.IsNullOrEmpty(ModuleEntry) Then filter.ModuleEntry = ModuleEntry                            'Preencher o filtro com informação do Submódulo, apenas se for passada essa informação 
                If KeyList IsNot Nothing AndAlso KeyList.Count > 0 Then filter.Keys = KeyList

                ' UserId 0 is passed, so the responsible-user rule applies to user 0. When the
                ' AuditLogResp setting has a value, this usually returns nothing.
                Dim listAudits = GetAudits(StConnection, 0, filter)         'Função de procura de informação das Auditorias de acordo com o filtro já criado

                Return GetAuditChanges(listAudits)
            Catch exc As Exception
                BError.LogSystemError(exc)
            End Try

            Return GetAuditChanges(New List(Of Audit))
        End Function

        ''' <summary>
        ''' Turns each New, Change or Delete audit into one row per column of each table in its
        ''' Changes, skipping the column at index 0. Pre and Post come from the first PRE and first
        ''' POS row; a missing side gives an empty string. Results are sorted by user, newest date
        ''' first, then key, table and field.
        ''' </summary>
        Public Shared Function GetAuditChanges(auditList As List(Of Audit)) As List(Of AuditChanges)
            Dim changes As New List(Of AuditChanges)
            Try

                If auditList IsNot Nothing AndAlso auditList.Any Then
                    ' A Nothing result from GetAudits reaches the Else branch and gives an empty
                    ' list.
                    For Each _audit As Audit In (From r In auditList Where r.Operation = Audit.enumOperation.New Or r.Operation = Audit.enumOperation.Change Or r.Operation = Audit.enumOperation.Delete).ToList
                        For Each table As DataTable In _audit.Changes.Tables
                            For Each column As DataColumn In table.Columns
                                ' Column 0 is left out of the field list.
                                If table.Columns.IndexOf(column) <> 0 Then
                                    Dim _pre As String = String.Empty
                                    Dim _pos As String = String.Empty
                                    ' A node present only after the change, such as a new record,
                                    ' leaves Pre as an empty string.
                                    If table.Select("NodeKey like 'PRE%'").Count > 0 Then _pre = table.Select("NodeKey like 'PRE%'")(0).Item(column.ColumnName).ToString
                                    If table.Select("NodeKey like 'POS%'").Count > 0 Then _pos = table.Select("NodeKey like 'POS%'")(0).Item(column.ColumnName).ToString

                                    changes.Add(New AuditChanges() With {
                                                    .Id = _audit.Id,
                                                    .Reason = _audit.Reason,
                                                    .UserID = _audit.UserId,
                                                    .UserName = _audit.UserName,
                                                    .DateHour = _audit.Date,
                                                    .Key = _audit.KeysAsString,
                                                    .ChangeType = _audit.Operation.ToString("f"),
                                                    .Table = table.TableName,
                                                    .Field = column.ColumnName,
                                                    .Pre = _pre,
                                                    .Post = _pos
                                                    })
                                End If

                            Next
                        Next

                    Next
                Else
                    Return New List(Of AuditChanges)
                End If
            Catch exc As Exception
                BError.LogSystemError(exc)
            End Try

            ' Any error above is logged, and the rows gathered before it are still returned,
            ' sorted.
            Return changes.OrderBy(Function(r) r.UserID).ThenByDescending(Function(r) r.DateHour).ThenBy(Function(r) r.Key).ThenBy(Function(r) r.Table).ThenBy(Function(r) r.Field).ToList
        End Function

        ''' <summary>
        ''' Copies the change list into a single DataTable with the given name for display or
        ''' reporting. The audit Id is not included.
        ''' </summary>
        Public Shared Function GetAuditChangesAsDataSet(Changes As List(Of AuditChanges), ChangesTableName As String) As DataSet
            Dim dsAuditChanges As New DataSet
            Dim dt As New DataTable(ChangesTableName)

            dt.Columns.Add(New DataColumn("UserID", GetType(Integer)))
            dt.Columns.Add(New DataColumn("UserName", GetType(String)))
            dt.Columns.Add(New DataColumn("DateHour", GetType(DateTime)))
            dt.Columns.Add(New DataColumn("Key", GetType(String)))
            dt.Columns.Add(New DataColumn("ChangeType", GetType(String)))
            dt.Columns.Add(New DataColumn("Reason", GetType(String)))
            dt.Columns.Add(New DataColumn("Table", GetType(String)))
            dt.Columns.Add(New DataColumn("Field", GetType(String)))
            dt.Columns.Add(New DataColumn("Pre", GetType(String)))
            dt.Columns.Add(New DataColumn("Post", GetType(String)))
            dsAuditChanges.Tables.Add(dt)

            ' One row is added per change, in list order.
            Changes.ForEach(Sub(r)
                                Dim drNewAudChg = dsAuditChanges.Tables(ChangesTableName).NewRow
                                drNewAudChg.Item("UserID") = r.UserID
                                drNewAudChg.Item("UserName") = r.UserName
                                drNewAudChg.Item("DateHour") = r.DateHour
                                drNewAudChg.Item("Key") = r.Key
                                drNewAudChg.Item("ChangeType") = r.ChangeType
                                drNewAudChg.Item("Reason") = r.Reason
                                drNewAudChg.Item("Table") = r.Table
                                drNewAudChg.Item("Field") = r.Field
                                drNewAudChg.Item("Pre") = r.Pre
                                drNewAudChg.Item("Post") = r.Post
                                dsAuditChanges.Tables.Item(ChangesTableName).Rows.Add(drNewAudChg)
                            End Sub)

            Return dsAuditChanges
        End Function

        ''' <summary>
        ''' Returns the value part of a single-key text, for example "[Id:5]" gives "5". Text
        ''' without ":" gives an empty string.
        ''' </summary>
        Public Shared Function AuditKeyToId(Key As String) As String
            If Not String.IsNullOrEmpty(Key) AndAlso Key.Contains(":") Then
                ' Takes the text after the first ":"; the line below drops its last character, the
                ' closing bracket.
                Dim strVal As String = Key.Split(":"c)(1)
                Return strVal.Substring(0, strVal.Length - 1)
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Looks up a module's name in ModConfig by its numeric Id. Errors are logged and give an
        ''' empty string.
        ''' </summary>
        Public Shared Function GetModuleNameFromModuleId(StConnection As String, ModuleId As Integer) As String
            Try
                Return BUtils.ACStrNullable(DBHelper.ExecuteScalar(StConnection, $"Select NomeModulo From ModConfig Where ModuloID = {ModuleId}"))
            Catch exc As Exception
                BError.LogSystemError(exc)
            End Try

            Return String.Empty
        End Function

        ''' <summary>
        ''' One selectable module as returned by GetModules.
        ''' </summary>
        Public Class Modules
            Public Property Id As Integer
            Public Property ModuleName As String
            Public Property ModuleEntry As String
            Private Property _Description As String

            ''' <summary>
            ''' An empty description falls back to ModuleName, so the value shown is never empty
            ''' while a name is set.
            ''' </summary>
            Public Property Description As String
                Get
                    If String.IsNullOrEmpty(_Description) Then Return ModuleName Else Return _Description
                End Get
                Set(value As String)
                    _Description = value
                End Set
            End Property
        End Class
    End Class
#End Region
End Class
