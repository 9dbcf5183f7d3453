' Wraps ADO.NET ODBC calls in shared helpers that load DataSets, read single values and run
' non-query commands. Overloads that take a connection string create their own connection and
' close and dispose it in a Finally block; overloads that take an OdbcConnection or
' OdbcTransaction leave its lifetime to the caller. Most overloads funnel into one worker per
' operation, which builds the command, applies a timeout only when it is not -1, binds parameters
' and executes. Parameters travel as a flat Object array of name, type and value triples, built
' with AdicionaParametros and bound by HandleObjectParameters.
Imports Microsoft.Data.SqlClient
Imports System.Data.Odbc

Public Class DBOdbcHelper

#Region "[ create open connection ]"
    ' create the openned connection
    Public Shared Function CreateOpenConnection(ByVal conexao As String) As OdbcConnection

        ' The connection comes back open and the caller owns it, so the caller must close or
        ' dispose it.
        Dim cn As OdbcConnection = New OdbcConnection(conexao)
        cn.Open()
        Return cn

    End Function
#End Region

    ' create transaction
    Public Shared Function CreateTransactedConnection(ByVal conexao As String) As OdbcTransaction
        ' The transaction starts on a connection that is not returned separately, so callers reach
        ' it only through the transaction's Connection property and must commit or roll back, then
        ' close that connection themselves.
        Dim cn As OdbcConnection = New OdbcConnection(conexao)
        cn.Open()
        Return cn.BeginTransaction()
    End Function
#Region "[ filling dataset ]"
    ' filling dataset
    Public Shared Function ExecuteDataSet(ByVal conexao As String, ByVal sql As String, Optional timout As Integer = -1) As DataSet
        ' The connection is opened here and closed in the Finally block, so it is released even
        ' when the query throws.
        Dim cn As OdbcConnection = CreateOpenConnection(conexao)
        Try
            Return ExecuteDataSet(cn, sql, Nothing, Nothing, Nothing, timout)
        Finally
            cn.Close()
        End Try
    End Function


    Public Shared Function ExecuteDataSet(ByVal conexao As String, ByVal sql As String, ByVal parametrosSQL() As Object, Optional timout As Integer = -1) As DataSet
        Dim cn As OdbcConnection = CreateOpenConnection(conexao)
        Try
            Return ExecuteDataSet(cn, sql, parametrosSQL, Nothing, Nothing, timout)
        Finally
            cn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Overloads taking a connection or transaction do not close anything; the caller keeps
    ''' ownership of the connection.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal conexao As OdbcConnection, ByVal sql As String, Optional timout As Integer = -1) As DataSet
        Return ExecuteDataSet(conexao, sql, Nothing, Nothing, Nothing, timout)
    End Function
    Public Shared Function ExecuteDataSet(ByVal transacao As OdbcTransaction, ByVal sql As String, Optional timout As Integer = -1) As DataSet
        Return ExecuteDataSet(transacao.Connection, sql, Nothing, transacao, Nothing, timout)
    End Function
    Public Shared Function ExecuteDataSet(ByVal conexao As OdbcConnection, ByVal sql As String, ByVal nomeTabela As String, Optional timout As Integer = -1) As DataSet
        Return ExecuteDataSet(conexao, sql, Nothing, Nothing, nomeTabela, timout)
    End Function
    Public Shared Function ExecuteDataSet(ByVal transacao As OdbcTransaction, ByVal sql As String, ByVal nomeTabela As String, Optional timout As Integer = -1) As DataSet
        Return ExecuteDataSet(transacao.Connection, sql, Nothing, transacao, nomeTabela, timout)
    End Function
    Public Shared Function ExecuteDataSet(ByVal transacao As OdbcTransaction, ByVal sql As String, ByVal parametrosSQL() As Object, ByVal nomeTabela As String, Optional timout As Integer = -1) As DataSet
        Return ExecuteDataSet(transacao.Connection, sql, parametrosSQL, transacao, nomeTabela, timout)
    End Function
    ''' <summary>
    ''' Each ExecuteDataSet overload ends here. The transaction may be Nothing, but when given it
    ''' must belong to conexao, or the provider rejects the command. No isolation-level prefix is
    ''' added on this path.
    ''' </summary>
    Public Shared Function ExecuteDataSet(ByVal conexao As OdbcConnection, ByVal sql As String, ByVal parametrosSQL() As Object, ByVal transacao As OdbcTransaction, ByVal nomeTabela As String, Optional timout As Integer = -1) As DataSet

        Dim retorno As New DataSet
        Dim dataAdapter As OdbcDataAdapter

        dataAdapter = New OdbcDataAdapter(sql, conexao)
        dataAdapter.SelectCommand.Transaction = transacao
        ' -1 is the "not given" marker, so the command keeps the provider's default timeout; any
        ' other value, including 0, is applied as is.
        If timout <> -1 Then
            dataAdapter.SelectCommand.CommandTimeout = timout
        End If

        HandleObjectParameters(dataAdapter.SelectCommand, parametrosSQL)

        ' With a table name the rows land in that table; without one the adapter uses its default
        ' names, such as Table and then Table1 for a second result set.
        If Not nomeTabela Is Nothing Then
            dataAdapter.Fill(retorno, nomeTabela)
        Else
            dataAdapter.Fill(retorno)
        End If

        Return retorno

    End Function

#End Region

#Region "[ carrega dataset ]"

    Public Shared Sub FillDataSet(ByVal conexao As OdbcConnection, ByVal sql As String, ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional timout As Integer = -1)
        FillDataSet(conexao, sql, Nothing, Nothing, dataSet, nomeTabela, timout)
    End Sub
    Public Shared Sub FillDataSet(ByVal transacao As OdbcTransaction, ByVal sql As String, ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional timout As Integer = -1)
        FillDataSet(transacao.Connection, sql, Nothing, transacao, dataSet, nomeTabela, timout)
    End Sub
    Public Shared Sub FillDataSet(ByVal conexao As String, ByVal sql As String, ByVal parametrosSQL() As Object, ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional timout As Integer = -1)
        ' The connection is left closed on purpose, because the adapter's Fill opens a closed
        ' connection and closes it again afterwards; the Finally block closes it only if it is
        ' still open, then disposes it.
        Dim cn As OdbcConnection = New OdbcConnection(conexao)
        Try
            FillDataSet(cn, sql, parametrosSQL, Nothing, dataSet, nomeTabela, timout)
        Finally
            If cn.State <> ConnectionState.Closed Then
                cn.Close()
            End If
            cn.Dispose()
        End Try
    End Sub
    Public Shared Sub FillDataSetSchema(ByVal conexao As String, ByVal sql As String, ByVal parametrosSQL() As Object, ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional timout As Integer = -1)
        ' This works like the string overload of FillDataSet but loads only the schema through
        ' FillDataSetSchema, with the same close-and-dispose cleanup.
        Dim oConn As OdbcConnection = New OdbcConnection(conexao)

        Try

            FillDataSetSchema(oConn, sql, parametrosSQL, Nothing, dataSet, nomeTabela, timout)

        Finally
            If oConn.State <> ConnectionState.Closed Then
                oConn.Close()
            End If
            oConn.Dispose()
        End Try

    End Sub
    Public Shared Sub FillDataSet(ByVal conexao As String, ByVal sql As String, ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional TimeOut As Integer = 0, Optional timout As Integer = -1)
        Dim cn As OdbcConnection = New OdbcConnection(conexao)
        Try
            ' The value passed on is TimeOut, default 0, not timout. Because 0 differs from -1,
            ' the worker writes it to CommandTimeout.
            FillDataSet(cn, sql, Nothing, Nothing, dataSet, nomeTabela, TimeOut)
        Finally
            If cn.State <> ConnectionState.Closed Then
                cn.Close()
            End If
            cn.Dispose()
        End Try
    End Sub
    Public Shared Sub FillDataSet(ByVal transacao As OdbcTransaction, ByVal sql As String, ByVal parametrosSQL() As Object, ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional timout As Integer = -1)
        FillDataSet(transacao.Connection, sql, parametrosSQL, transacao, dataSet, nomeTabela, timout)
    End Sub
    Public Shared Sub FillDataSet(ByVal conexao As OdbcConnection, ByVal sql As String, ByVal parametrosSQL() As Object, ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional timout As Integer = -1)
        FillDataSet(conexao, sql, parametrosSQL, Nothing, dataSet, nomeTabela, timout)
    End Sub

    Private Shared Function PodeUsarTransactionLevel(ByVal conexao As OdbcConnection) As Boolean
        ' The check looks only at the connection's ConnectionString, not at the server it is
        ' connected to.
        Return PodeUsarTransactionLevel(conexao.ConnectionString)
    End Function

    Private Shared Function PodeUsarTransactionLevel(ByVal conexao As String) As Boolean
        ' The match is a case-sensitive substring test. For example, "Driver={SQL
        ' Server};Server=x" returns True, while "driver={sql server}" returns False, so no prefix
        ' is added for it.
        If (conexao.Contains("SQL Server")) Then
            Return True
        End If
        Return False


    End Function
    Public Shared Sub FillDataSet(ByVal conexao As OdbcConnection,
                                  ByVal sql As String, ByVal parametrosSQL() As Object, ByVal transacao As OdbcTransaction,
                                  ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional timeout As Integer = -1)

        If PodeUsarTransactionLevel(conexao) Then
            ' The statement is joined to the caller's SQL as one batch with a semicolon, so the
            ' isolation level applies to the session before the query runs. For other drivers the
            ' SQL is sent unchanged.
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        End If
        Dim dataAdapter As OdbcDataAdapter

        dataAdapter = New OdbcDataAdapter(sql, conexao)
        If timeout <> -1 Then
            dataAdapter.SelectCommand.CommandTimeout = timeout
        End If
        dataAdapter.SelectCommand.Transaction = transacao
        HandleObjectParameters(dataAdapter.SelectCommand, parametrosSQL)

        ' Rows are loaded into the caller's DataSet under nomeTabela. A table that already exists
        ' is filled in place instead of being replaced.
        dataAdapter.Fill(dataSet, nomeTabela)

    End Sub
    Public Shared Sub FillDataSetSchema(ByVal conexao As OdbcConnection,
                                        ByVal sql As String, ByVal parametrosSQL() As Object, ByVal transacao As OdbcTransaction,
                                        ByVal dataSet As DataSet, ByVal nomeTabela As String, Optional timout As Integer = -1)

        If PodeUsarTransactionLevel(conexao) Then
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        End If
        Dim dataAdapter As OdbcDataAdapter

        dataAdapter = New OdbcDataAdapter(sql, conexao)
        dataAdapter.SelectCommand.Transaction = transacao
        If timout <> -1 Then
            dataAdapter.SelectCommand.CommandTimeout = timout
        End If
        HandleObjectParameters(dataAdapter.SelectCommand, parametrosSQL)

        ' FillSchema with SchemaType.Mapped applies the adapter's table mappings and adds columns
        ' and key information to nomeTabela without loading any rows.
        dataAdapter.FillSchema(dataSet, SchemaType.Mapped, nomeTabela)

    End Sub
#End Region

#Region "[ dataset a partir do SqlDataReader ]"
    Public Shared Sub FillDataSet(ByVal dataSet As DataSet, ByVal nomeTabela As String, ByVal dataReader As OdbcDataReader, ByVal firstRecord As Integer, ByVal maxRecords As Integer)

        ' The reader is consumed from startRecord (zero-based) for up to maxRecords rows; a
        ' maxRecords of 0 loads every remaining row. The reader's connection stays under the
        ' caller's control.
        Dim dataAdapter As New ReaderDataAdapter
        dataAdapter.Fill(dataSet, nomeTabela, dataReader, firstRecord, maxRecords)

    End Sub

    ' Makes the adapter's protected Fill from a reader callable.
    Private Class ReaderDataAdapter
        Inherits Common.DbDataAdapter
        ''' <summary>
        ''' DbDataAdapter's Fill from an IDataReader is protected, so this subclass exists only to
        ''' expose it to FillDataSet.
        ''' </summary>
        Public Overloads Function Fill(dataSet As DataSet, srcTable As String, dataReader As IDataReader, startRecord As Integer, maxRecords As Integer) As Integer
            Return MyBase.Fill(dataSet, srcTable, dataReader, startRecord, maxRecords)
        End Function
    End Class
#End Region

#Region "[ executa um scalar ]"
    Public Shared Function ExecuteScalar(ByVal conexao As String, ByVal sql As String, Optional timout As Integer = -1) As Object
        Dim cn As OdbcConnection = CreateOpenConnection(conexao)
        Try
            ' The wrapped overload adds the isolation prefix when needed; the Finally block closes
            ' only a connection that is still open, then disposes it.
            Return ExecuteScalar(cn, sql, timout)
        Finally
            If cn.State <> ConnectionState.Closed Then
                cn.Close()
            End If
            cn.Dispose()
        End Try
    End Function

    Public Shared Function ExecuteScalar(ByVal conexao As OdbcConnection, ByVal sql As String, Optional timout As Integer = -1) As Object

        ' The command gets no transaction, so this overload suits only connections with no pending
        ' transaction.
        If PodeUsarTransactionLevel(conexao) Then
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        End If
        Dim cmd As OdbcCommand = New OdbcCommand(sql, conexao)
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If
        Return cmd.ExecuteScalar()

    End Function

    Public Shared Function ExecuteScalar(ByVal transacao As OdbcTransaction, ByVal sql As String, Optional timout As Integer = -1) As Object

        ' Unlike the other scalar overloads, this one adds the READ UNCOMMITTED prefix without
        ' checking the connection string.
        sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        Dim cmd As OdbcCommand = New OdbcCommand(sql, transacao.Connection)
        cmd.Transaction = transacao
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If
        Return cmd.ExecuteScalar()

    End Function

    Public Shared Function ExecuteScalar(ByVal conexao As String, ByVal sql As String, ByVal parametrosSQL() As Object, Optional timout As Integer = -1) As Object

        Dim cn As OdbcConnection = CreateOpenConnection(conexao)

        ' The driver test runs on the raw connection string, which gives the same answer the
        ' connection itself would.
        If PodeUsarTransactionLevel(conexao) Then
            sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;" & sql
        End If
        Dim cmd As OdbcCommand = New OdbcCommand(sql, cn)
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If


        Try
            ' Binding happens inside the Try, so a malformed parameter array still leads to the
            ' connection being closed and disposed.
            HandleObjectParameters(cmd, parametrosSQL)
            Return cmd.ExecuteScalar()
        Finally
            If cn.State <> ConnectionState.Closed Then
                cn.Close()
            End If
            cn.Dispose()
        End Try

    End Function

#End Region

#Region "[ executa um update ]"

    Public Shared Function ExecuteUpdate(ByVal conexao As String, ByVal cmd As String, Optional timout As Integer = -1) As Integer
        Dim cn As OdbcConnection = CreateOpenConnection(conexao)
        Try
            Return ExecuteUpdate(cn, cmd, timout)
        Finally
            If cn.State <> ConnectionState.Closed Then
                cn.Close()
            End If
            cn.Dispose()
        End Try
    End Function

    Public Shared Function ExecuteUpdate(ByVal conexao As OdbcConnection, ByVal cmdText As String, Optional timout As Integer = -1) As Integer

        Dim cmd As OdbcCommand = New OdbcCommand(cmdText, conexao)
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If
        ' ExecuteNonQuery returns the driver's affected-row count. No isolation prefix is added to
        ' updates on any path.
        Return cmd.ExecuteNonQuery()

    End Function

    Public Shared Function ExecuteUpdate(ByVal conexao As OdbcConnection, ByVal cmd As OdbcCommand, Optional timout As Integer = -1) As Integer
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If
        ' The caller's command runs as built; only its timeout may be changed here.
        Return cmd.ExecuteNonQuery()
    End Function

    Public Shared Function ExecuteUpdate(ByVal transacao As OdbcTransaction, ByVal cmdText As String, Optional timout As Integer = -1) As Integer

        Dim cmd As OdbcCommand = New OdbcCommand(cmdText, transacao.Connection)
        cmd.Transaction = transacao
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If
        Return cmd.ExecuteNonQuery()

    End Function

    Public Shared Function ExecuteUpdate(ByVal transacao As OdbcTransaction, ByVal cmdText As String, ByVal parametrosSQL As SqlParameterCollection, Optional timout As Integer = -1) As Integer

        Dim cmd As OdbcCommand = New OdbcCommand(cmdText, transacao.Connection)
        cmd.Transaction = transacao
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        ' Each SqlParameter contributes only its name and value. AddWithValue lets the ODBC
        ' provider infer the type from the value, and the order of the collection decides which
        ' placeholder each value fills.
        For Each sqlP As SqlParameter In parametrosSQL
            cmd.Parameters.AddWithValue(sqlP.ParameterName, sqlP.Value)
        Next
        Return cmd.ExecuteNonQuery()

    End Function

#Region "[ nova forma de executar push daq ]"
    Public Shared Function ExecuteUpdate(ByVal conexao As String, ByVal cmdText As String, ByVal parametrosSQL() As Object, Optional timout As Integer = -1) As Integer
        Dim cn As OdbcConnection = CreateOpenConnection(conexao)
        Try
            Return ExecuteUpdate(cn, cmdText, parametrosSQL, timout)
        Finally
            If cn.State <> ConnectionState.Closed Then
                cn.Close()
            End If
            cn.Dispose()
        End Try
    End Function

    Public Shared Function ExecuteUpdate(ByVal conexao As OdbcConnection, ByVal cmdText As String, ByVal parametrosSQL() As Object, Optional timout As Integer = -1) As Integer

        Dim cmd As OdbcCommand = New OdbcCommand(cmdText, conexao)
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If
        HandleObjectParameters(cmd, parametrosSQL)
        Return cmd.ExecuteNonQuery()

    End Function

    Public Shared Function ExecuteUpdate(ByVal transacao As OdbcTransaction, ByVal cmdText As String, ByVal parametrosSQL() As Object, Optional timout As Integer = -1) As Integer

        Dim cmd As OdbcCommand = New OdbcCommand(cmdText, transacao.Connection)
        cmd.Transaction = transacao
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If
        HandleObjectParameters(cmd, parametrosSQL)
        ' The result is saved before the command is disposed, so the count is still returned after
        ' the command has been released.
        Dim retorno As Integer = cmd.ExecuteNonQuery()
        cmd.Dispose()
        Return retorno

    End Function

    Public Shared Function ExecuteUpdate(ByVal transacao As OdbcTransaction, ByVal cmd As OdbcCommand, Optional timout As Integer = -1) As Integer

        ' The given transaction replaces any transaction already on the command, so it must belong
        ' to the command's connection.
        cmd.Transaction = transacao
        If timout <> -1 Then
            cmd.CommandTimeout = timout
        End If

        Return cmd.ExecuteNonQuery()

    End Function
#End Region

#End Region

#Region "[ tratamento de parametros ]"

    ' trata os parametros
    Private Shared Sub HandleObjectParameters(ByVal cmd As OdbcCommand, ByVal parametrosSQL() As Object)

        ' Nothing means no parameters, and the command is left untouched.
        If Not parametrosSQL Is Nothing Then
            Dim i As Integer
            Try
                ' The array holds triples of name, OdbcType as a number, and value. For example,
                ' {"@id", OdbcType.Int, 5, "@nm", OdbcType.VarChar, "x"} has length 6, so i is 0
                ' and then 3, adding two parameters. ODBC binds them in order to the ? markers in
                ' the SQL.
                For i = 0 To parametrosSQL.Length - 1 Step 3
                    cmd.Parameters.Add(CType(parametrosSQL(i), String), CType(CInt(parametrosSQL(i + 1)), OdbcType)).Value = parametrosSQL(i + 2)
                Next
            Catch
                ' Any failure, such as a length that is not a multiple of 3 (which reads past the
                ' end) or a type slot that is not numeric, is reported as an ArgumentException.
                ' Parameters added before the failure stay on the command.
                Throw (New ArgumentException("invalid content", "parametrosSQL"))
            End Try
        End If

    End Sub

    ' adiciona parametros para o select
    Public Shared Sub AdicionaParametros(ByRef parmsFiltro() As Object, ByVal nomeCampo As String, ByVal tipoDados As OdbcType, ByVal valor As Object)

        ' ReDim takes an upper bound, so Length + 2 grows the array by three slots. For example,
        ' an empty array of length 0 becomes length 3, and indexes 0, 1 and 2 receive name, type
        ' and value. The array must not be Nothing, because its Length is read first.
        ReDim Preserve parmsFiltro(parmsFiltro.Length + 2)
        parmsFiltro.SetValue(nomeCampo, parmsFiltro.Length - 3)
        ' The enum is stored boxed; HandleObjectParameters turns it back into an OdbcType through
        ' CInt.
        parmsFiltro.SetValue(tipoDados, parmsFiltro.Length - 2)
        parmsFiltro.SetValue(valor, parmsFiltro.Length - 1)

    End Sub

    ' libera os parametros
    Public Shared Sub LimpaParametros(ByRef parmsFiltro() As Object)

        ' An upper bound of -1 gives a zero-length array rather than Nothing, which is the
        ' starting state AdicionaParametros needs.
        ReDim parmsFiltro(-1)

    End Sub

#End Region

End Class
