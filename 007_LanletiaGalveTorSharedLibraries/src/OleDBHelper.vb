' Static OleDb helpers that fill DataSets, run scalar queries and execute non-query commands. Most
' operations come in several forms that delegate to one core overload per operation. A connection
' string makes the helper own and close its connection, an open connection stays with the caller,
' and a transaction supplies its Connection and is set on the command. Parameters travel in a flat
' Object array of triples (name, OleDbType, value), built with AdicionaParametros and bound by
' HandleObjectParameters. A timeout of -1 keeps the command's default. FillDataSet,
' FillDataSetSchema and ExecuteScalar prefix a READ UNCOMMITTED statement when the connection
' string names SQL Server.
Imports System.Data.OleDb
Public Class OleDBHelper

    ''' <summary>
    ''' Returns the connection already open. The caller owns it and must close and dispose it.
    ''' </summary>
    Public Shared Function CreateOpenConnection(ByVal conexao As String) As OleDbConnection
        Dim cnn As OleDbConnection = New OleDbConnection(conexao)
        cnn.Open()
        Return cnn
    End Function

    ''' <summary>
    ''' The new connection is reachable only through the returned transaction's Connection. Whoever
    ''' commits or rolls back must close it through that property.
    ''' </summary>
    Public Shared Function CreateTransactedConnection(ByVal conexao As String) As OleDbTransaction
        Dim cnn As OleDbConnection = New OleDbConnection(conexao)
        cnn.Open()
        Return cnn.BeginTransaction()
    End Function

    ''' <summary>
    ''' Opens its own connection and delegates with no parameters, table name or transaction. The
    ''' Finally block closes and disposes the connection even when the query throws.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal conexao As String, _
        ByVal sql As String, Optional ByVal timout As Integer = -1) As DataSet

        Dim cnn As OleDbConnection = CreateOpenConnection(conexao)
        Try
            ExecuteDataSet = ExecuteDataSet(cnn, sql, Nothing, Nothing, Nothing, timout)
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    Public Shared Function ExecuteDataSet(ByVal conexao As String, _
        ByVal sql As String, ByVal parametrosSQL() As Object, Optional ByVal timout As Integer = -1) As DataSet

        Dim cnn As OleDbConnection = CreateOpenConnection(conexao)
        Try
            ExecuteDataSet = ExecuteDataSet(cnn, sql, parametrosSQL, Nothing, Nothing, timout)
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Uses the caller's connection and leaves it in the state it was in.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal conexao As OleDbConnection, _
        ByVal sql As String, Optional ByVal timout As Integer = -1) As DataSet

        Return ExecuteDataSet(conexao, sql, Nothing, Nothing, Nothing, timout)

    End Function

    ''' <summary>
    ''' The transaction is set on the command because OleDb refuses to run a command without it
    ''' while its connection has a pending transaction.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal transacao As OleDbTransaction, _
        ByVal sql As String, Optional ByVal timout As Integer = -1) As DataSet

        Return ExecuteDataSet(transacao.Connection, sql, Nothing, transacao, Nothing, timout)

    End Function

    Public Shared Function ExecuteDataSet(ByVal conexao As OleDbConnection, _
        ByVal sql As String, ByVal nomeTabela As String, Optional ByVal timout As Integer = -1) As DataSet

        Return ExecuteDataSet(conexao, sql, Nothing, Nothing, nomeTabela, timout)

    End Function

    Public Shared Function ExecuteDataSet(ByVal transacao As OleDbTransaction, _
        ByVal sql As String, ByVal nomeTabela As String, Optional ByVal timout As Integer = -1) As DataSet

        Return ExecuteDataSet(transacao.Connection, sql, Nothing, transacao, nomeTabela, timout)

    End Function

    Public Shared Function ExecuteDataSet(ByVal transacao As OleDbTransaction, _
    ByVal sql As String, ByVal parametrosSQL() As Object, ByVal nomeTabela As String, Optional ByVal timout As Integer = -1) As DataSet

        Return ExecuteDataSet(transacao.Connection, sql, parametrosSQL, transacao, nomeTabela, timout)

    End Function

    ''' <summary>
    ''' Core ExecuteDataSet. It does not add the isolation prefix. Fill opens a closed connection
    ''' for the read and closes it again, and it leaves an open connection open.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal conexao As OleDbConnection, ByVal sql As String, _
        ByVal parametrosSQL() As Object, ByVal transacao As OleDbTransaction, _
        ByVal nomeTabela As String, Optional ByVal timout As Integer = -1) As DataSet

        Dim ds As DataSet = New DataSet
        Dim da As OleDbDataAdapter = New OleDbDataAdapter(sql, conexao)
        ' Transacao is Nothing for the non-transacted overloads, which leaves the command outside
        ' any transaction.
        da.SelectCommand.Transaction = transacao
        If timout <> -1 Then
            da.SelectCommand.CommandTimeout = timout
        End If
        HandleObjectParameters(da.SelectCommand, parametrosSQL)

        ' With no table name the result lands in Fill's default table named "Table". Otherwise the
        ' table gets the given name.
        If Not (nomeTabela Is Nothing) Then
            da.Fill(ds, nomeTabela)
        Else
            da.Fill(ds)
        End If

        Return ds

    End Function

    ''' <summary>
    ''' The FillDataSet overloads load rows into a named table of the caller's DataSet instead of
    ''' returning a new one. Repeated calls add to that table.
    ''' </summary>
    Public Shared Sub FillDataSet(ByVal conexao As OleDbConnection, ByVal sql As String, ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional ByVal timout As Integer = -1)

        FillDataSet(conexao, sql, Nothing, Nothing, dataSet, nomeTabela, timout)

    End Sub

    Public Shared Sub FillDataSet(ByVal transacao As OleDbTransaction, ByVal sql As String, ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional ByVal timout As Integer = -1)

        FillDataSet(transacao.Connection, sql, Nothing, transacao, dataSet, nomeTabela, timout)

    End Sub

    Public Shared Sub FillDataSet(ByVal conexao As String, ByVal sql As String, ByVal parametrosSQL() As Object, _
                                  ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional ByVal timout As Integer = -1)

        ' The connection is created but not opened here, because Fill opens and closes it around
        ' the read. The Finally block checks State so it closes only a connection that something
        ' left open.
        Dim cnn As New OleDbConnection(conexao)
        Try
            FillDataSet(cnn, sql, parametrosSQL, Nothing, dataSet, nomeTabela, timout)
        Finally
            If cnn.State <> ConnectionState.Closed Then cnn.Close()
            cnn.Dispose()
        End Try

    End Sub

    Public Shared Sub FillDataSetSchema(ByVal conexao As String, ByVal sql As String, ByVal parametrosSQL() As Object, _
                              ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional ByVal timout As Integer = -1)

        Dim cnn As New OleDbConnection(conexao)
        Try
            FillDataSetSchema(cnn, sql, parametrosSQL, Nothing, dataSet, nomeTabela, timout)
        Finally
            If cnn.State <> ConnectionState.Closed Then cnn.Close()
            cnn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' TimeOut defaults to 0 rather than -1, so it is passed on and sets CommandTimeout to 0, which
    ''' ADO.NET treats as no limit.
    ''' </summary>
    Public Shared Sub FillDataSet(ByVal conexao As String, ByVal sql As String, _
                       ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional ByVal TimeOut As Integer = 0, Optional ByVal timoutExtra As Integer = -1)

        Dim cnn As New OleDbConnection(conexao)
        Try
            FillDataSet(cnn, sql, Nothing, Nothing, dataSet, nomeTabela, TimeOut)
        Finally
            If cnn.State <> ConnectionState.Closed Then cnn.Close()
            cnn.Dispose()
        End Try

    End Sub

    Public Shared Sub FillDataSet(ByVal transacao As OleDbTransaction, _
    ByVal sql As String, ByVal parametrosSQL() As Object, ByVal dataSet As DataSet, _
    ByVal nomeTabela As String, Optional ByVal timout As Integer = -1)

        FillDataSet(transacao.Connection, sql, parametrosSQL, transacao, dataSet, nomeTabela, timout)

    End Sub

    Public Shared Sub FillDataSet(ByVal conexao As OleDbConnection, ByVal sql As String, _
    ByVal parametrosSQL() As Object, ByVal dataSet As DataSet, _
    ByVal nomeTabela As String, Optional ByVal timout As Integer = -1)

        FillDataSet(conexao, sql, parametrosSQL, Nothing, dataSet, nomeTabela, timout)

    End Sub

    Private Shared Function PodeUsarTransactionLevel(ByVal conexao As System.Data.OleDb.OleDbConnection) As Boolean
        Return PodeUsarTransactionLevel(conexao.ConnectionString)
    End Function
    ''' <summary>
    ''' Plain case-sensitive substring test. A string with "Driver={SQL Server}" passes, while one
    ''' that only says "Provider=SQLOLEDB" does not.
    ''' </summary>
    Private Shared Function PodeUsarTransactionLevel(ByVal conexao As String) As Boolean
        Return conexao.Contains("SQL Server")
    End Function

    Public Shared Sub FillDataSet(ByVal conexao As OleDbConnection, _
    ByVal sql As String, ByVal parametrosSQL() As Object, _
    ByVal transacao As OleDbTransaction, _
    ByVal dataSet As DataSet, ByVal nomeTabela As String, _
    Optional ByVal timeout As Integer = -1)

        If PodeUsarTransactionLevel(conexao) Then
            ' No space follows the semicolon, so the text runs as two statements: the isolation
            ' setting and then the caller's query.
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        End If

        Dim da As OleDbDataAdapter = New OleDbDataAdapter(sql, conexao)
        If timeout <> -1 Then
            da.SelectCommand.CommandTimeout = timeout
        End If
        da.SelectCommand.Transaction = transacao
        HandleObjectParameters(da.SelectCommand, parametrosSQL)
        ' Fill(DataSet, String) appends rows to the named table, creating it if the DataSet lacks
        ' it.
        da.Fill(dataSet, nomeTabela)

    End Sub


    Public Shared Sub FillDataSetSchema(ByVal conexao As OleDbConnection, ByVal sql As String, _
                                  ByVal parametrosSQL() As Object, ByVal transacao As OleDbTransaction, _
                                  ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional ByVal timout As Integer = -1)

        If PodeUsarTransactionLevel(conexao) Then
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        End If

        Dim da As OleDbDataAdapter = New OleDbDataAdapter(sql, conexao)
        da.SelectCommand.Transaction = transacao
        If timout <> -1 Then
            da.SelectCommand.CommandTimeout = timout
        End If

        HandleObjectParameters(da.SelectCommand, parametrosSQL)
        ' FillSchema loads no rows. It creates or updates the table's columns, keys and
        ' constraints, and SchemaType.Mapped applies the adapter's table mappings, none of which
        ' are set here.
        da.FillSchema(dataSet, SchemaType.Mapped, nomeTabela)

    End Sub

    Public Shared Function ExecuteScalar(ByVal conexao As String, _
            ByVal sql As String, Optional ByVal timout As Integer = -1) As Object

        Dim cnn As OleDbConnection = CreateOpenConnection(conexao)
        Try
            Return ExecuteScalar(cnn, sql, timout)
        Finally
            If cnn.State <> ConnectionState.Closed Then cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes no parameter array. It returns the first column of the first row, or Nothing when the
    ''' query returns no rows.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal conexao As OleDbConnection, _
        ByVal sql As String, Optional ByVal timout As Integer = -1) As Object

        If PodeUsarTransactionLevel(conexao) Then
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        End If

        Dim cmd As OleDbCommand = New OleDbCommand(sql, conexao)
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        Return cmd.ExecuteScalar

    End Function

    Public Shared Function ExecuteScalar(ByVal transacao As OleDbTransaction, _
        ByVal sql As String, Optional ByVal timout As Integer = -1) As Object

        ' This overload adds the isolation prefix only when the connection-string test allows it.
        If PodeUsarTransactionLevel(transacao.Connection) Then
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        End If

        Dim cmd As OleDbCommand = New OleDbCommand(sql, transacao.Connection)
        cmd.Transaction = transacao

        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        Return cmd.ExecuteScalar

    End Function

    ''' <summary>
    ''' Here the SQL Server test reads the raw connection string, since the connection is already
    ''' open. Parameter binding sits inside the Try, so an invalid triple array still closes the
    ''' connection.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal conexao As String, _
    ByVal sql As String, ByVal parametrosSQL() As Object, Optional ByVal timout As Integer = -1) As Object

        Dim cnn As OleDbConnection = CreateOpenConnection(conexao)

        If PodeUsarTransactionLevel(conexao) Then
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        End If

        Dim cmd As OleDbCommand = New OleDbCommand(sql, cnn)
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        Try
            HandleObjectParameters(cmd, parametrosSQL)

            Return cmd.ExecuteScalar
        Finally
            If cnn.State <> ConnectionState.Closed Then cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The ExecuteUpdate overloads send the text unchanged, with no isolation prefix, and return
    ''' ExecuteNonQuery's affected-row count.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal conexao As String, _
            ByVal cmd As String, Optional ByVal timout As Integer = -1) As Integer

        Dim cnn As OleDbConnection = CreateOpenConnection(conexao)
        Try
            Return ExecuteUpdate(cnn, cmd, timout)
        Finally
            If cnn.State <> ConnectionState.Closed Then cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    Public Shared Function ExecuteUpdate(ByVal conexao As OleDbConnection, _
                        ByVal cmdText As String, Optional ByVal timout As Integer = -1) As Integer

        Dim cmd As OleDbCommand = New OleDbCommand(cmdText, conexao)
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        Return cmd.ExecuteNonQuery

    End Function

    ''' <summary>
    ''' Runs a command the caller built. Only the timeout is applied, and the command keeps whatever
    ''' connection and transaction it already carries.
    ''' </summary>
    Public Shared Function ExecuteUpdate(ByVal conexao As OleDbConnection, _
            ByVal cmd As OleDbCommand, Optional ByVal timout As Integer = -1) As Integer

        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        Return cmd.ExecuteNonQuery

    End Function

    Public Shared Function ExecuteUpdate(ByVal transacao As OleDbTransaction, _
            ByVal cmdText As String, Optional ByVal timout As Integer = -1) As Integer

        Dim cmd As OleDbCommand = New OleDbCommand(cmdText, transacao.Connection)
        cmd.Transaction = transacao

        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        Return cmd.ExecuteNonQuery

    End Function

    Public Shared Function ExecuteUpdate(ByVal transacao As OleDbTransaction, _
            ByVal cmdText As String, ByVal parametrosSQL As OleDbParameterCollection, Optional ByVal timout As Integer = -1) As Integer

        Dim cmd As OleDbCommand = New OleDbCommand(cmdText, transacao.Connection)
        cmd.Transaction = transacao

        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        For Each par As OleDbParameter In parametrosSQL
            ' Each parameter is cloned because an OleDbParameter can belong to only one
            ' collection, and the originals still sit in parametrosSQL.
            cmd.Parameters.Add(CType(CType(par, ICloneable).Clone(), OleDbParameter))
        Next

        Return cmd.ExecuteNonQuery

    End Function

    Public Shared Function ExecuteUpdate(ByVal conexao As String, ByVal cmdText As String, _
        ByVal parametrosSQL() As Object, Optional ByVal timout As Integer = -1) As Integer

        Dim cnn As OleDbConnection = CreateOpenConnection(conexao)
        Try
            Return ExecuteUpdate(cnn, cmdText, parametrosSQL, timout)
        Finally
            If cnn.State <> ConnectionState.Closed Then cnn.Close()
            cnn.Dispose()
        End Try

    End Function

    Public Shared Function ExecuteUpdate(ByVal conexao As OleDbConnection, ByVal cmdText As String, _
    ByVal parametrosSQL() As Object, Optional ByVal timout As Integer = -1) As Integer

        Dim cmd As OleDbCommand = New OleDbCommand(cmdText, conexao)
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        HandleObjectParameters(cmd, parametrosSQL)

        Return cmd.ExecuteNonQuery

    End Function

    Public Shared Function ExecuteUpdate(ByVal transacao As OleDbTransaction, ByVal cmdText As String, _
    ByVal parametrosSQL() As Object, Optional ByVal timout As Integer = -1) As Integer

        Dim cmd As OleDbCommand = New OleDbCommand(cmdText, transacao.Connection)
        cmd.Transaction = transacao
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        HandleObjectParameters(cmd, parametrosSQL)

        Dim rows As Integer = cmd.ExecuteNonQuery
        ' Disposes the command it created, whereas the overloads that receive a caller's command
        ' leave disposal to the caller.
        cmd.Dispose()

        Return rows
    End Function

    Public Shared Function ExecuteUpdate(ByVal transacao As OleDbTransaction, ByVal cmd As OleDbCommand, _
    Optional ByVal timout As Integer = -1) As Integer

        ' Changes the caller's command so it runs in this transaction, and that change persists
        ' after the call.
        cmd.Transaction = transacao
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        Return cmd.ExecuteNonQuery
    End Function

    Private Shared Sub HandleObjectParameters(ByVal cmd As OleDbCommand, ByVal parametrosSQL() As Object)
        If parametrosSQL IsNot Nothing Then
            Try
                For I As Integer = 0 To parametrosSQL.Length - 1 Step 3
                    With parametrosSQL
                        cmd.Parameters.Add(CType(.GetValue(I), String), _
                                CType(.GetValue(I + 1), OleDbType)).Value = .GetValue(I + 2)
                    End With
                Next
            Catch
                Throw New ArgumentException("invalid content", "parametrosSQL")
            End Try
        End If
    End Sub

    Public Shared Sub AdicionaParametros(ByRef parmsFiltro() As Object, ByVal nomeCampo As String, ByVal tipoDados As OleDbType, ByVal valor As Object)
        ' Grows the array by three and writes the triple at the end, so after two calls on an
        ' empty array the second triple is at indices 3 to 5. ByRef is needed because Array.Resize
        ' replaces the array. parmsFiltro must already be an array, because its Length is read
        ' before the resize.
        Array.Resize(parmsFiltro, parmsFiltro.Length + 3)
        parmsFiltro.SetValue(nomeCampo, parmsFiltro.Length - 3)
        parmsFiltro.SetValue(tipoDados, parmsFiltro.Length - 2)
        parmsFiltro.SetValue(valor, parmsFiltro.Length - 1)
    End Sub

    Public Shared Sub AdicionaParametros(ByRef parmsFiltro() As Object, ByVal nomeCampo As String, ByVal tipoDados As DbType, ByVal valor As Object)
        Array.Resize(parmsFiltro, parmsFiltro.Length + 3)
        parmsFiltro.SetValue(nomeCampo, parmsFiltro.Length - 3)
        ' An OleDbParameter maps the DbType to its OleDbType.
        parmsFiltro.SetValue((New OleDbParameter With {.DbType = tipoDados}).OleDbType, parmsFiltro.Length - 2)
        parmsFiltro.SetValue(valor, parmsFiltro.Length - 1)
    End Sub

    Public Shared Sub LimpaParametros(ByRef parmsFiltro() As Object)
        ' Resets to an empty array rather than Nothing, so AdicionaParametros can be called
        ' straight after.
        parmsFiltro = New Object() {}
    End Sub


End Class
