Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports Lanletia.GalveTor.Shared.Libraries.Performance

Public Class DBHelper

    ''' <summary>
    ''' Passed as the third argument to every SQLMonitor built in this class, so changing it affects
    ''' only calls made after the change.
    ''' </summary>
    Public Shared LogToPerformanceAPI As Boolean = False

    ''' <summary>
    ''' Carries a column name, value and SQL type as one object, whereas the query helpers below
    ''' take parameters as flat (name, type, value) triples in an Object array.
    ''' </summary>
    Public Class Parameter
        Public ColumnName As String
        Public Value As Object
        Public SqlDbType As SqlDbType
    End Class

    ''' <summary>
    ''' Backing field for LogAllQueries; writes go through the property so that the Instance renewal
    ''' rule below is kept.
    ''' </summary>
    Private Shared _LogAllQueries As Boolean = False

    ''' <summary>
    ''' Tags each logged query block and is handed to every SQLMonitor; a new Guid is made when the
    ''' class is first used and again whenever LogAllQueries changes value.
    ''' </summary>
    Public Shared Instance As Guid = Guid.NewGuid

    Public Shared Property LogAllQueries As Boolean
        Get
            Return _LogAllQueries
        End Get
        Set(value As Boolean)
            ' Only a real change renews Instance: setting True when it is already True keeps the
            ' same Guid, so log blocks written between two toggles share one id.
            If _LogAllQueries <> value Then
                Instance = Guid.NewGuid
            End If

            _LogAllQueries = value
        End Set
    End Property

#Region "Log Management"

    ''' <summary>
    ''' Overload for callers with no timing figure; the milliseconds line of the log block is then
    ''' left empty.
    ''' </summary>
    Public Shared Sub LogDebug(command As String, parametrosSQL() As Object)
        LogDebug(command, parametrosSQL, Nothing)
    End Sub

    Public Shared Sub LogDebug(command As String, parametrosSQL() As Object, milliseconds As Integer?)
        ' A Nothing array is replaced by an empty one before ParametersToString sees it; because
        ' the parameter is ByVal here, only this call's copy changes, never the caller's variable.
        If parametrosSQL Is Nothing Then
            LimpaParametros(parametrosSQL)
        End If

        ' Nothing is measured or formatted unless LogAllQueries is on, so the debug path costs
        ' nothing when logging is off.
        If LogAllQueries Then
            Dim memoryATM As Long
            ' Working set converted from bytes to megabytes; for example 268435456 bytes / 1024 /
            ' 1024 gives 256. The division yields a Double, which is rounded when it is stored in
            ' the Long.
            memoryATM = Diagnostics.Process.GetCurrentProcess().WorkingSet64 / 1024 / 1024
            Dim baseText As String = String.Format("--INSTANCE: {0}", Instance.ToString())
            ' The same command text always gives the same hash within one process, so repeated
            ' runs of one query can be matched across log blocks without comparing the full text.
            Dim hash As String = String.Format("--HASH: {0}", command.GetHashCode())
            Dim mem As String = String.Format("--TOTAL MEMORY: {0}", memoryATM)
            ' A Nothing milliseconds value formats as an empty string, leaving the label with no
            ' number after it.
            Dim millisecondsText As String = String.Format("--TOTAL MILLISECONDS: {0}", milliseconds)

            ' Block layout: header, instance, hash, memory and milliseconds lines, a blank line,
            ' the parameters rendered as declare statements, a blank line, the command text, a
            ' blank line and the closing marker, with CRLF between parts.
            BError.LogDebug(String.Format("--#### SQL QUERY ####{0}{1}{0}{2}{0}{3}{0}{4}{0}{0}{5}{0}{6}{0}{0}--#### END SQL QUERY ####{0}", vbCrLf, baseText, hash, mem, millisecondsText, ParametersToString(parametrosSQL), command))
        End If
    End Sub

    ''' <summary>
    ''' Short form that always rethrows, so every helper here that calls it in a Catch logs the
    ''' failure and then lets the exception reach its own caller.
    ''' </summary>
    Public Shared Sub LogError(ex As Exception, command As String, parametrosSQL() As Object)
        LogError(ex, command, parametrosSQL, True)
    End Sub

    Public Shared Sub LogError(ex As Exception, command As String, parametrosSQL() As Object, throwException As Boolean)
        If parametrosSQL Is Nothing Then
            LimpaParametros(parametrosSQL)
        End If

        ' The logged text is the exception message, then the parameters as declare statements,
        ' then the command, one per line.
        BError.LogSystemError(String.Format("{1}{0}{2}{0}{3}", vbCrLf, ex.Message, ParametersToString(parametrosSQL), command))

        If throwException Then
            ' Throw ex restarts the exception's stack trace at this line, so the trace seen by
            ' callers begins in LogError rather than at the original failure.
            Throw ex
        End If
    End Sub

#End Region

#Region "Converts"

    ''' <summary>
    ''' Turns Nothing into DBNull.Value for use as a parameter value; any other object, including an
    ''' empty string or zero, is returned unchanged.
    ''' </summary>
    Public Shared Function CObjectToDatabase(objeto As Object) As Object
        If objeto Is Nothing Then
            Return DBNull.Value
        Else
            Return objeto
        End If
    End Function

    ''' <summary>
    ''' DBNull becomes Nothing; any other value goes through CInt, so a Nothing argument (which is
    ''' not DBNull) gives 0 and non-numeric text throws InvalidCastException.
    ''' </summary>
    Public Shared Function CIntNullable(valor As Object) As Integer?
        If Not valor Is DBNull.Value Then
            Return CInt(valor)
        Else : Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same pattern for dates: DBNull gives Nothing, while a Nothing argument is passed to CDate
    ''' and comes back as the default DateTime rather than Nothing.
    ''' </summary>
    Public Shared Function CDateNullable(valor As Object) As DateTime?
        If Not valor Is DBNull.Value Then
            Return CDate(valor)
        Else : Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Decimal version of the same pattern: DBNull gives Nothing and a Nothing argument gives 0.
    ''' </summary>
    Public Shared Function CDecNullable(valor As Object) As Decimal?
        If Not valor Is DBNull.Value Then
            Return CDec(valor)
        Else : Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Treats Nothing and DBNull alike as "no value" and returns True when the two arguments hold
    ''' the same value or are both absent.
    ''' </summary>
    Public Shared Function CDateNullableCompare(ByVal Value1 As Object, ByVal Value2 As Object) As Boolean
        ' Two absent values, in any mix of Nothing and DBNull, count as equal.
        If (Value1 Is Nothing OrElse Value1 Is DBNull.Value) AndAlso (Value2 Is Nothing OrElse Value2 Is DBNull.Value) Then
            Return True
        End If

        ' When this line is reached at most one side is absent, so if Value2 is absent the result
        ' is False whatever Value1 holds.
        If (Value1 IsNot Nothing OrElse Value1 IsNot DBNull.Value) AndAlso (Value2 Is Nothing OrElse Value2 Is DBNull.Value) Then
            Return False
        End If

        ' Mirror case: Value2 present and Value1 absent also gives False.
        If (Value2 IsNot Nothing OrElse Value2 IsNot DBNull.Value) AndAlso (Value1 Is Nothing OrElse Value1 Is DBNull.Value) Then
            Return False
        End If

        If Value1.GetType Is GetType(DateTime?) AndAlso Value2.GetType Is GetType(DateTime?) Then
            If CType(Value1, DateTime?).HasValue AndAlso CType(Value2, DateTime?).HasValue Then
                Return CType(Value1, DateTime?) <> CType(Value2, DateTime?)
            End If

            If Not CType(Value1, DateTime?).HasValue AndAlso Not CType(Value2, DateTime?).HasValue Then
                Return True
            End If

            Return False
        End If

        If Value1.GetType Is GetType(DateTime?) AndAlso Value2.GetType IsNot GetType(DateTime?) Then
            If Not CType(Value1, DateTime?).HasValue AndAlso (Value2 Is Nothing OrElse Value2 Is DBNull.Value) Then
                Return True
            End If

            If CType(Value1, DateTime?).HasValue Then
                Return CType(Value1, DateTime?).Value <> Value2
            End If

            Return False
        End If

        If Value2.GetType Is GetType(DateTime?) AndAlso Value1.GetType IsNot GetType(DateTime?) Then
            If Not CType(Value2, DateTime?).HasValue AndAlso (Value1 Is Nothing OrElse Value1 Is DBNull.Value) Then
                Return True
            End If

            If CType(Value2, DateTime?).HasValue Then
                Return CType(Value2, DateTime?).Value <> Value1
            End If

            Return False
        End If

        ' Fallback comparison is late-bound on the boxed values, so two DateTime values holding
        ' the same instant give True and different instants give False.
        If Value1 <> Value2 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Integer version of the comparison above: Nothing and DBNull both count as absent, two absent
    ''' values give True, and one absent value gives False.
    ''' </summary>
    Public Shared Function CIntNullableCompare(ByVal Value1 As Object, ByVal Value2 As Object) As Boolean
        If (Value1 Is Nothing OrElse Value1 Is DBNull.Value) AndAlso (Value2 Is Nothing OrElse Value2 Is DBNull.Value) Then
            Return True
        End If

        ' When this line is reached at least one side holds a value, so an absent Value2 means the
        ' values differ.
        If (Value1 IsNot Nothing OrElse Value1 IsNot DBNull.Value) AndAlso (Value2 Is Nothing OrElse Value2 Is DBNull.Value) Then
            Return False
        End If

        If (Value2 IsNot Nothing OrElse Value2 IsNot DBNull.Value) AndAlso (Value1 Is Nothing OrElse Value1 Is DBNull.Value) Then
            Return False
        End If

        If Value1.GetType Is GetType(Integer?) AndAlso Value2.GetType Is GetType(Integer?) Then
            If CType(Value1, Integer?).HasValue AndAlso CType(Value2, Integer?).HasValue Then
                Return CType(Value1, Integer?) <> CType(Value2, Integer?)
            End If

            If Not CType(Value1, Integer?).HasValue AndAlso Not CType(Value2, Integer?).HasValue Then
                Return True
            End If

            Return False
        End If

        If Value1.GetType Is GetType(Integer?) AndAlso Value2.GetType IsNot GetType(Integer?) Then
            If Not CType(Value1, Integer?).HasValue AndAlso (Value2 Is Nothing OrElse Value2 Is DBNull.Value) Then
                Return True
            End If

            If CType(Value1, Integer?).HasValue Then
                Return CType(Value1, Integer?).Value <> Value2
            End If

            Return False
        End If

        If Value2.GetType Is GetType(Integer?) AndAlso Value1.GetType IsNot GetType(Integer?) Then
            If Not CType(Value2, Integer?).HasValue AndAlso (Value1 Is Nothing OrElse Value1 Is DBNull.Value) Then
                Return True
            End If

            If CType(Value2, Integer?).HasValue Then
                Return CType(Value2, Integer?).Value <> Value1
            End If

            Return False
        End If

        ' Late-bound comparison of the boxed values: 5 and 5 give True, 5 and 6 give False.
        If Value1 <> Value2 Then
            Return False
        Else
            Return True
        End If

    End Function
#End Region

#Region "Connection, Transactions and DataSets"
    ''' <summary>
    ''' The values are set explicitly to 1 and 2, so the default 0 matches neither case in
    ''' EnableDisableContraints and leaves the state word empty.
    ''' </summary>
    Public Enum enumConstraintState
        Disable = 1
        Enable = 2
    End Enum

    ''' <summary>
    ''' Returns a connection that is already open; the caller owns it and must close or dispose it.
    ''' Open throws if the connection string is invalid or the server cannot be reached.
    ''' </summary>
    Public Shared Function CreateOpenConnection(ByVal conexao As String) As SqlConnection

        Dim connection As SqlConnection = Nothing

        connection = New SqlConnection(conexao)
        connection.Open()

        Return connection

    End Function

    ''' <summary>
    ''' The new connection can be reached only through the returned transaction's Connection
    ''' property, so the caller must close that connection after committing or rolling back.
    ''' </summary>
    Public Shared Function CreateTransactedConnection(ByVal conexao As String) As SqlTransaction

        Dim connection As SqlConnection = Nothing

        connection = New SqlConnection(conexao)
        connection.Open()

        Return connection.BeginTransaction

    End Function

    ''' <summary>
    ''' Opens its own connection, runs the central ExecuteDataSet with the given timeout and closes
    ''' the connection before returning the DataSet.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal conexao As String, sql As String, timout As Integer) As DataSet
        Dim connection As SqlConnection = CreateOpenConnection(conexao)
        Dim dset As DataSet = ExecuteDataSet(connection, sql, Nothing, Nothing, Nothing, timout)
        connection.Close()
        Return dset
    End Function

    Public Shared Function ExecuteDataSet(ByVal conexao As String, sql As String) As DataSet
        Dim connection As SqlConnection = CreateOpenConnection(conexao)
        Dim dset As DataSet = ExecuteDataSet(connection, sql, Nothing, Nothing, Nothing)
        connection.Close()
        Return dset
    End Function

    ''' <summary>
    ''' Same open-run-close pattern with parameter triples and the default command timeout.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal conexao As String, sql As String, parametrosSQL() As Object) As DataSet
        Dim connection As SqlConnection = CreateOpenConnection(conexao)
        Dim ds As DataSet = ExecuteDataSet(connection, sql, parametrosSQL, Nothing, Nothing)
        connection.Close()
        Return ds
    End Function

    Public Shared Function ExecuteDataSet(ByVal conexao As SqlConnection, sql As String) As DataSet
        Return ExecuteDataSet(conexao, sql, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Transaction overloads run on transaction.Connection and pass the transaction along;
    ''' SqlClient refuses to run a command on a connection with a pending local transaction unless
    ''' the command carries that transaction.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal transacao As SqlTransaction, sql As String) As DataSet
        Return ExecuteDataSet(transacao.Connection, sql, Nothing, transacao, Nothing)
    End Function

    Public Shared Function ExecuteDataSet(ByVal conexao As SqlConnection, sql As String, nomeTabela As String) As DataSet
        Return ExecuteDataSet(conexao, sql, Nothing, Nothing, nomeTabela)
    End Function

    Public Shared Function ExecuteDataSet(ByVal transacao As SqlTransaction, sql As String, nomeTabela As String) As DataSet
        Return ExecuteDataSet(transacao.Connection, sql, Nothing, transacao, nomeTabela)
    End Function

    Public Shared Function ExecuteDataSet(ByVal transacao As SqlTransaction, sql As String, parametrosSQL() As Object, nomeTabela As String) As DataSet
        Return ExecuteDataSet(transacao.Connection, sql, parametrosSQL, transacao, nomeTabela)
    End Function

    Public Shared Function ExecuteDataSet(ByVal transacao As SqlTransaction, sql As String, parametrosSQL() As Object, nomeTabela As String, timeout As Integer) As DataSet
        Return ExecuteDataSet(transacao.Connection, sql, parametrosSQL, transacao, nomeTabela, timeout)
    End Function

    ''' <summary>
    ''' Central DataSet loader that every other ExecuteDataSet overload reaches; the connection may
    ''' be closed or open, because the adapter opens a closed connection for Fill and closes it
    ''' again afterwards.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal conexao As SqlConnection, sql As String, parametrosSQL() As Object, transacao As SqlTransaction, nomeTabela As String, Optional timout As Integer = -1) As DataSet
        Dim ds As DataSet
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)
            ' Prefixing the batch lets the SELECT read uncommitted rows. In SQL Server this SET
            ' stays in effect on the connection after the batch, so later commands on the same
            ' connection read uncommitted too.
            sql = String.Format("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED; {0}", sql)
            ds = New DataSet
            Dim da As SqlDataAdapter = New SqlDataAdapter(sql, conexao)
            da.SelectCommand.Transaction = transacao
            ' -1 is the marker for "keep the command's default timeout"; any other value,
            ' including 0, is applied as given.
            If timout <> -1 Then
                da.SelectCommand.CommandTimeout = timout
            End If
            ' Parameters are added after the adapter has built its SelectCommand, because they
            ' must go onto that command.
            HandleObjectParameters(da.SelectCommand, parametrosSQL)
            ' With a name, rows go to that table in the DataSet; without one the adapter uses its
            ' default names "Table", "Table1" and so on.
            If nomeTabela IsNot Nothing Then
                da.Fill(ds, nomeTabela)
            Else : da.Fill(ds)
            End If
            monitor.StopAndLog(sql, parametrosSQL)
            Return ds
        Catch ex As Exception
            ' LogError rethrows by default, so a failed query surfaces as the original exception
            ' after it has been logged.
            LogError(ex, sql, parametrosSQL)
            Return Nothing
        End Try
    End Function

    Public Shared Sub FillDataSet(ByVal conexao As SqlConnection, ByVal sql As String, dataSet As DataSet, nomeTabela As String)
        ' Overloads without a timeout argument pass 60 seconds to the full FillDataSet.
        FillDataSet(conexao, sql, Nothing, Nothing, dataSet, nomeTabela, 60)
    End Sub

    Public Shared Sub FillDataSet(ByVal transacao As SqlTransaction, ByVal sql As String, dataSet As DataSet, nomeTabela As String)
        FillDataSet(transacao.Connection, sql, Nothing, transacao, dataSet, nomeTabela, 60)
    End Sub

    Public Shared Sub FillDataSet(ByVal conexao As String, ByVal sql As String, parametrosSQL() As Object, dataSet As DataSet, nomeTabela As String)
        FillDataSet(conexao, sql, parametrosSQL, dataSet, nomeTabela, 60)
    End Sub

    ''' <summary>
    ''' The connection is created unopened and the adapter opens and closes it during Fill; the
    ''' Finally disposes it even when LogError rethrows.
    ''' </summary>
    Public Shared Sub FillDataSet(ByVal conexao As String, ByVal sql As String, parametrosSQL() As Object, dataSet As DataSet, nomeTabela As String, timeout As Integer)
        Dim connection As New SqlConnection(conexao)

        Try
            FillDataSet(connection, sql, parametrosSQL, Nothing, dataSet, nomeTabela, timeout)
        Finally
            If connection.State <> ConnectionState.Closed Then connection.Close()
            connection.Dispose()
        End Try
    End Sub

    Public Shared Sub FillDataSetSchema(ByVal conexao As String, ByVal sql As String, parametrosSQL() As Object, dataSet As DataSet, nomeTabela As String)
        Dim connection As New SqlConnection(conexao)

        Try
            FillDataSetSchema(connection, sql, parametrosSQL, Nothing, dataSet, nomeTabela)
        Finally
            If connection.State <> ConnectionState.Closed Then connection.Close()
            connection.Dispose()
        End Try
    End Sub

    Public Shared Sub FillDataSet(ByVal conexao As String, ByVal sql As String, dataSet As DataSet, nomeTabela As String)

        Dim connection As New SqlConnection(conexao)

        Try
            FillDataSet(connection, sql, Nothing, Nothing, dataSet, nomeTabela, 60)
        Finally
            If connection.State <> ConnectionState.Closed Then connection.Close()
            connection.Dispose()
        End Try
    End Sub

    Public Shared Sub FillDataSet(ByVal transacao As SqlTransaction, ByVal sql As String, parametrosSQL() As Object, dataSet As DataSet, nomeTabela As String)
        FillDataSet(transacao.Connection, sql, parametrosSQL, transacao, dataSet, nomeTabela, 60)
    End Sub

    Public Shared Sub FillDataSet(ByVal transacao As SqlTransaction, ByVal sql As String, parametrosSQL() As Object, dataSet As DataSet, nomeTabela As String, timeout As Integer)
        FillDataSet(transacao.Connection, sql, parametrosSQL, transacao, dataSet, nomeTabela, timeout)
    End Sub

    Public Shared Sub FillDataSet(ByVal conexao As SqlConnection, ByVal sql As String, parametrosSQL() As Object, dataSet As DataSet, nomeTabela As String)
        FillDataSet(conexao, sql, parametrosSQL, Nothing, dataSet, nomeTabela, 60)
    End Sub

    Public Shared Sub FillDataSet(ByVal conexao As SqlConnection, ByVal sql As String, parametrosSQL() As Object, transacao As SqlTransaction, dataSet As DataSet, nomeTabela As String)
        FillDataSet(conexao, sql, parametrosSQL, transacao, dataSet, nomeTabela, 60)
    End Sub

    ''' <summary>
    ''' Loads rows into a DataSet the caller already owns, so several queries can fill tables of one
    ''' DataSet. When the named table exists, rows are added to it; rows whose primary key matches
    ''' an existing row replace that row's values.
    ''' </summary>
    Public Shared Sub FillDataSet(ByVal conexao As SqlConnection, ByVal sql As String, parametrosSQL() As Object, transacao As SqlTransaction, dataSet As DataSet, nomeTabela As String, timeout As Integer)
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)
            sql = String.Format("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED; {0}", sql)
            Using da As SqlDataAdapter = New SqlDataAdapter(sql, conexao)
                da.SelectCommand.Transaction = transacao
                If timeout <> -1 Then
                    da.SelectCommand.CommandTimeout = timeout
                End If
                HandleObjectParameters(da.SelectCommand, parametrosSQL)
                ' Rows go to the named table and are created under that name if the DataSet does
                ' not have it yet.
                da.Fill(dataSet, nomeTabela)
            End Using

            monitor.StopAndLog(sql, parametrosSQL)
        Catch ex As Exception
            LogError(ex, sql, parametrosSQL)
        End Try
    End Sub

    ''' <summary>
    ''' Builds only the table structure (columns, types, keys) under the given name without reading
    ''' any rows; SchemaType.Mapped applies the adapter's table and column mappings.
    ''' </summary>
    Public Shared Sub FillDataSetSchema(ByVal conexao As SqlConnection, ByVal sql As String, parametrosSQL() As Object, transacao As SqlTransaction, dataSet As DataSet, nomeTabela As String)
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" + sql
            Using da As SqlDataAdapter = New SqlDataAdapter(sql, conexao)
                da.SelectCommand.Transaction = transacao
                HandleObjectParameters(da.SelectCommand, parametrosSQL)
                da.FillSchema(dataSet, SchemaType.Mapped, nomeTabela)
            End Using

            monitor.StopAndLog(sql, parametrosSQL)
        Catch ex As Exception
            LogError(ex, sql, parametrosSQL)
        End Try
    End Sub

    ''' <summary>
    ''' Overloads without parameters or transaction pass Nothing to the full FillDataView.
    ''' </summary>
    Public Shared Sub FillDataView(ByVal conexao As SqlConnection, ByVal sql As String, dv As DataView)
        FillDataView(conexao, sql, Nothing, Nothing, dv)
    End Sub

    Public Shared Sub FillDataView(ByVal transacao As SqlTransaction, ByVal sql As String, dv As DataView)
        FillDataView(transacao.Connection, sql, Nothing, transacao, dv)
    End Sub

    ''' <summary>
    ''' Disposes the connection it created, even when the fill fails.
    ''' </summary>
    Public Shared Sub FillDataView(ByVal conexao As String, ByVal sql As String, parametrosSQL() As Object, dv As DataView)

        Dim connection As New SqlConnection(conexao)

        Try
            FillDataView(connection, sql, parametrosSQL, Nothing, dv)
        Finally
            connection.Dispose()
        End Try
    End Sub

    Public Shared Sub FillDataView(ByVal conexao As String, ByVal sql As String, dv As DataView)

        Dim connection As New SqlConnection(conexao)

        Try
            FillDataView(connection, sql, Nothing, Nothing, dv)
        Finally
            connection.Dispose()
        End Try
    End Sub

    Public Shared Sub FillDataView(ByVal transacao As SqlTransaction, ByVal sql As String, parametrosSQL() As Object, dv As DataView)
        FillDataView(transacao.Connection, sql, parametrosSQL, transacao, dv)
    End Sub

    Public Shared Sub FillDataView(ByVal conexao As SqlConnection, ByVal sql As String, parametrosSQL() As Object, dv As DataView)
        FillDataView(conexao, sql, parametrosSQL, Nothing, dv)
    End Sub

    ''' <summary>
    ''' Unlike the other loaders this one has no monitor and no Try, so errors reach the caller
    ''' without being logged. dv must already be bound to a table, because rows are added to
    ''' dv.Table and the view shows them through that table.
    ''' </summary>
    Public Shared Sub FillDataView(ByVal conexao As SqlConnection, ByVal sql As String, parametrosSQL() As Object, transacao As SqlTransaction, dv As DataView)
        sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" + sql
        Dim da As SqlDataAdapter = New SqlDataAdapter(sql, conexao)
        da.SelectCommand.Transaction = transacao
        HandleObjectParameters(da.SelectCommand, parametrosSQL)
        da.Fill(dv.Table)
    End Sub

    ''' <summary>
    ''' The caller owns the returned reader: CommandBehavior.CloseConnection makes closing the
    ''' reader close the connection opened here, so the reader must be closed or the connection
    ''' stays open.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal conexao As String, ByVal sql As String, parametrosSQL() As Object, Optional timout As Integer = -1) As SqlDataReader
        Dim connection As SqlConnection = Nothing
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            connection = CreateOpenConnection(conexao)
            ' The isolation prefix is added only when the text does not already set an isolation
            ' level, so a caller can choose its own level in the query.
            sql = HandleTransactionIsolationLevel(sql)
            Dim cmd As New SqlCommand(sql, connection)

            If timout <> -1 Then
                cmd.CommandTimeout = timout
            End If

            HandleObjectParameters(cmd, parametrosSQL)
            monitor.StopAndLog(sql, parametrosSQL)
            Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            ' On failure no reader is handed out, so the connection opened here is disposed before
            ' the error is logged and rethrown.
            If connection IsNot Nothing Then connection.Dispose()
            LogError(ex, sql, parametrosSQL)
            Return Nothing
        End Try
    End Function

    Public Shared Function ExecuteReader(ByVal conexao As String, ByVal sql As String, Optional timout As Integer = -1) As SqlDataReader
        Return ExecuteReader(conexao, sql, Nothing, timout)
    End Function

    ''' <summary>
    ''' Because of CloseConnection, closing the returned reader also closes the caller's connection,
    ''' which must be reopened before it is used again.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal conexao As SqlConnection, ByVal sql As String, parametrosSQL() As Object, Optional timout As Integer = -1) As SqlDataReader
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            sql = HandleTransactionIsolationLevel(sql)
            Dim cmd As New SqlCommand(sql, conexao)
            If timout <> -1 Then
                cmd.CommandTimeout = timout
            End If

            HandleObjectParameters(cmd, parametrosSQL)
            monitor.StopAndLog(sql, parametrosSQL)
            Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            LogError(ex, sql, parametrosSQL)
            Return Nothing
        End Try
    End Function

    Public Shared Function ExecuteReader(ByVal conexao As SqlConnection, ByVal sql As String, Optional timout As Integer = -1) As SqlDataReader
        Return ExecuteReader(conexao, sql, Nothing, timout)
    End Function

    ''' <summary>
    ''' No CloseConnection here: the connection belongs to the transaction and must stay open. The
    ''' reader must still be closed before the next command runs on that connection unless the
    ''' connection string enables multiple active result sets.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal transacao As SqlTransaction, ByVal sql As String, parametrosSQL() As Object, Optional timout As Integer = -1) As SqlDataReader
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            sql = HandleTransactionIsolationLevel(sql)
            Dim cmd As New SqlCommand(sql, transacao.Connection)
            cmd.Transaction = transacao
            If timout <> -1 Then
                cmd.CommandTimeout = timout
            End If

            HandleObjectParameters(cmd, parametrosSQL)
            monitor.StopAndLog(sql, parametrosSQL)
            Return cmd.ExecuteReader()
        Catch ex As Exception
            LogError(ex, sql, parametrosSQL)
            Return Nothing
        End Try
    End Function

    Public Shared Function ExecuteReader(ByVal transacao As SqlTransaction, ByVal sql As String, Optional timout As Integer = -1) As SqlDataReader
        Return ExecuteReader(transacao, sql, Nothing, timout)
    End Function

    ''' <summary>
    ''' Opens a connection, runs the connection overload and closes the connection; the monitor here
    ''' covers the inner call, which also has a monitor of its own.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal conexao As String, ByVal sql As String) As Object
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim connection As SqlConnection = CreateOpenConnection(conexao)
            Dim ret As Object = ExecuteScalar(connection, sql)
            If connection.State <> ConnectionState.Closed Then connection.Close()
            connection.Dispose()
            monitor.StopAndLog(sql, Nothing)
            Return ret
        Catch ex As Exception
            ' An empty array is logged as the parameter list because this overload takes no
            ' parameters.
            LogError(ex, sql, {})
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the text as given with the isolation prefix and no parameters or timeout; the
    ''' connection must already be open.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal conexao As SqlConnection, ByVal sql As String) As Object
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" + sql
            Dim cmd As New SqlCommand(sql, conexao)

            monitor.StopAndLog(sql, Nothing)
            Return cmd.ExecuteScalar()
        Catch ex As Exception
            LogError(ex, sql, {})
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The command carries the transaction and no parameters; unlike the overloads next to it, it
    ''' never calls StopAndLog on its monitor.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal transacao As SqlTransaction, ByVal sql As String) As Object
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" + sql
            Dim cmd As New SqlCommand(sql, transacao.Connection)
            cmd.Transaction = transacao
            Return cmd.ExecuteScalar
        Catch ex As Exception
            LogError(ex, sql, {})
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Parameters are added before the transaction is set; the order does not matter as long as
    ''' both happen before ExecuteScalar.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal transacao As SqlTransaction, ByVal sql As String, parametrosSQL() As Object) As Object
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" + sql
            Dim cmd As New SqlCommand(sql, transacao.Connection)
            HandleObjectParameters(cmd, parametrosSQL)
            cmd.Transaction = transacao
            monitor.StopAndLog(sql, parametrosSQL)
            Return cmd.ExecuteScalar
        Catch ex As Exception
            LogError(ex, sql, parametrosSQL)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The inner Finally closes the connection even when the query fails, and the outer Catch then
    ''' logs the failure and rethrows.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal conexao As String, ByVal sql As String, parametrosSQL() As Object) As Object
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim cn As SqlConnection = CreateOpenConnection(conexao)
            Dim ret As Object
            Try
                sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" + sql
                Dim cmd As New SqlCommand(sql, cn)
                HandleObjectParameters(cmd, parametrosSQL)
                ret = cmd.ExecuteScalar()
            Finally
                If cn.State <> ConnectionState.Closed Then cn.Close()
                cn.Dispose()
            End Try
            monitor.StopAndLog(sql, parametrosSQL)
            Return ret
        Catch ex As Exception
            LogError(ex, sql, parametrosSQL)
            Return Nothing
        End Try
    End Function

    Public Shared Function ExecuteScalar(ByVal transacao As SqlTransaction, ByVal sql As String, parametrosSQL() As Object, Optional timout As Integer = -1) As Object
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" + sql
            Dim cmd As New SqlCommand(sql, transacao.Connection)
            cmd.Transaction = transacao
            If timout <> -1 Then
                cmd.CommandTimeout = timout
            End If
            HandleObjectParameters(cmd, parametrosSQL)
            monitor.StopAndLog(sql, parametrosSQL)
            Return cmd.ExecuteScalar()
        Catch ex As Exception
            LogError(ex, sql, parametrosSQL)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Calls that give no timeout bind to the three-argument overload above, because VB prefers the
    ''' candidate that needs no optional argument.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal conexao As String, ByVal sql As String, parametrosSQL() As Object, Optional timout As Integer = -1) As Object
        Try

            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)
            Dim cn As SqlConnection = CreateOpenConnection(conexao)

            Dim ret As Object
            Try
                sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" + sql
                Dim cmd As New SqlCommand(sql, cn)
                If timout <> -1 Then
                    cmd.CommandTimeout = timout
                End If
                HandleObjectParameters(cmd, parametrosSQL)
                ret = cmd.ExecuteScalar()
            Finally
                If cn.State <> ConnectionState.Closed Then cn.Close()
                cn.Dispose()
            End Try

            monitor.StopAndLog(sql, parametrosSQL)
            Return ret
        Catch ex As Exception
            LogError(ex, sql, parametrosSQL)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Update helpers never add the isolation prefix and return the rows-affected count from
    ''' ExecuteNonQuery. This overload opens its own connection and closes it after the inner call.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal conexao As String, ByVal cmd As String) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim connection As SqlConnection = CreateOpenConnection(conexao)
            Dim retorno As Integer = ExecuteUpdate(connection, cmd)
            If connection.State <> ConnectionState.Closed Then connection.Close()
            connection.Dispose()
            monitor.StopAndLog(cmd, Nothing)
            Return retorno
        Catch ex As Exception
            LogError(ex, cmd, {})
        End Try
    End Function

    ''' <summary>
    ''' Runs the text as given on an open connection, with no parameters and the default timeout.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal conexao As SqlConnection, ByVal cmdText As String) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim cmd As New SqlCommand(cmdText, conexao)
            monitor.StopAndLog(cmdText, Nothing)
            Return cmd.ExecuteNonQuery()
        Catch ex As Exception
            LogError(ex, cmdText, {})
        End Try
    End Function

    ''' <summary>
    ''' Runs the caller's command as it is already configured; its connection, transaction and
    ''' parameters must be set before this call.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal conexao As SqlConnection, ByVal cmd As SqlCommand) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Return cmd.ExecuteNonQuery
        Catch ex As Exception
            LogError(ex, cmd.CommandText, {})
        End Try
    End Function

    ''' <summary>
    ''' The command is bound to the transaction's connection and carries the transaction, so the
    ''' change commits or rolls back with it.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal transacao As SqlTransaction, ByVal cmdText As String) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim cmd As New SqlCommand(cmdText, transacao.Connection)
            cmd.Transaction = transacao
            monitor.StopAndLog(cmdText, Nothing)
            Return cmd.ExecuteNonQuery()
        Catch ex As Exception
            LogError(ex, cmdText, {})
        End Try
    End Function

    ''' <summary>
    ''' Takes parameters from an existing SqlParameterCollection instead of triples.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal transacao As SqlTransaction, ByVal cmdText As String, parametrosSQL As SqlParameterCollection) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)
            Dim cmd As New SqlCommand(cmdText, transacao.Connection)
            cmd.Transaction = transacao
            For Each p As SqlParameter In parametrosSQL
                ' Each parameter is cloned because a SqlParameter can belong to only one
                ' collection at a time; adding the original would throw while it is still in
                ' parametrosSQL.
                cmd.Parameters.Add(CType(CType(p, ICloneable).Clone(), SqlParameter))
            Next
            monitor.StopAndLog(cmdText, Nothing)
            Return cmd.ExecuteNonQuery
        Catch ex As Exception
            LogError(ex, cmdText, {})
        End Try
    End Function


    ''' <summary>
    ''' Opens a connection, runs the SqlConnection overload with the default 60-second timeout and
    ''' closes the connection.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal conexao As String, ByVal cmdText As String, parametrosSQL() As Object) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim connection As SqlConnection = CreateOpenConnection(conexao)
            Dim retorno As Integer = ExecuteUpdate(connection, cmdText, parametrosSQL)
            If connection.State <> ConnectionState.Closed Then connection.Close()
            connection.Dispose()
            monitor.StopAndLog(cmdText, parametrosSQL)
            Return retorno
        Catch ex As Exception
            LogError(ex, cmdText, parametrosSQL)
        End Try
    End Function

    ''' <summary>
    ''' Same as above with the caller's timeout passed through.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal conexao As String, ByVal cmdText As String, parametrosSQL() As Object, timeOut As Integer) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim connection As SqlConnection = CreateOpenConnection(conexao)
            Dim retorno As Integer = ExecuteUpdate(connection, cmdText, parametrosSQL, timeOut)
            If connection.State <> ConnectionState.Closed Then connection.Close()
            connection.Dispose()
            monitor.StopAndLog(cmdText, parametrosSQL)
            Return retorno
        Catch ex As Exception
            LogError(ex, cmdText, parametrosSQL)
        End Try
    End Function

    ''' <summary>
    ''' Uses 60 seconds as the default timeout when the caller gives none.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal conexao As SqlConnection, ByVal cmdText As String, parametrosSQL() As Object) As Integer
        Try
            Return ExecuteUpdate(conexao, cmdText, parametrosSQL, 60)
        Catch ex As Exception
            LogError(ex, cmdText, parametrosSQL)
        End Try
    End Function

    ''' <summary>
    ''' Only a positive timeout is applied here, unlike the -1 marker used by the read helpers; 0 or
    ''' a negative value keeps the command's default.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal conexao As SqlConnection, ByVal cmdText As String, parametrosSQL() As Object, timeOut As Integer) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim cmd As New SqlCommand(cmdText, conexao)
            If timeOut > 0 Then
                cmd.CommandTimeout = timeOut
            End If
            HandleObjectParameters(cmd, parametrosSQL)
            monitor.StopAndLog(cmdText, parametrosSQL)
            Return cmd.ExecuteNonQuery()
        Catch ex As Exception
            LogError(ex, cmdText, parametrosSQL)
        End Try
    End Function

    ''' <summary>
    ''' The command is disposed after it runs; parameters come from triples and the timeout stays at
    ''' its default.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal transacao As SqlTransaction, ByVal cmdText As String, parametrosSQL() As Object) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim cmd As New SqlCommand(cmdText, transacao.Connection)
            cmd.Transaction = transacao
            HandleObjectParameters(cmd, parametrosSQL)
            Dim ret As Integer = cmd.ExecuteNonQuery()
            cmd.Dispose()
            monitor.StopAndLog(cmdText, parametrosSQL)
            Return ret
        Catch ex As Exception
            LogError(ex, cmdText, parametrosSQL)
        End Try
    End Function

    ''' <summary>
    ''' A positive timeout replaces the default; other values keep it.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal transacao As SqlTransaction, ByVal cmdText As String, parametrosSQL() As Object, timeout As Integer) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            Dim cmd As New SqlCommand(cmdText, transacao.Connection)
            cmd.Transaction = transacao
            If timeout > 0 Then
                cmd.CommandTimeout = timeout
            End If
            HandleObjectParameters(cmd, parametrosSQL)
            Dim ret As Integer = cmd.ExecuteNonQuery()
            cmd.Dispose()
            monitor.StopAndLog(cmdText, parametrosSQL)
            Return ret
        Catch ex As Exception
            LogError(ex, cmdText, parametrosSQL)
        End Try
    End Function

    ''' <summary>
    ''' Attaches the transaction to the caller's command; the command's connection must already be
    ''' the transaction's connection, or ExecuteNonQuery throws.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal transacao As SqlTransaction, ByVal cmd As SqlCommand) As Integer
        Try
            Dim monitor As New SQLMonitor(Instance, LogAllQueries, LogToPerformanceAPI)

            cmd.Transaction = transacao
            monitor.StopAndLog(cmd.CommandText, {})
            Return cmd.ExecuteNonQuery()
        Catch ex As Exception
            LogError(ex, cmd.CommandText, {})
        End Try
    End Function

    ''' <summary>
    ''' Opens its own connection for the insert and closes it in the Finally whether or not the
    ''' insert succeeds.
    ''' </summary>
    Public Shared Function InsertAndGetID(ByVal conexao As String, ByVal cmd As String, ByVal parametrosSQL() As Object) As Integer

        Dim cn As SqlConnection = CreateOpenConnection(conexao)
        Try
            Return InsertAndGetID(cn, cmd, parametrosSQL, Nothing)
        Finally
            If cn.State <> ConnectionState.Closed Then cn.Close()
            cn.Dispose()
        End Try

    End Function

    Public Shared Function InsertAndGetID(ByVal conexao As String, ByVal cmd As String) As Integer

        Dim cn As SqlConnection = CreateOpenConnection(conexao)
        Try
            Return InsertAndGetID(cn, cmd, Nothing, Nothing)
        Finally
            If cn.State <> ConnectionState.Closed Then cn.Close()
            cn.Dispose()
        End Try

    End Function

    Public Shared Function InsertAndGetID(ByVal conexao As SqlConnection, ByVal cmdText As String) As Integer

        Return InsertAndGetID(conexao, cmdText, Nothing, Nothing)

    End Function

    Public Shared Function InsertAndGetID(ByVal transacao As SqlTransaction, ByVal cmdText As String) As Integer

        Return InsertAndGetID(transacao.Connection, cmdText, Nothing, transacao)

    End Function

    Public Shared Function InsertAndGetID(ByVal transacao As SqlTransaction, ByVal cmdText As String, ByVal parametrosSQL() As Object) As Integer

        Return InsertAndGetID(transacao.Connection, cmdText, parametrosSQL, transacao)

    End Function

    Public Shared Function InsertAndGetID(ByVal conexao As SqlConnection, ByVal cmdText As String, ByVal parametrosSQL() As Object) As Integer

        Return InsertAndGetID(conexao, cmdText, parametrosSQL, Nothing)

    End Function

    ''' <summary>
    ''' Central insert helper; it has no Try, so errors reach the caller without being logged. The
    ''' connection must be open, and when a transaction is pending on it, that transaction must be
    ''' passed here.
    ''' </summary>
    Public Shared Function InsertAndGetID(ByVal conexao As SqlConnection, ByVal cmdText As String, ByVal parametrosSQL() As Object, ByVal transacao As SqlTransaction) As Integer

        ' SCOPE_IDENTITY in the same batch gives this insert's id, not one a trigger made.
        Dim cmd As New SqlCommand(cmdText & "; SELECT SCOPE_IDENTITY()", conexao)
        cmd.Transaction = transacao
        HandleObjectParameters(cmd, parametrosSQL)

        ' SCOPE_IDENTITY comes back as a decimal and is converted to Integer on return. If the
        ' batch inserted no identity row the result is DBNull and the conversion throws
        ' InvalidCastException.
        InsertAndGetID = cmd.ExecuteScalar()

    End Function

    Public Shared Sub HandleObjectParameters(cmd As SqlCommand, ByVal parametrosSQL() As Object)
        If parametrosSQL IsNot Nothing Then
            Try
                Dim i As Integer = 0
                While i < parametrosSQL.Length
                    Dim p As SqlParameter = Nothing
                    ' The element after the name is the type; it is converted to SqlDbType before
                    ' the size rule is chosen.
                    Select Case CType(parametrosSQL(i + 1), SqlDbType)
                        Case SqlDbType.VarChar, SqlDbType.Char, SqlDbType.NVarChar, SqlDbType.NChar
                            ' Character types longer than 4000 characters, measured on the value's
                            ' text from BUtils.ACStr, get size -1, which SqlClient sends as max;
                            ' shorter values let SqlClient infer the size.
                            If BUtils.ACStr(parametrosSQL(i + 2)).Length > 4000 Then
                                p = cmd.Parameters.Add(CStr(parametrosSQL(i)), CType(parametrosSQL(i + 1), SqlDbType), -1)
                            Else
                                p = cmd.Parameters.Add(CStr(parametrosSQL(i)), CType(parametrosSQL(i + 1), SqlDbType))
                            End If
                        Case Else
                            p = cmd.Parameters.Add(CStr(parametrosSQL(i)), CType(parametrosSQL(i + 1), SqlDbType))
                    End Select
                    If p IsNot Nothing Then
                        p.Value = parametrosSQL(i + 2)
                        ' Moves to the next triple; an array whose length is not a multiple of 3
                        ' runs past its end and ends up in the Catch.
                        i += 3
                    End If
                End While
            Catch ex As Exception
                ' Any failure, such as a missing element or a value that is not a SqlDbType,
                ' becomes this ArgumentException, and the original exception is not kept.
                Throw New ArgumentException("invalid content", "parametrosSQL")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Adds the read-uncommitted prefix unless the text already mentions an isolation level, in any
    ''' letter case. "select 1" becomes "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;select 1",
    ''' while a batch that sets its own level is returned unchanged.
    ''' </summary>
    Private Shared Function HandleTransactionIsolationLevel(ByVal sql As String) As String
        If Not sql.ToUpper.Contains("ISOLATION LEVEL") Then
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" + sql
        End If
        Return sql
    End Function

#End Region

#Region "Transform QUERY parameters to STRING (QUERY DEBUG)"

    ''' <summary>
    ''' Renders one parameter as a T-SQL declare statement for the debug and error logs.
    ''' </summary>
    Private Shared Function ParameterToString(ByVal sp As SqlParameter) As String

        Dim value As String = ""

        ' Nothing and DBNull are both written as the keyword null, without quotes.
        If sp.Value Is Nothing OrElse sp.Value Is DBNull.Value Then
            value = "null"
        Else
            Select Case sp.SqlDbType
                Case SqlDbType.Char, SqlDbType.DateTime, SqlDbType.NChar, SqlDbType.NText, SqlDbType.NVarChar,
                    SqlDbType.Text, SqlDbType.VarChar, SqlDbType.Xml, SqlDbType.Date, SqlDbType.Time, SqlDbType.DateTime2,
                    SqlDbType.DateTimeOffset
                    ' Text and date types are quoted, with embedded apostrophes doubled, so the
                    ' statement stays valid T-SQL: O'Neil becomes 'O''Neil'.
                    value = "'" + sp.Value.ToString.Replace("'", "''") + "'"
                Case SqlDbType.Bit
                    ' Bit values are written as 1 or 0 rather than True or False.
                    value = If(CBool(sp.Value), "1", "0")
                Case Else
                    ' Other types are written unquoted from ToString.
                    value = sp.Value.ToString().Replace("'", "''")
            End Select
        End If
        Select Case sp.SqlDbType
            Case SqlDbType.VarChar, SqlDbType.NVarChar
                ' VarChar and NVarChar carry their size, or max for -1: name "id", VarChar size
                ' 4000, value abc gives "declare @id as VarChar(4000) = 'abc';". A missing @ is
                ' added to the name.
                Return String.Format("declare {0} as {1}({3}) = {2};", IIf(sp.ParameterName.StartsWith("@"), sp.ParameterName, String.Format("@{0}", sp.ParameterName)), sp.SqlDbType.ToString(), value, IIf(sp.Size = -1, "max", sp.Size))
            Case Else
                Return String.Format("declare {0} as {1} = {2};", IIf(sp.ParameterName.StartsWith("@"), sp.ParameterName, String.Format("@{0}", sp.ParameterName)), sp.SqlDbType.ToString(), value)
        End Select

    End Function

    ''' <summary>
    ''' Turns a triple array into one declare statement per line. Nothing gives an empty string, and
    ''' any error is logged and also gives an empty string, so the lines built so far are dropped.
    ''' </summary>
    Friend Shared Function ParametersToString(parametros() As Object) As String

        Try
            If parametros IsNot Nothing Then
                Dim sb As New Text.StringBuilder()
                For i As Integer = 0 To parametros.Count - 1 Step 3
                    ' Each parameter starts at size 4000, and values longer than that switch to
                    ' -1, which ParameterToString writes as max.
                    Dim x As New SqlParameter(CStr(parametros(i)), CType(CStr(parametros(i + 1)), SqlDbType), 4000) With {.Value = parametros(i + 2)}
                    If BUtils.ACStr(parametros(i + 2)).Length > 4000 Then
                        x.Size = -1
                    End If

                    sb.AppendLine(ParameterToString(x))
                Next
                Return sb.ToString()
            End If
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return String.Empty

    End Function

#End Region

#Region "ParameterMgmt"

    ''' <summary>
    ''' Grows the array by one triple and writes it at the end: an empty array is ReDimmed to upper
    ''' bound 2, giving indexes 0, 1 and 2. The array must not be Nothing, because Length is read on
    ''' it; LimpaParametros gives a usable empty array.
    ''' </summary>
    Public Shared Sub AdicionaParametros(ByRef parmsFiltroSQL() As Object, ByVal nomeCampo As String, ByVal tipoDados As SqlDbType, ByVal valor As Object)
        ReDim Preserve parmsFiltroSQL(parmsFiltroSQL.Length + 2)
        parmsFiltroSQL.SetValue(nomeCampo, parmsFiltroSQL.Length - 3)
        parmsFiltroSQL.SetValue(tipoDados, parmsFiltroSQL.Length - 2)
        parmsFiltroSQL.SetValue(valor, parmsFiltroSQL.Length - 1)
    End Sub

    ''' <summary>
    ''' ReDim to upper bound -1 leaves an empty array rather than Nothing, which AdicionaParametros
    ''' and ConstroiCampo need.
    ''' </summary>
    Public Shared Sub LimpaParametros(ByRef parmsFiltroSQL() As Object)
        ReDim parmsFiltroSQL(-1)
    End Sub

    ''' <summary>
    ''' A new array is returned on every access; it holds the single separator used by both
    ''' conversion functions.
    ''' </summary>
    Private Shared ReadOnly Property Sep As String()
        Get
            Return New String() {"-§-"}
        End Get
    End Property

    ''' <summary>
    ''' Joins every element with the separator: {"a", "b", "c"} gives "a-§-b-§-c". Each element is
    ''' converted to String by the For Each, so a Nothing array throws.
    ''' </summary>
    Public Shared Function GetStringByParms(ByRef parmsFiltroSQL() As Object) As String
        Dim sb As New System.Text.StringBuilder
        For Each parm As String In parmsFiltroSQL
            'Concatena cada parâmetro com o separador
            sb.AppendFormat("{0}{1}", Sep(0), parm)
        Next

        ' Every element was prefixed with the separator, so only the leading copy is removed; an
        ' empty array leaves nothing to trim and gives "".
        If sb.Length > 0 Then
            'Remove o primeiro separador
            sb = sb.Remove(0, Sep(0).Length)
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Splits on the separator back into an Object array whose elements are all strings. An empty
    ''' string gives one empty element, not an empty array.
    ''' </summary>
    Public Shared Function GetParmsByString(ByRef parmsFiltroSQL As String) As Object()

        Dim parmList As New ArrayList
        parmList.AddRange(parmsFiltroSQL.Split(Sep, StringSplitOptions.None))

        Return parmList.ToArray

    End Function

#End Region

#Region "SQL Where Builder"

    ''' <summary>
    ''' Builds an OR of LIKE tests with the pattern text placed directly in the SQL. For example
    ''' "A%,B%" on Nome gives "(Nome LIKE 'A%' OR Nome LIKE 'B%')".
    ''' </summary>
    Public Shared Function ConstroiCampo(ByVal Expressao As String, ByVal Campo As String) As String
        Dim Campos As String = ""
        Dim NovoCampo As String = ""
        Dim Expr As String = ""

        ' An empty expression, one ending with a comma, or one holding an apostrophe returns "",
        ' so the caller adds no condition. Or evaluates both sides, so Valida runs even for "".
        If Expressao = "" Or Not Valida(Expressao) Is Nothing Then
            Return ""
        End If

        If Expressao.IndexOf(",") <> -1 Then
            Expr = Expressao
            Do While Expr.IndexOf(",") <> -1
                ' Each text before a comma becomes one LIKE term, and the loop continues on the
                ' rest of the string.
                NovoCampo = Campo + " LIKE '" + Expr.Substring(0, Expr.IndexOf(",")) + "'"
                If Campos = "" Then
                    Campos = NovoCampo
                Else
                    Campos += " OR " + NovoCampo
                End If

                Expr = Expr.Substring(Expr.IndexOf(",") + 1)

            Loop

            NovoCampo = Campo + " LIKE '" + Expr + "'"
            ' After the loop, the text after the last comma is the final term.
            Campos += " OR " + NovoCampo

        Else

            ' Without a comma the whole expression is a single LIKE term.
            Campos = Campo + " LIKE '" + Expressao + "'"

        End If

        Campos = "(" + Campos + ")"

        Return Campos

    End Function

    Public Shared Function ConstroiCampo(ByRef parmsFiltroSQL() As Object, ByVal Campo As String, ByVal dbType As SqlDbType, ByVal Expressao As String) As String
        Dim Campos As String = ""
        Dim NovoCampo As String = ""
        Dim Expr As String = ""


        Dim parametros As Integer
        'parmsFiltroSQL.Length vem em triplas
        If parmsFiltroSQL.Length = 0 Then
            parametros = 1
        Else
            ' N starts after the triples already in the array: with 3 elements, 3 / 3 + 1 gives 2,
            ' so "A,B" yields @Campo2 and @Campo3. The array must not be Nothing, because Length
            ' is read on it.
            parametros = CInt(parmsFiltroSQL.Length / 3 + 1)
        End If

        If Expressao = "" Or Not Valida(Expressao) Is Nothing Then
            Return ""
        End If

        If Expressao.IndexOf(",") <> -1 Then
            Expr = Expressao
            Do While Expr.IndexOf(",") <> -1
                ' The placeholder text and the triple name use the same number, and the number is
                ' increased only after the triple is added.
                NovoCampo = Campo + " LIKE @Campo" + CStr(parametros)
                AdicionaParametros(parmsFiltroSQL, "@Campo" + CStr(parametros), dbType, Expr.Substring(0, Expr.IndexOf(",")))
                parametros += 1
                If Campos = "" Then
                    Campos = NovoCampo
                Else : Campos += " OR " + NovoCampo
                End If

                Expr = Expr.Substring(Expr.IndexOf(",") + 1)

            Loop

            NovoCampo = Campo + " LIKE  @Campo" + CStr(parametros)
            AdicionaParametros(parmsFiltroSQL, "@Campo" + CStr(parametros), dbType, Expr)
            Campos += " OR " + NovoCampo

        Else
            ' A single value takes one placeholder with the current number.
            Campos = Campo + " LIKE @campo" + CStr(parametros)
            AdicionaParametros(parmsFiltroSQL, "@Campo" + CStr(parametros), dbType, Expressao)

        End If

        Campos = "(" + Campos + ")"

        Return Campos

    End Function

    ''' <summary>
    ''' Uses the caller's variable name instead of a generated one; the expression is neither split
    ''' nor validated.
    ''' </summary>
    Public Shared Function ConstroiCampo(ByRef parmsFiltroSQL() As Object, ByVal Campo As String, ByVal dbType As SqlDbType, ByVal Expressao As String, VarName As String) As String
        Dim Campos As String = ""
        Campos = Campo + " LIKE " + VarName
        AdicionaParametros(parmsFiltroSQL, VarName, dbType, Expressao)
        Campos = "(" + Campos + ")"
        Return Campos
    End Function

    ''' <summary>
    ''' Returns an error message in Portuguese, or Nothing when the expression is acceptable; an
    ''' empty expression is always accepted.
    ''' </summary>
    Public Shared Function Valida(ByVal Expressao As String) As String
        Valida = Nothing
        If Expressao <> "" Then
            ' The last character is a comma when LastIndexOf(",") + 1 equals the length: for "A,"
            ' the comma is at index 1 and the length is 2.
            If Expressao.IndexOf(",") <> -1 And Expressao.Length = Expressao.LastIndexOf(",") + 1 Then
                Valida = "Não pode terminar com ','."
            End If
            If Valida Is Nothing Then
                Valida = ValidaString(Expressao)
            End If
        End If
    End Function

    ''' <summary>
    ''' Rejects any apostrophe; callers treat a non-Nothing result as invalid.
    ''' </summary>
    Public Shared Function ValidaString(ByVal Expressao As String) As String
        ValidaString = Nothing
        If Expressao.IndexOf("'") <> -1 Then
            ValidaString = "Caracter inválido (')."
        End If
    End Function

#End Region

#Region "DataAdapter"

    ''' <summary>
    ''' Builds an adapter whose update, insert and delete commands are generated from the query,
    ''' then loads the table structure into Ds under Tab. Parameter triples are added inline,
    ''' without the size rule of HandleObjectParameters.
    ''' </summary>
    Public Shared Sub AdicionaDataAdapter(ByRef SqlDataAdapter2 As SqlDataAdapter, ByVal Tab As String, ByVal SQLQuery As String, ByVal parametrosSQL() As Object, ByVal StConnection As String, ByRef Ds As DataSet)

        Dim SqlConn As SqlConnection = CreateOpenConnection(StConnection)

        SqlDataAdapter2 = New SqlDataAdapter
        ' The builder is tied to the adapter before SelectCommand is set; it takes the select
        ' command from the adapter when the Get calls below run.
        Dim scb As New SqlCommandBuilder(SqlDataAdapter2)
        scb.RefreshSchema()

        Dim sc As New SqlCommand(SQLQuery, SqlConn)

        'adiciona os parametros à Query de dataAdapter
        If parametrosSQL IsNot Nothing Then
            For j As Integer = 0 To parametrosSQL.Length - 1 Step 3
                sc.Parameters.Add(CStr(parametrosSQL(j)), CType(parametrosSQL(j + 1), SqlDbType)).Value = parametrosSQL(j + 2)
            Next
        End If

        ' SelectCommand must be assigned before the Get calls, because the builder generates the
        ' other three commands from the columns and keys that the select returns.
        SqlDataAdapter2.SelectCommand = sc
        SqlDataAdapter2.UpdateCommand = scb.GetUpdateCommand
        SqlDataAdapter2.InsertCommand = scb.GetInsertCommand
        SqlDataAdapter2.DeleteCommand = scb.GetDeleteCommand

        ' The adapter's default source table "Table" is mapped to Tab, so both FillSchema here and
        ' later Update calls work against Tab in the DataSet.
        Dim tm As New DataTableMapping("Table", Tab)
        SqlDataAdapter2.TableMappings.Add(tm)
        SqlDataAdapter2.FillSchema(Ds, SchemaType.Mapped, Tab)

        ' The connection is closed, but the four commands still refer to it;
        ' SetDataAdapterTransaction later moves them to a transaction's connection.
        If SqlConn.State <> ConnectionState.Closed Then SqlConn.Close()
        SqlConn.Dispose()

    End Sub

    ''' <summary>
    ''' Variant that takes a prepared select command; that command's connection must be usable when
    ''' the builder generates the commands and FillSchema runs.
    ''' </summary>
    Public Shared Sub AdicionaDataAdapter(ByRef SqlDataAdapter2 As SqlDataAdapter, ByVal TableName As String, ByRef Ds As DataSet, ByVal SelectCMD As SqlCommand)

        'Esta sub permite que o SELECT seja diferente do que é selecionado!

        SqlDataAdapter2 = New SqlDataAdapter
        Dim scb As New SqlCommandBuilder(SqlDataAdapter2)
        scb.RefreshSchema()

        SqlDataAdapter2.SelectCommand = SelectCMD

        SqlDataAdapter2.UpdateCommand = scb.GetUpdateCommand
        SqlDataAdapter2.InsertCommand = scb.GetInsertCommand
        SqlDataAdapter2.DeleteCommand = scb.GetDeleteCommand

        Dim tm As New DataTableMapping("Table", TableName)
        SqlDataAdapter2.TableMappings.Add(tm)
        SqlDataAdapter2.FillSchema(Ds, SchemaType.Mapped, TableName)
    End Sub

    ''' <summary>
    ''' Selects every column of the table, so the generated commands cover all of them; the
    ''' connection is opened only for building and then closed.
    ''' </summary>
    Public Shared Sub AdicionaDataAdapter(ByRef SqlDataAdapter2 As SqlDataAdapter, ByVal TableName As String, ByVal StConnection As String, ByRef Ds As DataSet)
        Dim SqlCon As SqlConnection = CreateOpenConnection(StConnection)
        ' The table name is placed directly in the SQL text.
        Dim SqlCmd As New SqlCommand("SELECT * FROM " & TableName, SqlCon)

        AdicionaDataAdapter(SqlDataAdapter2, TableName, Ds, SqlCmd)

        If SqlCon.State <> ConnectionState.Closed Then SqlCon.Close()
        SqlCon.Dispose()

    End Sub

    ''' <summary>
    ''' Builds the commands within the transaction's connection and transaction, and leaves both
    ''' open for the caller.
    ''' </summary>
    Public Shared Sub AdicionaDataAdapter(ByRef SqlDataAdapter2 As SqlDataAdapter, ByVal TableName As String, ByRef Transaction As SqlTransaction, ByRef Ds As DataSet)

        Dim SqlCmd As New SqlCommand("SELECT * FROM " & TableName, Transaction.Connection, Transaction)
        AdicionaDataAdapter(SqlDataAdapter2, TableName, Ds, SqlCmd)

    End Sub

    Public Shared Sub SetDataAdapter(ByVal ConnectionString As String, ByRef dataAdapter As SqlDataAdapter, Data As DataSet, nomeTabela As String)
        AdicionaDataAdapter(dataAdapter, nomeTabela, ConnectionString, Data)
    End Sub

    Public Shared Sub SetDataAdapter(ByVal Transaction As SqlTransaction, ByRef dataAdapter As SqlDataAdapter, Data As DataSet, nomeTabela As String)
        AdicionaDataAdapter(dataAdapter, nomeTabela, Transaction, Data)
    End Sub

    ''' <summary>
    ''' Dictionary.Add throws when the table name is already a key. Passing the dictionary entry
    ''' ByRef makes VB copy the adapter created by AdicionaDataAdapter back into the dictionary,
    ''' replacing the placeholder.
    ''' </summary>
    Public Shared Sub SetDataAdapter(ByVal ConnectionString As String, ByVal DataAdapters As Dictionary(Of String, SqlDataAdapter), Data As DataSet, nomeTabela As String)
        DataAdapters.Add(nomeTabela, New SqlDataAdapter)
        SetDataAdapter(ConnectionString, DataAdapters(nomeTabela), Data, nomeTabela)
    End Sub

    Public Shared Sub SetDataAdapter(ByVal Transaction As SqlTransaction, ByVal DataAdapters As Dictionary(Of String, SqlDataAdapter), Data As DataSet, nomeTabela As String)
        DataAdapters.Add(nomeTabela, New SqlDataAdapter)
        SetDataAdapter(Transaction, DataAdapters(nomeTabela), Data, nomeTabela)
    End Sub

    ''' <summary>
    ''' Moves all four commands onto the transaction's connection and transaction; the adapter must
    ''' have been built by AdicionaDataAdapter, or the missing commands throw
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Sub SetDataAdapterTransaction(ByRef SqlDA As SqlDataAdapter, ByRef Trans As SqlTransaction)
        With SqlDA
            .DeleteCommand.Transaction = Trans
            .DeleteCommand.Connection = Trans.Connection
            .InsertCommand.Transaction = Trans
            .InsertCommand.Connection = Trans.Connection
            .UpdateCommand.Transaction = Trans
            .UpdateCommand.Connection = Trans.Connection
            .SelectCommand.Transaction = Trans
            .SelectCommand.Connection = Trans.Connection

            'Alterações feitas para permitir trigger em tabela
            'Estava atualizando os dados e quando era atualizado um dado, ele devolvia como se tivesse atualizado
            'só o primeiro registro.
            .UpdateBatchSize = 0
        End With
    End Sub

    ''' <summary>Writes the changes of the data set through the adapter, inside the transaction.</summary>
    Public Shared Sub BatchUpdate(transaction As SqlTransaction, dataAdapter As SqlDataAdapter, data As DataSet)
        ' The commands must be bound to the transaction before Update, so that each insert, update
        ' and delete it issues commits or rolls back with that transaction.
        SetDataAdapterTransaction(dataAdapter, transaction)
        dataAdapter.Update(data)
    End Sub

#End Region

#Region "Enable/Disable Constraints"

    ''' <summary>
    ''' Turns checking of every constraint on the table off or on inside the transaction, for
    ''' example "ALTER TABLE Pedido NOCHECK CONSTRAINT ALL". The table name goes directly into the
    ''' SQL, and failures are logged and rethrown by ExecuteUpdate.
    ''' </summary>
    Public Shared Sub EnableDisableContraints(Transaction As SqlTransaction, ConstraintState As enumConstraintState, TableName As String)

        Dim state As String = String.Empty
        Select Case ConstraintState
            Case enumConstraintState.Disable
                state = "NOCHECK"
            Case enumConstraintState.Enable
                state = "CHECK"
        End Select

        ExecuteUpdate(Transaction, String.Format("ALTER TABLE {0} {1} CONSTRAINT ALL ", TableName, state))

    End Sub

#End Region

#Region "Botão Consistência SQL"
    ''' <summary>
    ''' Returns the column names that a query would produce, without reading any rows. Any failure
    ''' gives Nothing with no logging.
    ''' </summary>
    Public Shared Function GetSQLQueryColumnList(connectionString As String, queryString As String) As ArrayList
        Try
            Dim retorno As New ArrayList

            Dim data As DataTable = Nothing

            ' The variables are declared As Object, so Open, ExecuteReader and GetSchemaTable are
            ' resolved late at run time.
            Using connection As Object = New SqlConnection(connectionString)
                Using command As Object = New SqlCommand(queryString, connection)
                    'OpenConnection
                    connection.Open()

                    'ExecuteQuery
                    Using reader As Object = command.ExecuteReader(CommandBehavior.SchemaOnly)
                        ' With SchemaOnly, the schema table has one row per result column, and its
                        ' ColumnName field is the name collected below.
                        data = reader.GetSchemaTable()
                    End Using
                End Using
            End Using

            For Each row As DataRow In data.Rows
                retorno.Add(row("ColumnName"))
            Next

            Return retorno
        Catch
            Return Nothing
        End Try
    End Function
#End Region

#Region "Botão Consistência SQL"
    ''' <summary>
    ''' Same column listing with parameters added as triples; a failure is written to erros as a
    ''' Validate error and gives Nothing, so erros must not be Nothing.
    ''' </summary>
    Public Shared Function GetListaColunasDeQuery(ByVal conexao As String, query As String, parametrosSql As Object(), ByRef erros As BError) As ArrayList
        Try
            Dim retorno As New ArrayList

            Dim data As DataTable = Nothing

            Using connection As Object = New SqlConnection(conexao)
                Using command As Object = New SqlCommand(query, connection)
                    ' Parameters are added before Open; a malformed triple array raises the
                    ' ArgumentException from HandleObjectParameters, which is caught below.
                    DBHelper.HandleObjectParameters(command, parametrosSql)
                    'OpenConnection
                    connection.Open()

                    'ExecuteQuery
                    Using reader As Object = command.ExecuteReader(CommandBehavior.SchemaOnly)
                        data = reader.GetSchemaTable()
                    End Using
                End Using
            End Using

            For Each row As DataRow In data.Rows
                retorno.Add(row("ColumnName"))
            Next

            Return retorno
        Catch ex As Exception
            erros.SetError(ex.Message, BError.enumErrorType.Validate)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Date and Time"
    ''' <summary>
    ''' Reads the database server's clock within the transaction, so the time comes from the server
    ''' rather than this machine; a failure is logged and rethrown by ExecuteScalar.
    ''' </summary>
    Public Shared Function GetDataBD(Transaction As SqlTransaction) As DateTime
        Return CDate(ExecuteScalar(Transaction, "select getdate() "))
    End Function
#End Region

#Region "Query Methods"
    Public Shared Function VerificaVariavelDeclarada(query As String, variavel As String) As Boolean

        'Retira quebras de linha e realiza consistência, após isso filtra o texto inicial da linha de declaração da variavel
        Return query.Split(New String() {Environment.NewLine}, StringSplitOptions.None).
            Where(Function(linha) Text.RegularExpressions.Regex.Replace(linha, "\s", "", Text.RegularExpressions.RegexOptions.None, TimeSpan.FromMilliseconds(100)).ToLower.StartsWith($"declare{variavel.ToLower}as")).
            Any()
    End Function
#End Region

#Region "Type Query Utils"

    ''' <summary>
    ''' Maps a CLR type to the SqlDbType used in parameter triples; only the six types listed have
    ''' their own mapping.
    ''' </summary>
    Public Shared Function TypeToSqlDbType(type As Type) As SqlDbType
        Select Case type

            Case GetType(String)
                Return SqlDbType.VarChar

            Case GetType(Long)
                Return SqlDbType.BigInt

            Case GetType(Integer)
                Return SqlDbType.Int

            Case GetType(Short)
                Return SqlDbType.SmallInt

            Case GetType(DateTime)
                Return SqlDbType.DateTime

            Case GetType(Boolean)
                Return SqlDbType.Bit

            ' Any other type, including Decimal, Guid and nullable types, is sent as VarChar.
            Case Else
                Return SqlDbType.VarChar

        End Select


    End Function
#End Region
End Class
