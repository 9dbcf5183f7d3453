Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Imports System.Text.RegularExpressions
Imports System.Text

''' <summary>
''' Shared helpers that work on in-memory DataSets and DataTables and on SQL text before it is
''' sent through DBHelper.
''' </summary>
Public Class BDataSet

    '*************************************************************************************************
    ' Ajusta os valores default nos DataSets
    '*************************************************************************************************
    Public Shared Sub SetDefaultsBasicos(ByRef DSet As DataSet)
        ' The counters are Int16, so a count above 32767 tables or columns would overflow.
        Dim I, J As Int16
        Dim DC As DataColumn

        For I = 0 To DSet.Tables.Count - 1
            For J = 0 To DSet.Tables(I).Columns.Count - 1
                DC = DSet.Tables(I).Columns(J)

                If DC.DataType Is GetType(String) Then
                    DSet.Tables(I).Columns(J).DefaultValue = ""
                ElseIf DC.DataType Is GetType(Int16) Or DC.DataType Is GetType(Int32) Or DC.DataType Is GetType(Int64) Or DC.DataType Is GetType(Byte) Or DC.DataType Is GetType(Boolean) Or DC.DataType Is GetType(Decimal) Then
                    ' AutoIncrement columns are skipped so they keep generating their own
                    ' values.
                    If Not DSet.Tables(I).Columns(J).AutoIncrement Then
                        ' The integer 0 is also assigned to Boolean and Decimal columns here.
                        DSet.Tables(I).Columns(J).DefaultValue = 0
                    End If
                ElseIf DC.DataType Is GetType(DateTime) Or DC.DataType Is GetType(Date) Then
                    ' Today carries no time part and is read once, when this method runs, so
                    ' every new row gets that same date.
                    DSet.Tables(I).Columns(J).DefaultValue = Today
                End If
            Next J
        Next I
    End Sub
    ''' <summary>
    ''' Same rules as the DataSet overload, applied to a single table.
    ''' </summary>
    Public Shared Sub SetDefaultsBasicos(ByRef DT As DataTable)
        Dim I As Int16
        Dim DC As DataColumn

        For I = 0 To DT.Columns.Count - 1
            DC = DT.Columns(I)

            If DC.DataType Is GetType(String) Then
                DT.Columns(I).DefaultValue = ""
            ElseIf DC.DataType Is GetType(Int16) Or DC.DataType Is GetType(Int32) Or DC.DataType Is GetType(Int64) Or DC.DataType Is GetType(Byte) Or DC.DataType Is GetType(Boolean) Or DC.DataType Is GetType(Decimal) Then
                If Not DT.Columns(I).AutoIncrement Then
                    DT.Columns(I).DefaultValue = 0
                End If
            ElseIf DC.DataType Is GetType(DateTime) Or DC.DataType Is GetType(Date) Then
                DT.Columns(I).DefaultValue = Today
            End If
        Next I
    End Sub
    '*************************************************************************************************
    ' Seta nos DataSets todos os campos como NO NULLS
    '*************************************************************************************************
    Public Shared Sub SetNoNulls(ByRef DSet As DataSet)
        Dim I, J As Int16

        For I = 0 To DSet.Tables.Count - 1
            For J = 0 To DSet.Tables(I).Columns.Count - 1
                ' Setting AllowDBNull to False on a column that already holds a null raises an
                ' exception. New rows without values need defaults, so SetDefaultsBasicos
                ' should run first.
                DSet.Tables(I).Columns(J).AllowDBNull = False
            Next J
        Next I
    End Sub
    '*************************************************************************************************
    'Description: This will return an array of datarows excluding the duplicates as specified by the 
    'fields that are passed in. The column data types are mapped from the source table. 
    'Parameters: SourceTable - the DataTable you want the distinct rows from 
    'FieldNames - a params list of fields that determines whether a row is distinct or not 
    'Returns: A DataTable that contains the distinct rows (excluding duplicates). 
    'Notes: This could also be made into an extension method.
    '*************************************************************************************************
    Public Shared Function SelectDistinct(ByVal SourceTable As DataTable, ByVal ParamArray FieldNames() As String) As DataTable
        ' An empty list is rejected the same way as Nothing.
        If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then
            Throw New ArgumentNullException("FieldNames")
        End If
        ' Every slot starts as Nothing, so the first sorted row never compares equal and is
        ' always added.
        Dim lastValues(FieldNames.Length - 1) As Object
        Dim newTable As New DataTable

        For Each fieldName As String In FieldNames
            ' A field name missing from SourceTable gives Nothing here, and reading DataType
            ' from it throws.
            newTable.Columns.Add(fieldName, SourceTable.Columns(fieldName).DataType)
        Next

        ' Sorting by the same fields puts equal rows next to each other, so comparing each row
        ' only with the previous one is enough to drop repeats.
        For Each Row As DataRow In (SourceTable.[Select]("", [String].Join(", ", FieldNames)))
            If Not fieldValuesAreEqual(lastValues, Row, FieldNames) Then
                newTable.Rows.Add(createRowClone(Row, newTable.NewRow(), FieldNames))

                setLastValues(lastValues, Row, FieldNames)
            End If
        Next

        Return newTable
    End Function

    Public Shared Function SelectDistinctWithFilter(ByVal SourceTable As DataTable, ByVal Filter As String, ByVal ParamArray FieldNames() As String) As DataTable
        If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then
            Throw New ArgumentNullException("FieldNames")
        End If
        Dim lastValues(FieldNames.Length - 1) As Object
        Dim newTable As New DataTable
        For Each fieldName As String In FieldNames
            newTable.Columns.Add(fieldName, SourceTable.Columns(fieldName).DataType)
        Next
        ' Filter uses DataTable.Select expression syntax, not SQL.
        For Each Row As DataRow In (SourceTable.[Select](Filter, [String].Join(", ", FieldNames)))
            If Not fieldValuesAreEqual(lastValues, Row, FieldNames) Then
                newTable.Rows.Add(createRowClone(Row, newTable.NewRow(), FieldNames))

                setLastValues(lastValues, Row, FieldNames)
            End If
        Next
        Return newTable
    End Function

    '     CreateRowClone -- New datarow created based on the passed in row 
    ' and fields. We need to use the fields because we are only cloning a part of the row. 
    Private Shared Function createRowClone(ByVal sourceRow As DataRow, ByVal newRow As DataRow, ByVal fieldNames As String()) As DataRow
        For Each fieldName As String In fieldNames
            newRow(fieldName) = sourceRow(fieldName)
        Next

        Return newRow
    End Function

    ' FieldValuesAreEquals -- Array of variants
    Private Shared Function fieldValuesAreEqual(ByVal lastValues As Object(), ByVal currentRow As DataRow, ByVal fieldNames As String()) As Boolean
        Dim areEqual As Boolean = True

        For i As Integer = 0 To fieldNames.Length - 1
            ' Row values are never Nothing, because a null comes back as DBNull, and two
            ' DBNull values compare equal. Only the initial state fails here.
            If lastValues(i) Is Nothing OrElse Not lastValues(i).Equals(currentRow(fieldNames(i))) Then
                areEqual = False
                Exit For
            End If
        Next

        Return areEqual
    End Function

    'LastValues -- array
    Private Shared Sub setLastValues(ByVal lastValues As Object(), ByVal sourceRow As DataRow, ByVal fieldNames As String())
        For i As Integer = 0 To fieldNames.Length - 1
            lastValues(i) = sourceRow(fieldNames(i))
        Next
    End Sub

    ''' <summary>
    ''' Joins with a bare comma, for example {"A","B"} gives "A,B".
    ''' </summary>
    Private Shared Function ArrayToCSV(ByVal List As System.Array) As String
        Dim sb As New StringBuilder
        For Each v As String In List
            If sb.Length = 0 Then
                sb.AppendFormat("{0}", v)
            Else
                sb.AppendFormat(",{0}", v)
            End If
        Next
        Return sb.ToString
    End Function

    Public Shared Function RemoveDuplicateRows(ByRef SourceTable As DataTable, ByVal ParamArray FieldNames() As String) As DataTable

        'This function is designed to remove duplicate rows only when they appear concurrently
        'within the dataset. The dataset should be sorted as well. This could also be made into 
        'an extension method. 

        Dim lastValues As New ArrayList
        Dim rows() As DataRow

        ' Select returns a separate array, so rows can be removed from SourceTable while this
        ' loop walks it.
        rows = SourceTable.Select("", ArrayToCSV(FieldNames))

        For Each dr As DataRow In rows
            Dim isMatch As Boolean = True 'Asume first that they ARE a match 

            If lastValues.Count > 0 Then
                Dim i As Integer = 0
                For Each sn As String In FieldNames
                    If lastValues(i) <> dr(sn) Then
                        isMatch = False 'No a match 
                    End If
                    i += 1

                Next
            Else
                isMatch = False
            End If

            ' Only the row matching the previously kept row is removed. The kept row's values
            ' become the new comparison base.
            If (isMatch = True) Then
                SourceTable.Rows.Remove(dr) 'Remove if already found 
            Else
                lastValues = New ArrayList
                For Each sn As String In FieldNames
                    lastValues.Add(dr(sn)) 'Set the fields 
                Next

            End If

        Next

        Return SourceTable

    End Function     'RemoveDuplicateRows 


    ''' <summary>
    ''' Any type not listed, including Int16, Int64 and String, maps to VarChar.
    ''' </summary>
    Public Shared Function GetSQLTypeFromDotNetType(ByVal C As DataColumn) As SqlDbType
        Dim tipo As SqlDbType
        If C.DataType Is GetType(Integer) Then
            tipo = SqlDbType.Int
        ElseIf C.DataType Is GetType(Boolean) Then
            tipo = SqlDbType.Bit
        ElseIf C.DataType Is GetType(Date) Then
            tipo = SqlDbType.DateTime
        ElseIf C.DataType Is GetType(Decimal) Then
            tipo = SqlDbType.Decimal
        ElseIf C.DataType Is GetType(Double) Then
            tipo = SqlDbType.Float
        ElseIf C.DataType Is GetType(Integer) Then
            tipo = SqlDbType.Int
        Else
            tipo = SqlDbType.VarChar
        End If
        Return tipo
    End Function

    Public Shared Sub ParseClausula(ByRef StSQL As String, ByVal R As DataRow, ByRef parms() As Object)

        'Remove os [@
        Dim reg = New Regex("\[@\w+\]")
        ' Strips the brackets from tokens, for example "[@Nome]" becomes "@Nome", so they read
        ' as plain parameters.
        For Each m As Match In reg.Matches(StSQL)
            StSQL = StSQL.Replace(m.Value, m.Value.Substring(1, m.Value.Length - 2))
        Next

        Dim C As DataColumn
        ' A parameter named "@" plus the column name is added for every column of the row's
        ' table, whether or not StSQL uses it. The type mapping is the same as
        ' GetSQLTypeFromDotNetType.
        For Each C In R.Table.Columns
            Dim tipo As SqlDbType
            If C.DataType Is GetType(Integer) Then
                tipo = SqlDbType.Int
            ElseIf C.DataType Is GetType(Boolean) Then
                tipo = SqlDbType.Bit
            ElseIf C.DataType Is GetType(Date) Then
                tipo = SqlDbType.DateTime
            ElseIf C.DataType Is GetType(Decimal) Then
                tipo = SqlDbType.Decimal
            ElseIf C.DataType Is GetType(Double) Then
                tipo = SqlDbType.Float
            ElseIf C.DataType Is GetType(Integer) Then
                tipo = SqlDbType.Int
            Else
                tipo = SqlDbType.VarChar
            End If
            DBHelper.AdicionaParametros(parms, "@" + C.ColumnName, tipo, R(C.ColumnName))
        Next
    End Sub
    Public Shared Sub ParseClausula(ByRef StSQL As String, ByVal ColabID As Integer, ByRef parms() As Object)
        Dim randomGenerator As New BGenerator With {
            .KeyChars = 10,
            .KeyNumbers = 5
        }
        ' A generated name is used for the parameter instead of the token text, and every
        ' occurrence of the token points to it.
        Dim parameterName = "@" & randomGenerator.Generate
        Dim reg = New Regex("\[@@[C|c][O|o][L|l][A|a][B|b][A|a][C|c][T|t][U|u][A|a][L|l]\]")
        For Each m As Match In reg.Matches(StSQL)
            StSQL = StSQL.Replace(m.Value, parameterName)
        Next
        ' One parameter carries ColabID for all replaced occurrences.
        DBHelper.AdicionaParametros(parms, parameterName, SqlDbType.Int, ColabID)
    End Sub

    ''' <summary> Retorna a string SQL passada sem a parte de ORDER BY, se houver algum.
    ''' </summary>
    Public Shared Function RemoveOrderBy(ByVal SQL As String) As String


        ' Matches "order by" plus its list of columns, each with an optional asc or desc, with a
        ' single space or newline after "order" and "by". For example,
        ' "select * from T order by Nome, t.Data desc" becomes "select * from T ".
        Dim reg As New Regex("[O|o][R|r][D|d][E|e][R|r][ \n][B|b][Y|y][ \n][\w.]+(\s+(?i:asc|desc)\b)?(\s*,\s*[\w.]+(\s+(?i:asc|desc)\b)?)*")
        Dim R As Match
        R = reg.Match(SQL)

        If R.Success Then
            Dim orderBySql As String = R.Value

            ' A Count of -1 removes every occurrence of the matched text, compared
            ' case-insensitively.
            SQL = Replace(SQL, R.Value, String.Empty, 1, -1, CompareMethod.Text)
        End If

        Return SQL
    End Function

    ''' <summary> Se as linhas retornadas na SQL forem maiores que o que está
    ''' 	no limite, ajusta o numero de linhas retornadas pela query.
    ''' </summary>
    Public Shared Function SetTop(sql As String, top As Integer) As String
        ''verifica se a query existe o SELECT TOP.

        Dim reg As New Regex("^[S|s]elect[ \n]+([T|t][O|o][P|p][ \n]+\d+)")
        Dim R As Match
        Dim newTop As String = Nothing
        R = reg.Match(sql)
        ' An existing TOP is only ever lowered. For example, "select top 500 * from T" with
        ' top 100 becomes "select top 100 * from T". A TOP of 50 is left as it is.
        If R.Success Then
            newTop = R.Value
            reg = New Regex("\d+")
            Dim n As Match = reg.Match(R.Value)

            If n.Success AndAlso CDbl(n.Value) > top Then

                newTop = Replace(newTop, n.Value, top)
                sql = sql.Remove(0, R.Value.Length)
                sql = sql.Insert(0, newTop)
            End If
        Else
            'Caso nao exista o SELECT TOP então coloca um em qsy que comece com SELECT
            reg = New Regex("^[S|s]elect[ \n]+([D|d][I|i][S|s][T|t][I|i][N|n][C|c][T|t][ \n]+)?")

            ' The patterns are anchored at the start, so leading whitespace or a comment
            ' before select makes them fail to match.
            R = reg.Match(sql)

            If R.Success Then
                ' Inserts right after the matched "select " or "select distinct ". For example,
                ' "select * from T" with 100 becomes "select  top 100 * from T".
                sql = sql.Insert(R.Index + R.Length, String.Format(" top {0} ", top))
            Else

                'Caso a query nao comece com SELECT, envolve com outro SELECT
                'para setar o top corretamente
                If Not String.IsNullOrEmpty(sql) Then
                    ' SQL Server rejects ORDER BY inside a derived table without TOP, so it is
                    ' removed before wrapping. A null or empty sql is returned unchanged.
                    sql = String.Format("select top {0} * from ({1}) as topResults ", top, RemoveOrderBy(sql))
                End If
            End If
        End If

        Return sql
    End Function


    Public Shared Function GetDataSource(ConnString As String, SQL As String, Filter As String, Top As Integer) As DataTable

        Dim parms As Object() = Nothing
        ' The same parms array, holding @Filter, is used for both the schema fill and the
        ' final fill.
        DBHelper.LimpaParametros(parms)
        DBHelper.AdicionaParametros(parms, "@Filter", SqlDbType.VarChar, BUtils.GetTextForSQLLike(Filter, True, True))

        'Descobre os campos retornados na query para poder usar o like nesses campos
        Dim DSet As New DataSet
        ' Only the schema is loaded, to learn the column names of the query.
        DBHelper.FillDataSetSchema(ConnString, SQL, parms, DSet, "TableName")

        ' The query must return at least two columns. The first is treated as the code and the
        ' second as the description, and both are matched against @Filter.
        Dim codigo As String = DSet.Tables(0).Columns(0).ColumnName
        Dim label As String = DSet.Tables(0).Columns(1).ColumnName
        DSet.Dispose()

        Dim SB As New Text.StringBuilder
        SB.Append("select ")
        SB.Append("	* ")
        SB.Append("from ")
        SB.Append("	( ")
        ' ORDER BY is removed because the query becomes a derived table.
        SB.AppendFormat("       {0}", RemoveOrderBy(SQL))
        SB.Append("	) as A ")

        SB.Append("where ")
        SB.AppendFormat("	[{0}] like @Filter ", codigo)
        SB.AppendFormat("	or [{0}] like @Filter ", label)

        Dim NewDS As New DataSet
        ' SetTop sees a statement starting with "select ", so it adds or lowers TOP on the
        ' outer query.
        DBHelper.FillDataSet(ConnString, BDataSet.SetTop(SB.ToString, Top), parms, NewDS, "TableName")
        Return NewDS.Tables(0)
    End Function
End Class
