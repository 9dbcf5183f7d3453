' Queues outgoing email and SMS notifications in database tables and delivers them later. The
' Insert overloads write a WNotif header row, numbered WNotifDest recipient rows and numbered
' WNotifAttach rows inside one transaction; that transaction is either the caller's or one the
' overload opens and commits itself. SendMessages.Send loads the account table and works through
' due rows one at a time. Email rows go out through SmtpClient, with System.Web.Mail as a
' fallback, and SMS rows go through SendSMS, which makes WebClient calls to URLs built from an
' account row. A row is marked sent before delivery; on failure the mark is reverted and
' ErrorCount is incremented, and once ErrorCount reaches 3 neither queue reads the row again.
Imports System.Net.Mail
Imports Microsoft.Data.SqlClient

''' <summary>
''' Summary description for BNotif.
''' </summary>
Public Class BNotif
    ''' <summary>
    ''' Account id written into WNotif.AccountID for every notification this instance inserts. It is
    ''' 0 unless the Integer constructor is used; SendEmails falls back to the default account when
    ''' the id matches no account.
    ''' </summary>
    Private _AccountID As Integer = 0

#Region "Insert Notifications"
#Region "Insert without attachments"
    ''' <summary>
    ''' Caller-transaction overload without attachments: passes an empty attachment list and no
    ''' module or record id to InserirNotificacao. Nothing is committed here, because the caller
    ''' owns the transaction.
    ''' </summary>
    Public Function Insert(ByRef transUpdate As SqlTransaction, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatarios As List(Of NotifDest), ByVal tipo As enumTipoMensagem) As Integer

        Return InserirNotificacao(transUpdate, assunto, mensagem, dataEnvio, destinatarios, New List(Of NotifAttach), tipo, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Same as the overload above, with the message type fixed to HTML, which the email loop
    ''' selects as Tipo = 1.
    ''' </summary>
    Public Function Insert(ByRef transUpdate As SqlTransaction, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatarios As List(Of NotifDest)) As Integer

        Return Insert(transUpdate, assunto, mensagem, dataEnvio, destinatarios, enumTipoMensagem.HTML)

    End Function
#End Region

#Region "Insert with attachments"

    ''' <summary>
    ''' Caller-transaction overload with an attachment list and an explicit type. attachs must not
    ''' be Nothing, because InserirNotificacao enumerates it.
    ''' </summary>
    Public Function Insert(ByRef transUpdate As SqlTransaction, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatarios As List(Of NotifDest), ByVal attachs As List(Of NotifAttach), ByVal tipo As enumTipoMensagem) As Integer

        Return InserirNotificacao(transUpdate, assunto, mensagem, dataEnvio, destinatarios, attachs, tipo, Nothing, Nothing)

    End Function
#End Region

#Region "Insert com 1 Destinatário"
    ''' <summary>
    ''' Core of the list-based inserts: the header row is inserted first so that its id can key the
    ''' child rows, then recipients, then attachments. Recipients with a null or empty Email are
    ''' skipped and do not use up a line number. For example, three recipients whose second Email is
    ''' empty are stored with Ln 1 and 2. Attachments are numbered from 1 separately.
    ''' </summary>
    Public Function InserirNotificacao(ByRef transUpdate As SqlTransaction, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
ByVal destinatarios As List(Of NotifDest), ByVal attachs As List(Of NotifAttach), ByVal tipo As enumTipoMensagem _
, ByVal moduloId As Integer?, ByVal registoId As String) As Integer

        ' This call binds to the private Insert overload (Integer account id, type, module,
        ' record) and returns the new WNotif id.
        Dim notifID As Integer = Me.Insert(transUpdate, assunto, mensagem, dataEnvio, Me._AccountID, tipo, moduloId, registoId)

        Dim ln As Integer = 1

        ' destinatarios must not be Nothing, because it is enumerated unconditionally.
        For Each itm In destinatarios
            If Not String.IsNullOrEmpty(itm.Email) Then
                InsertDest(transUpdate, notifID, ln, itm)
                ln += 1
            End If
        Next

        ' Line numbers restart at 1 for attachments, since they live in their own table.
        ln = 1
        For Each itm In attachs
            Me.InsertAttach(transUpdate, notifID, ln, itm)
            ln += 1
        Next

        Return notifID
    End Function

    ''' <summary>
    ''' List-based overload with the type fixed to HTML; it routes through the typed overload to
    ''' InserirNotificacao, so empty emails are filtered out.
    ''' </summary>
    Public Function Insert(ByRef transUpdate As SqlTransaction, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatario As List(Of NotifDest), ByVal attachs As List(Of NotifAttach)) As Integer

        Return Insert(transUpdate, assunto, mensagem, dataEnvio, destinatario, attachs, enumTipoMensagem.HTML)

    End Function

    Public Function Insert(ByRef transUpdate As SqlTransaction, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatario As NotifDest, ByVal attachs As List(Of NotifAttach)) As Integer

        Dim notifID As Integer = Me.Insert(transUpdate, assunto, mensagem, dataEnvio, Me._AccountID, enumTipoMensagem.HTML, Nothing, Nothing)
        Dim ln As Integer = 1
        Me.InsertDest(transUpdate, notifID, ln, destinatario)
        ln = 1
        For Each itm In attachs
            Me.InsertAttach(transUpdate, notifID, ln, itm)
            ln += 1
        Next

        Return notifID
    End Function

    Public Function Insert(ByRef transUpdate As SqlTransaction, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatario As NotifDest) As Integer

        Dim notifID As Integer = Me.Insert(transUpdate, assunto, mensagem, dataEnvio, Me._AccountID, enumTipoMensagem.HTML, Nothing, Nothing)
        Me.InsertDest(transUpdate, notifID, 1, destinatario)
        Return notifID
    End Function

    Public Function Insert(ByRef transUpdate As SqlTransaction, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatario As NotifDest, ByVal attachs As NotifAttach) As Integer

        Dim notifID As Integer = Me.Insert(transUpdate, assunto, mensagem, dataEnvio, Me._AccountID, enumTipoMensagem.HTML, Nothing, Nothing)
        Me.InsertDest(transUpdate, notifID, 1, destinatario)
        Me.InsertAttach(transUpdate, notifID, 1, attachs)
        Return notifID
    End Function

    ''' <summary>
    ''' Self-contained overload: it opens its own connection and transaction, so the header and
    ''' recipient rows are committed together or rolled back together.
    ''' </summary>
    Public Function Insert(ByVal connectionString As String, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatario As NotifDest) As Integer
        ' The connection is opened before BeginTransaction, and the Finally block closes it
        ' whether the insert commits or fails.
        Dim _conn As New SqlConnection(connectionString)
        Dim _trans As SqlTransaction
        Dim notifID As Integer = 0
        _conn.Open()
        _trans = _conn.BeginTransaction
        Try
            notifID = Me.Insert(_trans, assunto, mensagem, dataEnvio, Me._AccountID, enumTipoMensagem.HTML, Nothing, Nothing)
            Me.InsertDest(_trans, notifID, 1, destinatario)
            _trans.Commit()
        Catch ex As Exception
            ' Rollback undoes the header row when the recipient insert fails, so no header is left
            ' without recipients; the exception is then passed back to the caller.
            _trans.Rollback()
            Throw ex
        Finally
            _conn.Close()
        End Try

        Return notifID
    End Function

    Public Function Insert(ByVal connectionString As String, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatario As NotifDest, ByVal attachs As NotifAttach) As Integer
        Dim _conn As New SqlConnection(connectionString)
        Dim _trans As SqlTransaction
        Dim notifID As Integer = 0
        _conn.Open()
        _trans = _conn.BeginTransaction
        Try
            notifID = Me.Insert(_trans, assunto, mensagem, dataEnvio, Me._AccountID, enumTipoMensagem.HTML, Nothing, Nothing)
            Me.InsertDest(_trans, notifID, 1, destinatario)
            Me.InsertAttach(_trans, notifID, 1, attachs)
            _trans.Commit()
        Catch ex As Exception
            _trans.Rollback()
            Throw ex
        Finally
            _conn.Close()
        End Try

        Return notifID
    End Function

    ''' <summary>
    ''' Self-contained list overload. It goes through the HTML list path, so recipients with empty
    ''' Email are skipped and the lines are numbered as in InserirNotificacao.
    ''' </summary>
    Public Function Insert(ByVal connectionString As String, ByVal assunto As String, ByVal mensagem As String, ByVal dataEnvio As Date, _
    ByVal destinatario As List(Of NotifDest), ByVal attachs As List(Of NotifAttach)) As Integer
        Dim _conn As New SqlConnection(connectionString)
        Dim _trans As SqlTransaction
        Dim notifID As Integer = 0
        _conn.Open()
        _trans = _conn.BeginTransaction
        Try
            notifID = Me.Insert(_trans, assunto, mensagem, dataEnvio, destinatario, attachs)

            _trans.Commit()
        Catch ex As Exception
            _trans.Rollback()
            Throw ex
        Finally
            _conn.Close()
        End Try

        Return notifID
    End Function
#End Region
#End Region

#Region "###################### Send ######################"
#Region "Assincronos"
    ''' <summary>
    ''' Delivery worker. It needs ConnectionString, set directly or through Key, before Send is
    ''' called. Send loads the accounts and then runs the email loop followed by the SMS loop on the
    ''' same DataSet.
    ''' </summary>
    Public Class SendMessages

        ''' <summary>
        ''' These names serve both as the database table names and as the DataTable names inside the
        ''' shared DataSet.
        ''' </summary>
        Private WNotif As String = "WNotif"
        Private WNotifAccount As String = "WNotifAccount"

        Public Property ConnectionString As String
        ''' <summary>
        ''' Setting Key also replaces ConnectionString with the value BUtils.GetConnString derives
        ''' from it, so whichever of the two properties is assigned last wins.
        ''' </summary>
        Public Property Key As String
            Get
                Return _Key
            End Get
            Set(ByVal value As String)
                _Key = value
                ConnectionString = BUtils.GetConnString(_Key)
            End Set
        End Property
        Private _Key As String
        ''' <summary>
        ''' Returns a BError instead of throwing. Any exception from either loop, including one
        ''' raised while recording a failure, is stored in the result and ends the run.
        ''' </summary>
        Public Function Send() As BError
            Dim B As New BError

            Dim dSet As New DataSet
            Try

                ' The accounts are ordered with the default account first. SendSMSs looks up
                ' provider rows in this table, while SendEmails fetches its accounts separately
                ' through Notifications.GetAccounts.
                DBHelper.FillDataSet(ConnectionString, "SELECT * FROM WNotifAccount  ORDER BY IsDefault DESC", dSet, WNotifAccount)

                ' With no account rows at all, neither queue is processed and a validation error
                ' is returned.
                If dSet.Tables(WNotifAccount).Rows.Count > 0 Then
                    SendEmails(dSet)

                    SendSMSs(dSet)
                Else
                    BError.LogSystemError("Não existem remetentes válidos.")
                    B.SetError(My.Resources.Errors.ErrNoMailAccountsDefined, BError.enumErrorType.Validate)
                End If


            Catch ex As Exception
                B.SetError(ex)
            End Try
            Return B
        End Function

        ''' <summary>
        ''' Drains due email notifications one row per query: due, unsent, fewer than 3 errors, Tipo
        ''' = 1. Each pass either marks the row sent or increments its ErrorCount, so the loop ends
        ''' once every due row has been sent or has failed three times.
        ''' </summary>
        Private Sub SendEmails(ByRef dSet As DataSet)
            Dim S As New System.Text.StringBuilder

            Dim ht As Object() = Nothing
            Dim SQL As New System.Text.StringBuilder
            ' This text is kept and re-run after each row. Rows of Tipo 2 belong to SendSMSs, and
            ' no loop reads Tipo 3.
            SQL.Append("SELECT TOP 1 * FROM WNotif")
            SQL.Append(" WHERE")
            SQL.Append(vbTab & "DataEnv < GETDATE()")
            SQL.Append(vbTab & "AND Enviado = 0")
            SQL.Append(vbTab & "AND ErrorCount < 3")
            SQL.Append(vbTab & "AND Tipo = 1")

            ' ht starts as Nothing; the DBHelper parameter calls below reuse this same array for
            ' every statement in the loop.
            DBHelper.FillDataSet(ConnectionString, SQL.ToString, ht, dSet, WNotif)

            ' Only row 0 is used; the table is removed and refilled at the end of each pass so
            ' that the next due row is read fresh.
            While dSet.Tables(WNotif).Rows.Count <> 0
                Dim R As DataRow = dSet.Tables(WNotif).Rows(0)

                Try

                    ' The row is marked sent and stamped before delivery, in its own statement
                    ' outside any transaction. The catch block below reverts the mark if anything
                    ' later fails.
                    S = New Text.StringBuilder
                    S.Append("UPDATE ")
                    S.Append("   [WNotif]")
                    S.Append("SET ")
                    S.Append("   [Enviado] = 1")
                    S.Append("   ,[DataProc] = GETDATE()")
                    S.Append("WHERE ID = @ID ")

                    DBHelper.LimpaParametros(ht)
                    DBHelper.AdicionaParametros(ht, "@ID", SqlDbType.Int, R("ID"))
                    DBHelper.ExecuteUpdate(ConnectionString, S.ToString, ht)

                    ' Account choice: the row's AccountID is tried first when it is numeric,
                    ' otherwise the default account is used. With no match the exception sends the
                    ' row to the error path.
                    Dim accounts = Notifications.GetAccounts(ConnectionString)
                    Dim account As Notifications.Account = Nothing
                    If accounts.Any Then
                        If IsNumeric(R("AccountID")) Then
                            account = accounts.FirstOrDefault(Function(acc) acc.ID = R("AccountID"))
                        End If

                        If account Is Nothing Then
                            account = accounts.FirstOrDefault(Function(acc) acc.IsDefault)
                        End If
                    End If

                    If account Is Nothing Then
                        Throw New Exception("Verifique a configuração da conta SMTP!")
                    End If

                    Dim mensagem As String = R("Mensagem")

                    DBHelper.LimpaParametros(ht)
                    DBHelper.AdicionaParametros(ht, "@NotifID", SqlDbType.Int, R("ID"))

                    S = New System.Text.StringBuilder
                    S.Append("select ")
                    S.Append(vbTab & "* ")
                    S.Append("from ")
                    S.Append(vbTab & "WNotifDest ")
                    S.Append("where ")
                    S.Append(vbTab & "NotifID=@NotifID ")
                    ' Any stale recipient table from an earlier pass is dropped so that
                    ' FillDataSet starts empty.
                    If dSet.Tables.Contains("NotifDest") Then dSet.Tables.Remove("NotifDest")
                    DBHelper.FillDataSet(ConnectionString, S.ToString, ht, dSet, "NotifDest")
                    Dim TdList As New List(Of String)
                    Dim CcList As New List(Of String)
                    Dim BccList As New List(Of String)
                    ' The Tipo column maps to the NotifDest.enumTpDest values 1, 2 and 3. Rows
                    ' with any other value are ignored.
                    For Each RN As DataRow In dSet.Tables("NotifDest").Rows
                        Select Case CInt(RN("Tipo"))
                            Case BNotif.NotifDest.enumTpDest.TO
                                TdList.Add(RN("Email"))
                            Case BNotif.NotifDest.enumTpDest.CC
                                CcList.Add(RN("Email"))
                            Case BNotif.NotifDest.enumTpDest.BCC
                                BccList.Add(RN("Email"))
                        End Select
                    Next

                    ' The account's default CC and BCC lists are split on ";" and merged without
                    ' exact-text duplicates. For example, "a@x;b@x;" adds a@x and b@x and skips
                    ' the empty last piece.
                    If Not IsDBNull(account.DefaultCCs) AndAlso Not String.IsNullOrWhiteSpace(account.DefaultCCs) Then
                        account.DefaultCCs.ToString.Split(";").ToList.ForEach(Sub(email)
                                                                                  If Not String.IsNullOrEmpty(email) AndAlso Not CcList.Contains(email) Then CcList.Add(email)
                                                                              End Sub)
                    End If

                    If Not IsDBNull(account.DefaultBCCs) AndAlso Not String.IsNullOrWhiteSpace(account.DefaultBCCs) Then
                        account.DefaultBCCs.ToString.Split(";").ToList.ForEach(Sub(email)
                                                                                   If Not String.IsNullOrEmpty(email) AndAlso Not BccList.Contains(email) Then BccList.Add(email)
                                                                               End Sub)
                    End If

                    ' The recipient table is removed right away so that the attachment query
                    ' cannot reuse its rows.
                    dSet.Tables.Remove("NotifDest")

                    S = New System.Text.StringBuilder
                    S.Append("select ")
                    S.Append(vbTab & "* ")
                    S.Append("from ")
                    S.Append(vbTab & "WNotifAttach ")
                    S.Append("where ")
                    S.Append(vbTab & "NotifID=@NotifID ")
                    If dSet.Tables.Contains("NotifAttach") Then dSet.Tables.Remove("NotifAttach")
                    DBHelper.FillDataSet(ConnectionString, S.ToString, ht, dSet, "NotifAttach")

                    ' Attachments are keyed by name. Two attachments with the same AttachName make
                    ' Dictionary.Add throw, and the notification is then counted as failed.
                    Dim At As Dictionary(Of String, Byte()) = New Dictionary(Of String, Byte())
                    For Each RN As DataRow In dSet.Tables("NotifAttach").Rows
                        At.Add(RN("AttachName").ToString, RN("Attach"))
                    Next
                    dSet.Tables.Remove("NotifAttach")

                    ' The SmtpClient path is tried first. Any exception from it is logged and the
                    ' System.Web.Mail path is attempted with the same data, without the SSL,
                    ' receipt, TLS or target name settings. If that attempt also throws, the outer
                    ' catch records the error.
                    Try
                        Send(account.SMTPHost, account.SMTPPort, account.SMTPUserName, account.SMTPPassword, account.SMTPFrom, mensagem, R("Assunto"), TdList, CcList, BccList, At, account.EnableSSL, account.ReadReceipt, BUtils.ACIntNullable(account.Tls), account.TargetName)
                    Catch ex As Exception
                        BError.LogSystemError("ERROR! ******* Attention! Using old email sending system! ********")
                        BError.LogSystemError(ex)

                        SendByOldMethod(account.SMTPHost, account.SMTPPort, account.SMTPUserName, account.SMTPPassword, account.SMTPFrom, mensagem, R("Assunto"), TdList, CcList, BccList, At)
                    End Try


                Catch ex As Exception
                    ' Failure path: the row is set back to unsent and the error text is stored.
                    ' ErrorCount is incremented, so a row that fails three times drops out of the
                    ' selection.
                    S = New Text.StringBuilder
                    S.Append("UPDATE [WNotif] ")
                    S.Append("   SET [ErrorMsg] = @ErrorMsg ")
                    S.Append("      ,[Enviado] = 0 ")
                    S.Append("      ,[DataProc] = getdate() ")
                    S.Append("      ,[ErrorCount] = [ErrorCount]+1 ")
                    S.Append(" WHERE ID=@ID ")

                    DBHelper.LimpaParametros(ht)
                    DBHelper.AdicionaParametros(ht, "@ID", SqlDbType.Int, R("ID"))
                    DBHelper.AdicionaParametros(ht, "@ErrorMsg", SqlDbType.VarChar, ex.Message)

                    DBHelper.ExecuteUpdate(ConnectionString, S.ToString, ht)
                End Try
                ' The notification table is refreshed so that the While condition sees the next
                ' due row, or none.
                dSet.Tables.Remove(WNotif)
                DBHelper.FillDataSet(ConnectionString, SQL.ToString, ht, dSet, WNotif)
            End While
        End Sub

        ''' <summary>
        ''' Drains due SMS notifications (Tipo = 2). One SendSMS object is built from the first
        ''' row's account and reused. When a row belongs to a different account the loop stops, and
        ''' the remaining rows wait for the next run.
        ''' </summary>
        Private Sub SendSMSs(ByRef dSet As DataSet)
            Dim S As New System.Text.StringBuilder

            Dim ht As Object() = Nothing

            Dim SendSMS As BNotif.SendSMS = Nothing

            ' The notification table left behind by SendEmails is dropped before the SMS query
            ' refills it.
            If dSet.Tables.Contains(WNotif) Then dSet.Tables.Remove(WNotif)

            Dim SQL As New System.Text.StringBuilder
            SQL.Append("SELECT TOP 1 * FROM WNotif")
            SQL.Append(" WHERE")
            SQL.Append(vbTab & "DataEnv < GETDATE()")
            SQL.Append(vbTab & "AND Enviado = 0")
            SQL.Append(vbTab & "AND ErrorCount < 3")
            SQL.Append(vbTab & "AND Tipo = 2")

            DBHelper.FillDataSet(ConnectionString, SQL.ToString, ht, dSet, WNotif)

            While dSet.Tables(WNotif).Rows.Count <> 0
                Dim R As DataRow = dSet.Tables(WNotif).Rows(0)

                Dim RAcc As DataRow = Nothing

                Try
                    If IsNothing(SendSMS) Then
                        ' The account row is looked up in the WNotifAccount table that Send loaded
                        ' earlier, using a DataTable.Select filter on the row's AccountID.
                        If dSet.Tables(WNotifAccount).Select(String.Format("ID = {0}", R("AccountID"))).Length > 0 Then
                            RAcc = dSet.Tables(WNotifAccount).Select(String.Format("ID = {0}", R("AccountID")))(0)
                        Else
                            Throw New Exception("Provider SMSs não existe!")
                        End If
                        SendSMS = New BNotif.SendSMS(RAcc)
                    Else
                        ' A row for another account is left unsent and unpenalised: the loop exits
                        ' before the row is marked, so its ErrorCount is not touched.
                        If Not SendSMS.IsSameProvider(R("AccountID")) Then
                            BError.LogSystemError("Em cada interação só podem ser processados SMS para 1 Provider.")
                            Exit While
                        End If
                    End If

                    ' As with email, the row is marked sent before any SMS goes out.
                    S = New Text.StringBuilder
                    S.Append("UPDATE ")
                    S.Append("   [WNotif]")
                    S.Append("SET ")
                    S.Append("   [Enviado] = 1")
                    S.Append("   ,[DataProc] = GETDATE()")
                    S.Append("WHERE ID = @ID ")

                    DBHelper.LimpaParametros(ht)
                    DBHelper.AdicionaParametros(ht, "@ID", SqlDbType.Int, R("ID"))
                    DBHelper.ExecuteUpdate(ConnectionString, S.ToString, ht)

                    DBHelper.LimpaParametros(ht)
                    DBHelper.AdicionaParametros(ht, "@NotifID", SqlDbType.Int, R("ID"))

                    S = New System.Text.StringBuilder
                    S.Append("select ")
                    S.Append(vbTab & "* ")
                    S.Append("from ")
                    S.Append(vbTab & "WNotifDest ")
                    S.Append("where ")
                    S.Append(vbTab & "NotifID=@NotifID ")
                    If dSet.Tables.Contains("NotifDest") Then dSet.Tables.Remove("NotifDest")
                    DBHelper.FillDataSet(ConnectionString, S.ToString, ht, dSet, "NotifDest")

                    ' For SMS the Email column of each recipient row carries the phone number. A
                    ' failed send to one recipient is only logged, so the notification stays
                    ' marked as sent.
                    For Each itm As DataRow In dSet.Tables("NotifDest").Rows
                        If Not SendSMS.EnviaSMS(itm("Email"), R("Mensagem")) Then
                            BError.LogSystemError("Erro no envio da mensagem SMS: " & SendSMS.Erro)
                        End If
                    Next


                Catch ex As Exception
                    ' Exceptions, such as a missing provider row, are logged and then recorded in
                    ' the row the same way the email loop records them.
                    BError.LogSystemError(ex)
                    S = New Text.StringBuilder
                    S.Append("UPDATE [WNotif] ")
                    S.Append("   SET [ErrorMsg] = @ErrorMsg ")
                    S.Append("      ,[Enviado] = 0 ")
                    S.Append("      ,[DataProc] = getdate() ")
                    S.Append("      ,[ErrorCount] = [ErrorCount]+1 ")
                    S.Append(" WHERE ID=@ID ")

                    DBHelper.LimpaParametros(ht)
                    DBHelper.AdicionaParametros(ht, "@ID", SqlDbType.Int, R("ID"))
                    DBHelper.AdicionaParametros(ht, "@ErrorMsg", SqlDbType.VarChar, ex.Message)

                    DBHelper.ExecuteUpdate(ConnectionString, S.ToString, ht)
                End Try

                If dSet.Tables.Contains(WNotif) Then dSet.Tables.Remove(WNotif)
                DBHelper.FillDataSet(ConnectionString, SQL.ToString, ht, dSet, WNotif)
            End While

        End Sub

        ''' <summary>
        ''' Convenience overload that passes no AlternateView, so message becomes the plain HTML
        ''' body.
        ''' </summary>
        Friend Sub Send(ByVal smtpHost As String, ByVal smtpPort As Integer, ByVal smtpUserName As String, ByVal smtpPassword As String, ByVal smtpFrom As String _
     , ByVal message As String _
     , ByVal subject As String, ByVal [to] As List(Of String), ByVal cc As List(Of String), ByVal bcc As List(Of String) _
    , ByVal attachments As Dictionary(Of String, Byte()) _
    , ByVal enableSSL As Boolean _
    , ByVal readReceipt As Boolean _
    , ByVal tls As BNotif.TlsTypes? _
    , ByVal targetName As String _
    )
            Send(smtpHost, smtpPort, smtpUserName, smtpPassword, smtpFrom, message, Nothing, subject, [to], cc, bcc, attachments, enableSSL, readReceipt, tls, targetName)

        End Sub

            ''' <summary>
            ''' Builds and sends one MailMessage through SmtpClient. A non-null tls value changes
            ''' ServicePointManager.SecurityProtocol for the whole process, and a null value leaves
            ''' it unchanged.
            ''' </summary>
            Friend Sub Send(ByVal smtpHost As String, ByVal smtpPort As Integer, ByVal smtpUserName As String, ByVal smtpPassword As String, ByVal smtpFrom As String _
                        , ByVal message As String, _
    ByVal htmlView As AlternateView _
     , ByVal subject As String, ByVal [to] As List(Of String), ByVal cc As List(Of String), ByVal bcc As List(Of String) _
    , ByVal attachments As Dictionary(Of String, Byte()) _
    , ByVal enableSSL As Boolean _
    , ByVal readReceipt As Boolean _
    , ByVal tls As BNotif.TlsTypes? _
    , ByVal targetName As String _
    )

            If tls = TlsTypes.Tls10 Then System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls
            If tls = TlsTypes.Tls11 Then System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11
            If tls = TlsTypes.Tls12 Then System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            ' TLS 1.3 goes through the TlsTypesProtocol value cast to SecurityProtocolType; the
            ' other versions use the named members directly.
            If tls = TlsTypes.Tls13 Then System.Net.ServicePointManager.SecurityProtocol = CType(TlsTypesProtocol.Tls13, Net.SecurityProtocolType)

            Dim smtp As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient
            Dim M As MailMessage

            smtp.UseDefaultCredentials = False
            smtp.Host = smtpHost
            smtp.Port = smtpPort
            ' Credentials are set only when a user name is given; otherwise the client sends
            ' without authentication, since UseDefaultCredentials is False.
            If Not String.IsNullOrEmpty(smtpUserName) Then smtp.Credentials = New Net.NetworkCredential(smtpUserName, BUtils.ACStr(smtpPassword))
            smtp.EnableSsl = enableSSL
            ' TargetName is applied only when supplied; otherwise the client keeps its default.
            If Not String.IsNullOrEmpty(targetName) Then smtp.TargetName = targetName

            M = New MailMessage
            M.IsBodyHtml = True
            M.Subject = subject
            M.From = New System.Net.Mail.MailAddress(smtpFrom)
            ' An AlternateView takes the place of the body, so message is ignored when htmlView is
            ' given. The mail is flagged as HTML in both cases.
            If htmlView IsNot Nothing Then
                M.AlternateViews.Add(htmlView)
            Else
                M.Body = message
            End If

            ' Each entry may itself hold several ";"-separated addresses. Pieces are trimmed and
            ' blank ones are skipped, so " a@x ; ;b@x" yields a@x and b@x. The CC and BCC loops
            ' below follow the same rule.
            For Each p In [to]
                If p.Contains(";") Then
                    p.Split(";").ToList.ForEach(Sub(pp)
                                                    If Not String.IsNullOrEmpty(pp.Trim()) Then M.To.Add(pp.Trim())
                                                End Sub)
                Else
                    If Not String.IsNullOrEmpty(p.Trim()) Then M.To.Add(p.Trim())
                End If
            Next

            For Each p In cc
                If p.Contains(";") Then
                    p.Split(";").ToList.ForEach(Sub(pp)
                                                    If Not String.IsNullOrEmpty(pp.Trim()) Then M.CC.Add(pp.Trim())
                                                End Sub)
                Else
                    If Not String.IsNullOrEmpty(p.Trim()) Then M.CC.Add(p.Trim())
                End If
            Next

            For Each p In bcc
                If p.Contains(";") Then
                    p.Split(";").ToList.ForEach(Sub(pp)
                                                    If Not String.IsNullOrEmpty(pp.Trim()) Then M.Bcc.Add(pp.Trim())
                                                End Sub)
                Else
                    If Not String.IsNullOrEmpty(p.Trim()) Then M.Bcc.Add(p.Trim())
                End If
            Next

            ' Each attachment is wrapped in a MemoryStream over its bytes, and the dictionary key
            ' becomes the attachment name.
            For Each att As String In attachments.Keys
                M.Attachments.Add(New System.Net.Mail.Attachment(New IO.MemoryStream(attachments.Item(att)), att))
            Next

            ' The read-receipt header asks for the receipt to be returned to the sending address.
            If readReceipt Then M.Headers.Add("Disposition-Notification-To", smtpFrom)

            M.DeliveryNotificationOptions = Net.Mail.DeliveryNotificationOptions.OnFailure 'NOTIFICATION IE FAILURE

            ' Five minutes is 300000 milliseconds.
            smtp.Timeout = TimeSpan.FromMinutes(5).TotalMilliseconds
            smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
            smtp.Send(M)
        End Sub

        ''' <summary>
        ''' Fallback sender using System.Web.Mail. Recipients are joined with ";" without trimming,
        ''' and attachments are staged as temp files because MailAttachment takes a file path.
        ''' </summary>
        Private Sub SendByOldMethod(ByVal smtpHost As String, ByVal smtpPort As Integer, ByVal smtpUserName As String, ByVal smtpPassword As String, ByVal smtpFrom As String _
                                    , ByVal message As String _
                                    , ByVal subject As String, ByVal [to] As List(Of String), ByVal cc As List(Of String), ByVal bcc As List(Of String) _
                                   , ByVal attachments As Dictionary(Of String, Byte()))

            Dim tmpFiles As New List(Of String)
            Dim M As New System.Web.Mail.MailMessage

            Try
                M.From = smtpFrom
                M.BodyFormat = System.Web.Mail.MailFormat.Html
                ' The first address is set directly and later ones are appended after ";"; for
                ' example a and b become "a;b".
                For Each s In [to]
                    If String.IsNullOrEmpty(M.To) Then
                        M.To = s
                    Else
                        M.To = String.Format("{0};{1}", M.To, s)
                    End If
                Next
                For Each s In cc
                    If String.IsNullOrEmpty(M.Cc) Then
                        M.Cc = s
                    Else
                        M.Cc = String.Format("{0};{1}", M.Cc, s)
                    End If
                Next
                For Each s In bcc
                    If String.IsNullOrEmpty(M.Bcc) Then
                        M.Bcc = s
                    Else
                        M.Bcc = String.Format("{0};{1}", M.Bcc, s)
                    End If
                Next

                For Each itm As String In attachments.Keys
                    ' The temp file is named after the attachment, so the name must be a valid
                    ' file name; an existing file with that name is overwritten.
                    Dim fl As String = IO.Path.Combine(IO.Path.GetTempPath, itm)
                    My.Computer.FileSystem.WriteAllBytes(fl, attachments(itm), False)
                    tmpFiles.Add(fl)
                    M.Attachments.Add(New System.Web.Mail.MailAttachment(fl))
                Next

                ' These message fields configure authentication, port, user name and password for
                ' the System.Web.Mail transport.
                M.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
                M.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", smtpPort)
                M.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", smtpUserName)
                M.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", BUtils.ACStr(smtpPassword))

                M.Subject = subject
                M.Body = message

                ' SmtpServer is a shared static setting, assigned immediately before the send.
                System.Web.Mail.SmtpMail.SmtpServer = smtpHost
                System.Web.Mail.SmtpMail.Send(M)
            Catch ex As Exception
                Throw ex
            Finally
                ' Attachments are cleared and a collection is forced before the temp files are
                ' deleted. Errors during deletion are swallowed, so a file that cannot be deleted
                ' stays in the temp folder.
                M.Attachments.Clear()
                M = Nothing
                GC.Collect()
                Try
                    For Each itm In tmpFiles
                        IO.File.Delete(itm)
                    Next

                Catch
                End Try
            End Try
        End Sub
    End Class

#End Region

#Region "Síncronos"
    ''' <summary>
    ''' Starts Send on a new background thread and returns at once. The BError that Send returns is
    ''' discarded, so the caller never learns the outcome.
    ''' </summary>
    Public Sub SendByConnectionString(ByVal connectionString As String)
        Dim sm As New SendMessages
        Dim th As New System.Threading.Thread(AddressOf sm.Send)
        ' ConnectionString is assigned before Start, so the thread sees it when Send begins.
        sm.ConnectionString = connectionString
        th.Start()
    End Sub

    ''' <summary>
    ''' Send Notifications Synchronous
    ''' </summary>
    ''' <param name="connectionString">unencrypted connection string</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SendSynchronous(ByVal connectionString As String) As BError
        ' Runs the same delivery on the calling thread and hands back its BError.
        Return New SendMessages With {.ConnectionString = connectionString}.Send()
    End Function
#End Region

#End Region

    ''' <summary>
    ''' One recipient of a notification. TpDest is stored as WNotifDest.Tipo, and ColabID is stored
    ''' alongside Email.
    ''' </summary>
    Public Class NotifDest
        ''' <summary>
        ''' These values are written as a tinyint and compared against the Tipo column in
        ''' SendEmails.
        ''' </summary>
        Enum enumTpDest
            [TO] = 1
            CC = 2
            BCC = 3
        End Enum

        Public Sub New(ByVal ColabID As Integer, ByVal Email As String, ByVal TpDest As NotifDest.enumTpDest)
            _ColabID = ColabID
            _Email = Email
            _TpDest = TpDest
        End Sub
        ''' <summary>
        ''' The default recipient has ColabID -1 and an empty Email. An empty Email is skipped by
        ''' InserirNotificacao but stored by the single-recipient overloads.
        ''' </summary>
        Public Sub New()
            _ColabID = -1
            _Email = String.Empty
            _TpDest = BNotif.NotifDest.enumTpDest.TO
        End Sub

        Public Property ColabID() As Integer
            Get
                Return _ColabID
            End Get
            Set(ByVal Value As Integer)
                _ColabID = Value
            End Set
        End Property
        Public Property Email() As String
            Get
                Return _Email
            End Get
            Set(ByVal Value As String)
                _Email = Value
            End Set
        End Property
        Public Property TpDest() As NotifDest.enumTpDest
            Get
                Return _TpDest
            End Get
            Set(ByVal Value As NotifDest.enumTpDest)
                _TpDest = Value
            End Set
        End Property
        Private _ColabID As Integer
        Private _Email As String
        Private _TpDest As NotifDest.enumTpDest
    End Class

    ''' <summary>
    ''' A named attachment whose bytes go into WNotifAttach.Attach.
    ''' </summary>
    Public Class NotifAttach

        Public Sub New(ByVal attachName As String, ByVal attach() As Byte)
            _AttachName = attachName
            _Attach = attach
        End Sub
        Public Sub New()
            _AttachName = String.Empty
            _Attach = Nothing
        End Sub
        Public Property AttachName() As String
            Get
                Return _AttachName
            End Get
            Set(ByVal Value As String)
                _AttachName = Value
            End Set
        End Property
        ''' <summary>
        ''' The property is typed as Array but stores a Byte(); assigning any other array type fails
        ''' in the CType cast.
        ''' </summary>
        Public Property Attach() As Array
            Get
                Return _Attach
            End Get
            Set(ByVal Value As Array)
                _Attach = CType(Value, Byte())
            End Set
        End Property
        Private _AttachName As String
        Private _Attach() As Byte
    End Class

    ''' <summary>
    ''' Inserts the WNotif header row and returns the id that DBHelper.InsertAndGetID yields, which
    ''' the callers use as NotifID for the child rows. The insert runs on the given transaction.
    ''' </summary>
    Private Function Insert(ByRef transUpdate As SqlTransaction, ByVal assunto As String, ByVal mensagem As String, _
    ByVal dataEnvio As Date, ByVal accountID As Integer, ByVal tipo As enumTipoMensagem, ByVal ModuloId As Integer?, ByVal RegistoId As String) As Integer

        Dim S As System.Text.StringBuilder
        Dim ht() As Object = Nothing

        DBHelper.LimpaParametros(ht)
        DBHelper.AdicionaParametros(ht, "@Assunto", SqlDbType.VarChar, assunto)
        DBHelper.AdicionaParametros(ht, "@Mensagem", SqlDbType.Text, mensagem)
        DBHelper.AdicionaParametros(ht, "@DataEnv", SqlDbType.DateTime, dataEnvio)
        ' The row starts out unsent with zero errors, an empty error message and a fixed
        ' placeholder DataProc value; SendEmails and SendSMSs later overwrite DataProc with
        ' GETDATE().
        DBHelper.AdicionaParametros(ht, "@DataProc", SqlDbType.DateTime, New Date(1901, 1, 1))
        DBHelper.AdicionaParametros(ht, "@ErrorMsg", SqlDbType.VarChar, "")
        DBHelper.AdicionaParametros(ht, "@ErrorCount", SqlDbType.TinyInt, 0)
        DBHelper.AdicionaParametros(ht, "@Enviado", SqlDbType.Bit, False)
        DBHelper.AdicionaParametros(ht, "@AccountID", SqlDbType.Int, accountID)
        DBHelper.AdicionaParametros(ht, "@Tipo", SqlDbType.Int, CInt(tipo))
        DBHelper.AdicionaParametros(ht, "@ModuloId", SqlDbType.Int, BUtils.ACNullableInt(ModuloId))
        ' RegistoId is cut to its first 2000 characters; for example, a 2500-character id keeps
        ' characters 1 to 2000.
        DBHelper.AdicionaParametros(ht, "@RegistoId", SqlDbType.VarChar, BUtils.ACNullableStr(If(BUtils.ACStr(RegistoId).Length > 2000, RegistoId.Substring(0, 2000), RegistoId)))

        S = New System.Text.StringBuilder
        S.Append("INSERT INTO [WNotif]")
        S.Append("           ([Assunto]")
        S.Append("           , [Mensagem]")
        S.Append("           , [DataEnt]")
        S.Append("           , [DataEnv]")
        S.Append("           , [DataProc]")
        S.Append("           , [ErrorMsg]")
        S.Append("           , [ErrorCount]")
        S.Append("           , [Enviado]")
        S.Append("           , [AccountID]")
        S.Append("           , [Tipo]")
        S.Append("           , [ModuloId]")
        S.Append("           , [RegistoId])")
        S.Append("     VALUES")
        S.Append("           (@Assunto")
        S.Append("           , @Mensagem")
        ' DataEnt is set by the server clock, while DataEnv is the caller's date and controls when
        ' the queue picks the row up.
        S.Append("           , GETDATE()")
        S.Append("           , @DataEnv")
        S.Append("           , @DataProc")
        S.Append("           , @ErrorMsg")
        S.Append("           , @ErrorCount")
        S.Append("           , @Enviado")
        S.Append("           , @AccountID")
        S.Append("           , @Tipo")
        S.Append("           , @ModuloId")
        S.Append("           , @RegistoId)")

        Return DBHelper.InsertAndGetID(transUpdate, S.ToString, ht)

    End Function

    ''' <summary>
    ''' Inserts one WNotifDest row under the given transaction with the class command timeout of 120
    ''' seconds.
    ''' </summary>
    Private Sub InsertDest(ByRef transUpdate As SqlTransaction, ByVal notifID As Integer, ByVal ln As Integer _
    , ByVal destinatario As NotifDest)
        Dim S As System.Text.StringBuilder = New System.Text.StringBuilder

        S.Append("INSERT INTO [WNotifDest]")
        S.Append("           ([NotifID]")
        S.Append("           , [Ln]")
        S.Append("           , [Tipo]")
        S.Append("           , [Email]")
        S.Append("           , [ColabID])")
        S.Append("     VALUES ")
        S.Append("           (@NotifID")
        S.Append("           , @Ln")
        S.Append("           , @Tipo")
        S.Append("           , @Email")
        S.Append("           , @ColabID)")

        Dim ht() As Object = Nothing

        DBHelper.LimpaParametros(ht)
        DBHelper.AdicionaParametros(ht, "@NotifID", SqlDbType.Int, notifID)
        DBHelper.AdicionaParametros(ht, "@Ln", SqlDbType.Int, ln)
        ' The recipient kind is stored as its enum number (1 TO, 2 CC, 3 BCC), which SendEmails
        ' maps back to the To, Cc and Bcc lists.
        DBHelper.AdicionaParametros(ht, "@Tipo", SqlDbType.TinyInt, destinatario.TpDest)
        DBHelper.AdicionaParametros(ht, "@Email", SqlDbType.VarChar, destinatario.Email)
        DBHelper.AdicionaParametros(ht, "@ColabID", SqlDbType.Int, destinatario.ColabID)

        DBHelper.ExecuteUpdate(transUpdate, S.ToString, ht, Me.BNotif_CommandTimeout)
    End Sub

    ''' <summary>
    ''' Inserts one WNotifAttach row under the given transaction.
    ''' </summary>
    Private Sub InsertAttach(ByRef transUpdate As SqlTransaction, ByVal notifID As Integer, ByVal ln As Integer, ByVal attach As NotifAttach)
        Dim S As System.Text.StringBuilder = New System.Text.StringBuilder

        S.Append("INSERT INTO [WNotifAttach]")
        S.Append("           ([NotifID]")
        S.Append("           , [Ln]")
        S.Append("           , [AttachName]")
        S.Append("           , [Attach])")
        S.Append("     VALUES ")
        S.Append("           (@NotifID")
        S.Append("           , @Ln")
        S.Append("           , @AttachName")
        S.Append("           , @Attach)")

        Dim ht() As Object = Nothing

        DBHelper.LimpaParametros(ht)
        DBHelper.AdicionaParametros(ht, "@NotifID", SqlDbType.Int, notifID)
        DBHelper.AdicionaParametros(ht, "@Ln", SqlDbType.Int, ln)
        ' The name is cut to its first 500 characters with Left.
        DBHelper.AdicionaParametros(ht, "@AttachName", SqlDbType.VarChar, Left(attach.AttachName, 500))
        DBHelper.AdicionaParametros(ht, "@Attach", SqlDbType.Image, attach.Attach)

        DBHelper.ExecuteUpdate(transUpdate, S.ToString, ht, Me.BNotif_CommandTimeout)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Fixes the account id that will be stamped on every notification this instance inserts.
    ''' </summary>
    Public Sub New(ByVal accountID As Integer)
        _AccountID = accountID
    End Sub
    ''' <summary>
    ''' Stored in WNotif.Tipo. The email loop reads only 1 and the SMS loop reads only 2.
    ''' </summary>
    Public Enum enumTipoMensagem
        HTML = 1

        ''' <summary>
        ''' Mensagem simples (text/plain)
        ''' </summary>
        ''' <remarks></remarks>
        Texto = 2
        Listagem = 3
    End Enum

#Region "Properties"
    ''' <summary>
    ''' Command timeout, in seconds, for the recipient and attachment inserts.
    ''' </summary>
    Private BNotif_CommandTimeout As Integer = 120
#End Region

    ''' <summary>
    ''' TLS choice passed to Send; each value maps to the matching SecurityProtocolType setting.
    ''' </summary>
    Public Enum TlsTypes
        Tls10 = 10

        Tls11 = 11

        Tls12 = 12

        Tls13 = 13
    End Enum

    ''' <summary>
    ''' Only Tls13 is read in this class, and it is cast to SecurityProtocolType in Send.
    ''' </summary>
    Public Enum TlsTypesProtocol
        Tls10 = 192

        Tls11 = 768

        Tls12 = 3072

        Tls13 = 12288
    End Enum

    ''' <summary>
    ''' Sends SMS through one of two HTTP providers configured by a WNotifAccount row. The
    ''' constructor fixes the provider, the URL templates, the sender number, the prefix and the
    ''' credentials, and EnviaSMS dispatches on that provider. Erro holds the last failure text.
    ''' </summary>
    Public Class SendSMS
        Public Enum SMSProviders
            YourDotStore = 1
            QuatroMovel = 2
        End Enum
        Private _R As System.Data.DataRow = Nothing
        ''' <summary>
        ''' Minimum credit balance. A send is refused when the balance is at or below this value,
        ''' which the constructor sets to 2 for provider 1 and 0 for provider 2.
        ''' </summary>
        Private _LimiteCreditos As Decimal = 2
        Private _Provider As BNotif.SendSMS.SMSProviders

        ''' <summary>
        ''' Splits "(prefix)number" text on ")". With b = 1 it returns the number part, and with any
        ''' other b it returns the prefix without "(". For example, "(351)912345678" gives
        ''' "912345678" and "351". Text without ")" has no prefix, and a first part that does not
        ''' start with "(" gives an empty prefix.
        ''' </summary>
        Private Function getPhone(ByVal s As String, ByVal b As Byte) As String
            Dim Ret As String
            Dim tmp() As String = s.Split(")")
            If tmp.Length > 1 Then
                If tmp(0).Substring(0, 1) = "(" Then
                    tmp(0) = tmp(0).Substring(1)
                Else
                    tmp(0) = ""
                End If
            Else
                tmp = New String() {"", tmp(0)}
            End If
            If b = 1 Then
                Ret = tmp(1)
            Else
                Ret = tmp(0)
            End If
            Return Ret
        End Function

        ''' <summary>
        ''' Index 0 holds the send URL template and index 1 the credit-check URL template; both are
        ''' filled from the DefaultBCC column.
        ''' </summary>
        Private _URL(2) As String
        ''' <summary>
        ''' Builds the provider settings from an account row. Account columns are reused: DefaultCC
        ''' becomes the sub-user id, DefaultBCC holds two URL paths, SMTPFrom holds the sender
        ''' number, SMTPPort the gateway, and SMTPUserName and SMTPPassword the credentials.
        ''' </summary>
        Public Sub New(ByRef R As System.Data.DataRow)
            _R = R
            ' The provider is chosen by a marker text in SMTPHost, compared in upper case. If both
            ' markers appear, the second check wins and sets its own credit limit.
            Dim smtpHost As String = _R("SMTPHost")

            _Provider = 0
            If smtpHost.ToUpper.Contains("4MOVEL") Then
                _Provider = SMSProviders.QuatroMovel
                _LimiteCreditos = 0
            End If

            If smtpHost.ToUpper.Contains("YOURDOTSTORE") Then
                _Provider = SMSProviders.YourDotStore
                _LimiteCreditos = 2
            End If

            If _Provider = 0 Then _R = Nothing

            ' A DefaultCC value, when present, is sent as the X_suid parameter by provider 1.
            If Not IsDBNull(_R("DefaultCC")) Then _SMSX_Suid = _R("DefaultCC")

            ' DefaultBCC is split on "#": the first part is appended to SMTPHost to form the send
            ' URL and the second part forms the credit URL. For example, "/send?a=1#/cred?b=2"
            ' yields host + "/send?a=1" and host + "/cred?b=2".
            If Not IsDBNull(_R("DefaultBCC")) Then
                Dim ad() As String = _R("DefaultBCC").ToString.Split("#")
                _URL(0) = smtpHost + ad(0)
                _URL(1) = smtpHost + ad(1)
            End If

            ' SMTPFrom is parsed twice, once for the sender number and once for the country prefix
            ' that ValidaTelefone applies.
            _SMSPhoneFrom = getPhone(_R("SMTPFrom"), 1)
            _SMSPrefix = getPhone(_R("SMTPFrom"), 2)

            ' A non-zero SMTPPort fixes the provider-1 gateway; with port 0 the gateway is chosen
            ' per message.
            If Not _R("SMTPPort") = 0 Then _SMSX_GateWay = _R("SMTPPort").ToString

            _SMSUid = _R("SMTPUserName").ToString
            _SMSPwd = _R("SMTPPassword").ToString
        End Sub

        ''' <summary>
        ''' Compares an account id with the ID of the row this object was built from; it returns
        ''' False when no row is held.
        ''' </summary>
        Public Function IsSameProvider(ID As Integer) As Boolean
            If IsNothing(_R) Then
                Return False
            Else
                Return _R("ID") = ID
            End If
        End Function


        Private _SMSUid As String = ""
        Private _SMSPwd As String = ""
        Private _SMSX_Suid As String = ""
        Private _SMSX_GateWay As String = ""
        Private _SMSPrefix As String = ""
        Private _SMSPhoneFrom As String = ""

        ''' <summary>
        ''' Message of the last failure. The send and credit routines reset it at their start and
        ''' callers read it after a False return.
        ''' </summary>
        Public Erro As String = ""

        ''' <summary>
        ''' Dispatches on the provider fixed in the constructor and returns False when no provider
        ''' matched.
        ''' </summary>
        Public Function EnviaSMS(ByVal PhoneTo As String, ByVal mensagem As String) As Boolean
            Select Case _Provider
                Case SMSProviders.YourDotStore
                    Return SendSMS_YourDotStore(PhoneTo, mensagem)
                Case SMSProviders.QuatroMovel
                    Return SendSMS_4Movel(PhoneTo, mensagem)
                Case Else
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Returns the provider's credit balance, or 0 when no provider matched; provider 2's
        ''' decimal balance is truncated to Integer.
        ''' </summary>
        Public Function getCreditosSMS() As Integer
            Select Case _Provider
                Case SMSProviders.YourDotStore
                    Return getSMSCredits_YourDotStore()
                Case SMSProviders.QuatroMovel
                    Return getSMSCredits_4Movel
                Case Else
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Provider-1 send. It validates both numbers, checks that the balance is above
        ''' LimiteCreditos, then fills the template's query parameters and calls the send URL. Every
        ''' key it sets must already exist in the template's query string, or getKeyIndex throws and
        ''' the send fails with that message.
        ''' </summary>
        Public Function SendSMS_YourDotStore(ByVal CellNumber As String, ByVal SMSMsg As String) As Boolean
            Dim mensagemCodificada As String
            Dim u() As String
            Dim WC As System.Net.WebClient

            Dim Result As String
            Dim CreditosIni(2) As Decimal

            Try
                Erro = ""

                CreditosIni(0) = 0
                CreditosIni(1) = 0

                ' ValidaTelefone takes the number ByRef, so a 9-digit number comes back with the
                ' prefix prepended. That applies to the _SMSPhoneFrom field and to CellNumber, and
                ' the prefixed values are what get sent.
                If Not ValidaTelefone(_SMSPhoneFrom) Then
                    Erro = String.Format("Nº de telefone não é válido (Origem, ver configuração)! ({0})", _SMSPhoneFrom)
                    Return False
                End If
                If Not ValidaTelefone(CellNumber) Then
                    Erro = String.Format("Nº de telefone não é válido! ({0})", CellNumber)
                    Return False
                End If


                ' The credit check resets Erro and sets it on failure, so the following line tells
                ' a failed lookup apart from a zero balance.
                CreditosIni(0) = getSMSCredits_YourDotStore()

                If Erro.Length > 0 Then Return False

                ' For example, with limit 2 a balance of 2 is refused and a balance of 3 is
                ' allowed.
                If CreditosIni(0) <= LimiteCreditos Then
                    Erro = String.Format("Não há créditos suficientes para envio da mensagem SMS! ({0})", CreditosIni(0))
                    Return False
                End If

                ' The message is URL-encoded twice, so a space becomes "+" and then "%2b" in the
                ' value placed into the query.
                mensagemCodificada = System.Web.HttpUtility.UrlEncode(System.Web.HttpUtility.UrlEncode(SMSMsg))

                ' Gateway choice: "2" by default, the configured gateway when one is set, and "1"
                ' for any message longer than 130 characters whatever else applies.
                Dim gw As String = "2"
                If Not String.IsNullOrEmpty(_SMSX_GateWay) Then gw = _SMSX_GateWay
                If SMSMsg.Length > 130 Then gw = "1"

                ' The template is split at "?": the part before it becomes BaseAddress and the
                ' part after it is parsed into the query collection that the Set calls overwrite.
                u = _URL(0).Split(New Char() {"?"c})
                WC = New System.Net.WebClient()
                WC.BaseAddress = u(0)
                WC.Credentials = Nothing

                WC.QueryString.Add(System.Web.HttpUtility.ParseQueryString(u(1)))

                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_user")), SafeUID(_SMSUid))
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_password")), _SMSPwd)
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_to")), CellNumber)
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_text")), mensagemCodificada)
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_from")), _SMSPhoneFrom)
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_gateway")), gw)
                ' Without a sub-user id the X_suid parameter is removed from the query instead of
                ' being sent empty.
                If String.IsNullOrEmpty(_SMSX_Suid) Then
                    WC.QueryString.Remove("X_suid")
                Else
                    WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_suid")), _SMSX_Suid)
                End If
                ' DownloadString("") requests BaseAddress with the query collection appended.
                Result = WC.DownloadString("")
                If Result.StartsWith("ERR") Then
                    Erro = Result
                    ' An "ERR" reply is retried once on gateway "1", but only when no gateway is
                    ' configured; the second reply decides the outcome.
                    If String.IsNullOrEmpty(_SMSX_GateWay) Then
                        Erro = ""
                        WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_gateway")), "1")
                        Result = WC.DownloadString("")
                        If Result.StartsWith("ERR") Then
                            Erro = Result
                        End If
                    End If
                End If

                ' After a successful send the balance is read again. That read resets Erro, and
                ' any failure in it is set in Erro and makes the method return False.
                If String.IsNullOrEmpty(Erro) Then CreditosIni(1) = getSMSCredits_YourDotStore()
                WC = Nothing
            Catch ex As Exception
                Erro = ex.Message
            End Try

            If Erro.Length > 0 Then
                CreditosIni(0) = 0
                CreditosIni(1) = 0
                Return False
            End If

            Return True
        End Function


        ''' <summary>
        ''' Reads the provider-1 balance from the credit URL. A reply starting with "OK" is parsed
        ''' from index 4 up to the last ".", so "OK: 15.00" gives 15. Without a "." the rest of the
        ''' text from index 4 is used. The Decimal is returned as Integer.
        ''' </summary>
        Public Function getSMSCredits_YourDotStore() As Integer
            Dim u() As String
            Dim WC As System.Net.WebClient
            Dim Result As String
            Dim Creditos As Decimal
            Try
                Erro = ""
                Creditos = 0


                u = _URL(1).Split(New Char() {"?"c})
                WC = New System.Net.WebClient()
                WC.BaseAddress = u(0)
                WC.Credentials = Nothing

                WC.QueryString.Add(System.Web.HttpUtility.ParseQueryString(u(1)))

                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_user")), _SMSUid)
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_password")), _SMSPwd)

                If String.IsNullOrEmpty(_SMSX_Suid) Then
                    WC.QueryString.Remove("X_suid")
                Else
                    WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "X_suid")), _SMSX_Suid)
                End If

                Result = WC.DownloadString("")

                ' A reply shorter than two characters makes Substring throw, and the outer catch
                ' turns that into Erro with a balance of 0.
                If Result.Substring(0, 2) = "OK" Then
                    Try
                        Creditos = Result.Substring(4, Result.LastIndexOf(".") - 4)
                    Catch ex2 As Exception
                        Try
                            Creditos = Result.Substring(4, Result.Length - 4)
                        Catch ex3 As Exception
                            Erro = "Resposta: " & Result
                            Creditos = 0
                        End Try
                    End Try
                Else
                    Erro = "Resposta: " & Result
                    Creditos = 0
                End If

            Catch ex As Exception
                Erro = ex.Message
                Creditos = 0
            End Try

            Return Creditos
        End Function


        ''' <summary>
        ''' Provider-2 send, with the same validation and credit-limit checks as provider 1. It uses
        ''' the user, password, telefone and mensagem keys, and success means a reply starting with
        ''' "200-".
        ''' </summary>
        Public Function SendSMS_4Movel(ByVal CellNumber As String, ByVal SMSMsg As String) As Boolean
            Dim WC As System.Net.WebClient
            Dim Result As String
            Dim CreditosIni(2) As Decimal

            Try
                Erro = ""

                CreditosIni(0) = 0
                CreditosIni(1) = 0

                If Not ValidaTelefone(_SMSPhoneFrom) Then
                    Erro = String.Format("Nº de telefone não é válido (Origem, ver configuração)! ({0})", _SMSPhoneFrom)
                    Return False
                End If
                If Not ValidaTelefone(CellNumber) Then
                    Erro = String.Format("Nº de telefone não é válido! ({0})", CellNumber)
                    Return False
                End If


                CreditosIni(0) = getSMSCredits_4Movel()

                If Erro.Length > 0 Then Return False

                If CreditosIni(0) <= LimiteCreditos Then
                    Erro = String.Format("Não há créditos suficientes para envio da mensagem SMS! ({0})", CreditosIni(0))
                    Return False
                End If

                Dim u As String() = _URL(0).Split(New Char() {"?"c})
                WC = New System.Net.WebClient()
                WC.BaseAddress = u(0)
                WC.Credentials = Nothing

                WC.QueryString.Add(System.Web.HttpUtility.ParseQueryString(u(1)))

                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "user")), SafeUID(_SMSUid))
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "password")), _SMSPwd)
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "telefone")), CellNumber)
                ' Unlike provider 1, the message here is URL-encoded only once, through SafeMsg.
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "mensagem")), SafeMsg(SMSMsg))


                Result = WC.DownloadString("")

                If Result.StartsWith("200-") Then
                    CreditosIni(1) = getSMSCredits_4Movel()
                Else
                    Erro = Result
                End If

                WC = Nothing
            Catch ex As Exception
                Erro = ex.Message
            End Try

            If Erro.Length > 0 Then
                CreditosIni(0) = 0
                CreditosIni(1) = 0
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Reads the provider-2 balance. A "200-" reply is parsed by getSMSCredit_4Movel, and any
        ''' other reply sets Erro and leaves the balance at 0.
        ''' </summary>
        Public Function getSMSCredits_4Movel() As Decimal
            Dim WC As System.Net.WebClient
            Dim Result As String
            Dim Creditos As Decimal
            Try
                Dim URLGetCredit As String = _URL(1)
                Erro = ""

                Creditos = 0

                WC = New System.Net.WebClient()
                Dim ss As String() = URLGetCredit.Split(New Char() {"?"c})
                WC.BaseAddress = ss(0)
                WC.Credentials = Nothing

                WC.QueryString.Add(System.Web.HttpUtility.ParseQueryString(ss(1)))

                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "user")), SafeUID(_SMSUid))
                WC.QueryString.Set(WC.QueryString.Keys(getKeyIndex(WC.QueryString.Keys, "password")), _SMSPwd)


                Result = WC.DownloadString("")

                If Result.StartsWith("200-") Then
                    Creditos = getSMSCredit_4Movel(Result)
                Else
                    Erro = "Resposta: " & Result
                End If

                WC = Nothing
            Catch ex As Exception
                Erro = ex.Message
            End Try

            Return Creditos
        End Function

        ''' <summary>
        ''' Walks the reply backwards to the last ")" and collects characters until the matching
        ''' "(", then parses them with "," as the decimal separator. For example, "200-OK (12,5)"
        ''' gives 12.5.
        ''' </summary>
        Private Function getSMSCredit_4Movel(ByVal r As String) As Decimal
            Dim n As Long
            Dim NoParent As Boolean
            Dim Ret As String = ""
            Dim nfo As New System.Globalization.NumberFormatInfo
            nfo.NumberDecimalSeparator = ","
            NoParent = False

            For n = Len(r) - 1 To 0 Step -1
                If Not NoParent Then
                    NoParent = (r(n) = ")")
                Else
                    If r(n) = "(" Then Exit For
                    Ret = r(n) & Ret
                End If
            Next
            Return Convert.ToDecimal(Ret, nfo)
        End Function

        ''' <summary>
        ''' Only "@" is escaped in the user id; other characters are passed through unchanged.
        ''' </summary>
        Private Function SafeUID(ByVal s As String) As String
            Return s.Replace("@", "%40")
        End Function

        ''' <summary>
        ''' Used only for the provider-2 message; provider 1 encodes its text inline, twice.
        ''' </summary>
        Private Function SafeMsg(ByVal s As String) As String
            ' Spaces become "+", and "&", "#", "%" and the like are escaped.
            Return System.Web.HttpUtility.UrlEncode(s)
        End Function

        ''' <summary>
        ''' Linear search for a key's position in the query collection, so that Set can be called
        ''' with the collection's own key string. A missing key throws instead of returning -1.
        ''' </summary>
        Private Function getKeyIndex(ByRef c As Specialized.NameObjectCollectionBase.KeysCollection, ByVal n As String) As Integer
            Dim t = 0
            For Each itm In c
                If itm = n Then Return t
                t += 1
            Next
            Throw New Exception(String.Format("Key '{0}' not found!", n))
        End Function

        ''' <summary>
        ''' Checks that the number converts to a Long. When a prefix is configured, a 9-digit number
        ''' gets the prefix prepended through the ByRef argument, and the result must start with the
        ''' prefix. For example, with prefix "351", "912345678" becomes "351912345678" and passes.
        ''' </summary>
        Public Function ValidaTelefone(ByRef cellNumber As String) As Boolean
            Dim i As Long
            Dim fixo As Boolean

            ' An empty prefix means SMTPFrom had no "(...)" part, and then only the numeric check
            ' applies.
            fixo = (_SMSPrefix <> "")

            If fixo Then
                Try
                    i = cellNumber
                Catch ex As Exception
                    Return False
                End Try

                If (cellNumber.Length <> 9) AndAlso (cellNumber <> 12) AndAlso (Not cellNumber.StartsWith(_SMSPrefix)) Then
                    Return False
                End If

                If cellNumber.Length = 9 Then cellNumber = _SMSPrefix & cellNumber
                If Not cellNumber.StartsWith(_SMSPrefix) Then
                    Return False
                End If
            Else
                Try
                    i = cellNumber
                Catch ex As Exception
                    Return False
                End Try
            End If

            Return True
        End Function

        ''' <summary>
        ''' Exposes the limit that the send routines compare the balance against before sending.
        ''' </summary>
        Public ReadOnly Property LimiteCreditos
            Get
                Return _LimiteCreditos
            End Get
        End Property
    End Class

End Class
