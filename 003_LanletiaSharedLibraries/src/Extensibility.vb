' Reads extensibility data from SQL Server: attribute definitions with their module links and
' optional change history, attribute groups with their member attributes, and stored values of
' dynamic attributes. Overloads that take a connection string open their own connection and a
' transaction, delegate to the overload that takes a transaction, then roll back. They log any
' error and return Nothing. Overloads that take a transaction wrap any error in BErrorException
' instead. Each loader first fills a DataSet with a main query and collects the returned ids. It
' then runs follow-up queries limited to those ids and builds the nested objects by matching child
' rows in memory.
Imports Lanletia.GalveTor.Shared.Libraries.DBHelper
Imports Lanletia.GalveTor.Shared.Libraries.Exceptions
Imports Lanletia.GalveTor.Shared.Libraries.BUtils
Imports Lanletia.GalveTor.Shared.Libraries
Imports System.Text
Imports Microsoft.Data.SqlClient

Partial Public Class Extensibility
    ''' <summary>
    ''' These constants are spliced into SQL text and also used as DataSet table names, so each
    ''' FillDataSet result is read back under the same constant.
    ''' </summary>
    Private Const TableName As String = "AMS_Atributos"
    Private Const TableName_Module As String = "AMS_AtributosModulo"
    Private Const TableName_Groups As String = "AMS_GruposAtributos"
    Private Const TableName_Group_Attributes As String = "AMS_AtributosGrupo"
    ''' <summary>
    ''' Used only as the DataSet table key; the history query writes its table name directly in its
    ''' own SQL text.
    ''' </summary>
    Private Const TableNameHistory As String = "DL_Extensibility_FieldsHistory"

#Region "Atributos"

    ''' <summary>
    ''' Get Attribute
    ''' </summary>
    Public Shared Function GetAttribute(ConnectionString As String, Id As Integer) As Extensibility.Attribute
        ' Only Id is set on the filter. The null-conditional handles the Nothing that the
        ' connection-string overload returns after a logged error, so both a failure and an
        ' unknown id give Nothing.
        Return GetAttributes(ConnectionString, New Extensibility.Attribute.Filter With {
                                     .Id = Id
                                     })?.FirstOrDefault
    End Function

    ''' <summary>
    ''' Get Attributes
    ''' </summary>
    Public Shared Function GetAttributes(ConnectionString As String, Filter As Extensibility.Attribute.Filter) As List(Of Extensibility.Attribute)
        Dim Result As List(Of Extensibility.Attribute) = Nothing
        ' PersistSecurityInfo True keeps the password in SqlConnection.ConnectionString after
        ' Open. The mapping below passes Transaction.Connection.ConnectionString to every
        ' Attribute, which would otherwise receive the string without credentials.
        Dim csb As New SqlConnectionStringBuilder(ConnectionString) With {.PersistSecurityInfo = True}
        Dim Transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing
        Try
            connection = New SqlConnection(csb.ConnectionString)
            connection.Open()
            ' The transaction exists only so the transaction overload can be reused; nothing is
            ' written, and Rollback ends it without committing.
            Transaction = connection.BeginTransaction
            Result = GetAttributes(Transaction, Filter)
            Transaction.Rollback()
        Catch err As Exception
            ' The error is logged and swallowed, and Result stays Nothing, so callers must test
            ' for Nothing rather than catch.
            BError.LogSystemError(err)
            If Transaction IsNot Nothing Then Transaction.Rollback()
        Finally
            connection.Close()
            Transaction = Nothing
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Get Attributes
    ''' </summary>
    Public Shared Function GetAttributes(Transaction As SqlTransaction, Filter As Extensibility.Attribute.Filter) As List(Of Extensibility.Attribute)
        Dim ds As New DataSet
        Try
            ' LimpaParametros resets the array, and each AdicionaParametros appends a named
            ' parameter. The same array is passed to all three queries below, so @ModuleName and
            ' @Key set here also drive the history query.
            Dim params() As Object = Nothing
            LimpaParametros(params)
            ' A missing Id becomes null, and the "@CodAtributo is null" branch below then lets
            ' every row through.
            AdicionaParametros(params, "CodAtributo", SqlDbType.Int, ACNullableInt(Filter.Id))
            AdicionaParametros(params, "ModuleName", SqlDbType.VarChar, BUtils.ACStr(Filter.ModuleName))
            AdicionaParametros(params, "Fixed", SqlDbType.Bit, ACNullableBool(Filter.Fixed))
            AdicionaParametros(params, "FromId", SqlDbType.Int, ACNullableInt(Filter.FromId))
            AdicionaParametros(params, "ToId", SqlDbType.Int, ACNullableInt(Filter.ToId))
            ' Description is always matched with LIKE and has no null bypass, so the pattern
            ' returned by GetTextForSQLLike alone decides whether this condition passes every row.
            AdicionaParametros(params, "Description", SqlDbType.VarChar, GetTextForSQLLike(Filter.Description, True, True))
            AdicionaParametros(params, "Key", SqlDbType.VarChar, ACNullableStr(Filter.KeyValue))
            AdicionaParametros(params, "Cultura", SqlDbType.VarChar, ACNullableStr(Filter.Cultura))

            Dim strSql As New StringBuilder
            strSql.AppendLine("select ")
            strSql.AppendLine("  CodAtributo ")
            ''Descrição
            strSql.AppendLine(Comum.GetConsultaTraducao("CodAtributo", "Descricao", "Descricao", "ManuAtributos", "Descricao", Filter.Cultura))
            ''Descrição externa
            strSql.AppendLine(Comum.GetConsultaTraducao("CodAtributo", "DescricaoExterna", "DescricaoExterna", "ManuAtributos", "DescricaoExterna", Filter.Cultura))

            strSql.AppendLine(" ,TipoAtributo ")
            strSql.AppendLine(" ,SQL ")
            strSql.AppendLine(" ,ControlTs ")
            strSql.AppendLine(" ,IDConnstr ")
            strSql.AppendLine(" ,FormatoResultado ")
            strSql.AppendLine(" ,Obrigatorio ")
            strSql.AppendLine(" ,IDFormulaCalculo ")
            strSql.AppendLine(" ,TemplateFicheiro ")
            strSql.AppendLine(" ,SQLValueMember ")
            strSql.AppendLine(" ,SQLDisplayMember ")
            strSql.AppendLine(" ,SQLLimitaLista ")
            strSql.AppendLine(" ,SQLValida ")
            strSql.AppendLine(" ,ValorDefeito ")
            strSql.AppendLine(" ,IsReadOnly ")
            strSql.AppendLine(" ,SurveyID ")
            strSql.AppendLine(" ,DocID ")
            strSql.AppendLine(" ,GrupoAtributosId ")
            strSql.AppendLine(" ,NumeroMaximoLinhasTabela ")
            strSql.AppendLine(" ,ListagemId ")
            strSql.AppendLine(" ,UtCriacao ")
            strSql.AppendLine(" ,DataCriacao ")
            strSql.AppendLine(" ,UtAlt ")
            strSql.AppendLine(" ,DataAlt ")
            ' Correlated subquery for the formula text; it yields null when IDFormulaCalculo
            ' matches no formula.
            strSql.AppendLine(" ,(SELECT FormulaResCalc FROM AMS_Formulas WHERE CodFormula = T.IDFormulaCalculo) FormulaResCalc ")
            strSql.AppendLine("from ")
            strSql.AppendFormat("	{0} T ", TableName)
            strSql.AppendLine("where ")
            strSql.AppendLine("	(CodAtributo=@CodAtributo or @CodAtributo is null) ")
            ' An empty ModuleName turns the module test off. Otherwise the attribute must be
            ' linked to that module, and @Fixed narrows on the Fixo flag only when it is not null.
            strSql.AppendLine("	and (@ModuleName='' or exists (select 1 from AMS_AtributosModulo where CodAtributo=T.CodAtributo and CodModulo=@ModuleName and (Fixo=@Fixed or @Fixed is null) )) ")
            strSql.AppendLine("	and (Descricao like @Description) ")
            strSql.AppendLine("	and ")
            strSql.AppendLine("	( ")
            ' Worked example: FromId 10 and ToId null keeps ids of 10 or more. FromId 10 and ToId
            ' 20 keeps 10 through 20 inclusive. Both null applies no range.
            strSql.AppendLine("		(@FromId is null and @ToId is null) ")
            strSql.AppendLine("		or (CodAtributo>=@FromId and @ToId is null) ")
            strSql.AppendLine("		or (CodAtributo<=@ToId and @FromId is null) ")
            strSql.AppendLine("		or (CodAtributo between @FromId and @ToId) ")
            strSql.AppendLine("	) ")
            ' The type lists are inserted into the SQL text as they are, not as parameters, so
            ' they must already be comma-separated SQL literals.
            If (Filter.Type IsNot Nothing) Then
                strSql.AppendFormat("	and (TipoAtributo in ({0})) ", Filter.TipoAtributo)
            End If
            If (Filter.ExcludeType IsNot Nothing) Then
                strSql.AppendFormat("	and (TipoAtributo not in ({0})) ", Filter.ExcluiTipoAtributo)
            End If
            If (Filter.IDs.Any) Then
                ' Integer ids are joined directly, so {3, 7} becomes "in (3, 7)". IDs must not be
                ' Nothing, because Any is called on it.
                strSql.AppendFormat("	and (CodAtributo in ({0})) ", String.Join(", ", Filter.IDs))
            End If
            If (Filter.MethodsID.Any) Then
                Dim methodParameters As New List(Of String)
                For Each methodId As String In Filter.MethodsID
                    ' Method ids are strings, so each one gets its own parameter. "A" and "B"
                    ' become @MethodId0 and @MethodId1, with the list count supplying the next
                    ' index, and Nothing is sent as an empty string.
                    Dim parameterName As String = "MethodId" & methodParameters.Count
                    AdicionaParametros(params, parameterName, SqlDbType.VarChar, If(methodId, String.Empty))
                    methodParameters.Add("@" & parameterName)
                Next
                strSql.AppendFormat("    and CodAtributo in (Select CodAtributo from AMS_CamposAdicionaisMetAnalises Where CodMetodo in ({0})) ", String.Join(", ", methodParameters))
            End If
            If (Filter.GroupIDs.Any) Then
                strSql.AppendFormat("    and CodAtributo in (Select CodAtributo from AMS_AtributosGrupo Where IDGrupo in ({0})) ", String.Join(", ", Filter.GroupIDs.ToList()))
            End If
            FillDataSet(Transaction, strSql.ToString(), params, ds, TableName)

            Dim ListaDadosDetalhes As DataRow() = ds.Tables(TableName).Select()
            ' Distinct ids of the attributes just loaded; the module and history queries are
            ' restricted to exactly these.
            Dim listaAttributes As List(Of Integer) = (From r In ListaDadosDetalhes Select CType(r("CodAtributo"), Integer)).Distinct.ToList
            If Not listaAttributes.Any Then
                ' The -1 keeps the IN list below non-empty, because SQL Server rejects "in ()".
                listaAttributes.Add(-1)
            End If

            strSql = New StringBuilder
            strSql.AppendLine("select ")
            strSql.AppendLine("	* ")
            strSql.AppendLine("from ")
            strSql.AppendFormat("	{0} T ", TableName_Module)
            strSql.AppendLine("where ")
            strSql.AppendFormat("	CodAtributo in ({0}) ", String.Join(", ", listaAttributes))
            ' Module links for all loaded attributes arrive in one round trip and are split per
            ' attribute during mapping.
            FillDataSet(Transaction, strSql.ToString(), params, ds, TableName_Module)

            ' History is matched through @ModuleName and @Key, so both the filter's ModuleName and
            ' its KeyValue must be set for rows to be found.
            If (Filter.LoadHistory) Then
                strSql = New StringBuilder
                strSql.AppendLine("SELECT  ")
                strSql.AppendLine("    defh.[Date],  ")
                strSql.AppendLine("    defh.UserId,  ")
                strSql.AppendLine("    defh.[Key],  ")
                strSql.AppendLine("    defh.AttributeId,  ")
                ' isnull falls back to the raw UserId when no user row matches.
                strSql.AppendLine("	 isnull((select Nome from Utilizadores where ID = defh.UserId),  defh.UserId) as UserName, ")
                strSql.AppendLine("    defh.[Value],  ")
                strSql.AppendLine("    defh.ValueRTF  ")
                strSql.AppendLine("FROM dbo.DL_Extensibility_FieldsHistory defh ")
                strSql.AppendLine("WHERE     defh.Module = @ModuleName ")
                strSql.AppendLine("	AND defh.[Key] = @Key ")
                strSql.AppendFormat("	AND defh.AttributeId  in ({0}) ", String.Join(", ", listaAttributes))
                FillDataSet(Transaction, strSql.ToString(), params, ds, TableNameHistory)
            End If

            ' Builds one Attribute per main row, and a null Obrigatorio defaults to "N". Child
            ' rows are found with DataTable.Select on CodAtributo, with modules sorted by Ordem
            ' and history sorted by Date. The history table exists only when LoadHistory is set,
            ' so the If prevents a lookup of a missing table.
            Return (From DetailRow As DataRow In ds.Tables(TableName)
                    Select New Extensibility.Attribute(Transaction.Connection.ConnectionString) With {._CodAtributo = CType(DetailRow("CodAtributo"), Integer),
                    .Descricao = BUtils.ACStr(DetailRow("Descricao")), .DescricaoExterna = BUtils.ACStr(DetailRow("DescricaoExterna")), .TipoAtributo = BUtils.ACStrNullable(DetailRow("TipoAtributo")),
                    .SQL = BUtils.ACStrNullable(DetailRow("SQL")), .ControlTs = BUtils.ACByteNullable(DetailRow("ControlTs")), .IDConnstr = BUtils.ACIntNullable(DetailRow("IDConnstr")),
                    .FormatoResultado = BUtils.ACStrNullable(DetailRow("FormatoResultado")), .Obrigatorio = If(BUtils.ACStrNullable(DetailRow("Obrigatorio")), "N"),
                    .IDFormulaCalculo = BUtils.ACIntNullable(DetailRow("IDFormulaCalculo")), .FormulaResCalc = BUtils.ACStrNullable(DetailRow("FormulaResCalc")),
                    .TemplateFicheiro = BUtils.ACStrNullable(DetailRow("TemplateFicheiro")), .SQLValueMember = BUtils.ACStrNullable(DetailRow("SQLValueMember")),
                    .SQLDisplayMember = BUtils.ACStrNullable(DetailRow("SQLDisplayMember")), .SQLLimitaLista = BUtils.ACStrNullable(DetailRow("SQLLimitaLista")),
                    .SQLValida = BUtils.ACStrNullable(DetailRow("SQLValida")), .ValorDefeito = BUtils.ACStrNullable(DetailRow("ValorDefeito")), .IsReadOnly = BUtils.ACBool(DetailRow("IsReadOnly")),
                    .SurveyID = BUtils.ACIntNullable(DetailRow("SurveyID")), .DocID = BUtils.ACIntNullable(DetailRow("DocID")), .GrupoAtributosId = BUtils.ACIntNullable(DetailRow("GrupoAtributosId")),
                    .NumeroMaximoLinhasTabela = BUtils.ACIntNullable(DetailRow("NumeroMaximoLinhasTabela")), .ListagemId = BUtils.ACIntNullable(DetailRow("ListagemId")),
                    ._UtCriacao = BUtils.ACInt(DetailRow("UtCriacao")), ._DataCriacao = BUtils.ACDate(DetailRow("DataCriacao")), ._UtAlt = BUtils.ACInt(DetailRow("UtAlt")), ._DataAlt = BUtils.ACDate(DetailRow("DataAlt")),
                    .Modules = (From m In ds.Tables(TableName_Module).Select($"CodAtributo={DetailRow("CodAtributo")}", "Ordem")
                                Select New Extensibility.Attribute.Module(CInt(m("CodAtributo")), CStr(m("CodModulo")).ToUpper, BUtils.ACBool(m("Fixo")), BUtils.ACIntNullable(m("Ordem"))) With {.Ln = BUtils.ACIntNullable(m("Ln"))}).ToList,
                    .AttributeHistory = If(Not Filter.LoadHistory, New List(Of AttributeChange), (From h In ds.Tables(TableNameHistory).Select($"AttributeId={DetailRow("CodAtributo")}", "Date")
                                Select New AttributeChange With {.Date = BUtils.ACDate(h("Date")), .UserId = BUtils.ACInt(h("UserId")), .UserName = BUtils.ACStr(h("UserName")), .Value = BUtils.ACStrNullable(h("Value")), .ValueRtf = BUtils.ACStrNullable(h("ValueRTF"))}).ToList)}
                    ).ToList
        Catch ex As Exception
            ' Failures in the queries and in the mapping are rethrown as BErrorException; the
            ' caller's transaction is neither committed nor rolled back here.
            Throw New BErrorException(ex)
        Finally
            ' The DataSet is disposed whether the method returns or throws.
            ds.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Get Module Attributes
    ''' </summary>
    Public Shared Function GetModuleAttributes(ConnectionString As String, ModuleName As String) As List(Of Extensibility.Attribute.Module)
        ' Reads only the module link rows for one module in a single query, without a transaction.
        Dim ds As New DataSet
        Try
            Dim params() As Object = Nothing
            LimpaParametros(params)
            ' The module code is passed as a parameter and compared with "=", so its collation
            ' decides whether case matters.
            AdicionaParametros(params, "CodModulo", SqlDbType.VarChar, ModuleName)

            Dim strSql As New StringBuilder
            strSql.Append("select ")
            strSql.Append("	* ")
            strSql.Append("from ")
            strSql.AppendFormat("	{0} T ", TableName_Module)
            strSql.Append("where ")
            strSql.Append("	CodModulo=@CodModulo ")
            FillDataSet(ConnectionString, strSql.ToString(), params, ds, TableName_Module)

            Return (From DetailRow As DataRow In ds.Tables(TableName_Module)
                    Select New Extensibility.Attribute.Module With {
                    ._AttributeId = CType(DetailRow("CodAtributo"), Integer),
                    .CodModulo = CType(DetailRow("CodModulo"), String).ToUpper,
                    .Fixo = CType(DetailRow("Fixo"), Boolean),
                    .Order = BUtils.ACIntNullable(DetailRow("Ordem"))
                    }).ToList()
        Catch ex As Exception
            Throw New BErrorException(ex)
        Finally
            ds.Dispose()
        End Try
    End Function

#End Region

#Region "Grupos"

    ''' <summary>
    ''' Get Groups
    ''' </summary>
    Public Shared Function GetGroup(ConnectionString As String, Id As Integer) As Extensibility.Group
        ' GetGroups rethrows instead of returning Nothing, so no null-conditional is needed.
        ' FirstOrDefault gives Nothing for an unknown id.
        Return GetGroups(ConnectionString, New Extensibility.Group.Filter With {.Id = Id}).FirstOrDefault
    End Function

    ''' <summary>
    ''' Get Groups
    ''' </summary>
    Public Shared Function GetGroups(ConnectionString As String, Filter As Extensibility.Group.Filter) As List(Of Extensibility.Group)
        Dim ds As New DataSet
        Try
            Dim params() As Object = Nothing
            LimpaParametros(params)
            ' Same parameter scheme as GetAttributes; a non-null CodAtributo keeps only groups
            ' that contain that attribute.
            AdicionaParametros(params, "IDGrupo", SqlDbType.Int, ACNullableInt(Filter.Id))
            AdicionaParametros(params, "ModuleName", SqlDbType.VarChar, BUtils.ACStr(Filter.ModuleName))
            AdicionaParametros(params, "CodAtributo", SqlDbType.Int, ACNullableInt(Filter.CodAtributo))
            AdicionaParametros(params, "FromId", SqlDbType.Int, ACNullableInt(Filter.FromId))
            AdicionaParametros(params, "ToId", SqlDbType.Int, ACNullableInt(Filter.ToId))
            AdicionaParametros(params, "Description", SqlDbType.VarChar, GetTextForSQLLike(Filter.Description, True, True))

            Dim strSql As New StringBuilder
            strSql.Append("select ")
            strSql.Append("	* ")
            strSql.Append("from ")
            strSql.AppendFormat("	{0} T ", TableName_Groups)
            strSql.Append("where ")
            strSql.Append("	(IDGrupo=@IDGrupo or @IDGrupo is null) ")
            ' Here the module name is compared with TipoGrupo, and an empty value turns the test
            ' off.
            strSql.Append("	and (@ModuleName='' or TipoGrupo=@ModuleName) ")
            strSql.Append("	and (Descricao like @Description) ")
            strSql.Append("	and ")
            strSql.Append("	( ")
            ' Same inclusive range logic as for attributes: FromId 5 and ToId 8 keeps groups 5
            ' through 8.
            strSql.Append("		(@FromId is null and @ToId is null) ")
            strSql.Append("		or (IDGrupo>=@FromId and @ToId is null) ")
            strSql.Append("		or (IDGrupo<=@ToId and @FromId is null) ")
            strSql.Append("		or (IDGrupo between @FromId and @ToId) ")
            strSql.Append("	) ")
            strSql.Append("	and (@CodAtributo is null or exists (select 1 from AMS_AtributosGrupo where IDGrupo=T.IDGrupo and CodAtributo=@CodAtributo)) ")
            FillDataSet(ConnectionString, strSql.ToString(), params, ds, TableName_Groups)

            ' Empty filter and sort with CurrentRows returns every row just loaded, in table
            ' order.
            Dim ListaDadosDetalhes As DataRow() = ds.Tables(TableName_Groups).Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)
            ' No Distinct is applied, so a repeated IDGrupo would only repeat a value inside the
            ' IN list.
            Dim lista_Grupos As List(Of Integer) = (From row In ListaDadosDetalhes Select CType(row("IDGrupo"), Integer)).ToList
            If Not (lista_Grupos.Any) Then
                ' Placeholder that keeps the IN list valid when no group matched.
                lista_Grupos.Add(-1)
            End If

            strSql = New StringBuilder
            strSql.Append("SELECT ")
            strSql.Append("	* ")
            strSql.Append("FROM ")
            strSql.AppendFormat("	{0} ", TableName_Group_Attributes)
            strSql.Append("where ")
            ' Ids are converted to strings and joined, so groups 1 and 4 give "IDGrupo in (1, 4)".
            strSql.AppendFormat(" IDGrupo in ({0}) ", String.Join(", ", lista_Grupos.Select(Function(Id) CStr(Id))))
            ' The shared parameter array is passed again, although this query uses none of its
            ' parameters.
            FillDataSet(ConnectionString, strSql.ToString(), params, ds, TableName_Group_Attributes)

            ' One Group per row, with member attributes matched on IDGrupo and ordered by Ln.
            Return (From DetailRow As DataRow In ds.Tables(TableName_Groups)
                    Select New Extensibility.Group With {
                    ._IDGrupo = CType(DetailRow("IdGrupo"), Integer), .Descricao = BUtils.ACStr(DetailRow("Descricao")), .TipoGrupo = BUtils.ACStr(DetailRow("TipoGrupo")),
                    .ControlTS = BUtils.ACByteNullable(DetailRow("ControlTS")),
                    .Attributes = (From l In ds.Tables(TableName_Group_Attributes).Select($"IDGrupo={DetailRow("IDGrupo")}", "Ln")
                                   Select New Extensibility.Group.Attribute With {.CodAtributo = BUtils.ACInt(l("CodAtributo")), .Ln = BUtils.ACInt(l("Ln")), .Descricao = BUtils.ACStr(l("Descricao")),
                                   .Sequencia = BUtils.ACInt(l("Sequencia")), .ValorDefault = BUtils.ACStrNullable(l("ValorDefault")), .ValorDefaultRtf = BUtils.ACStrNullable(l("ValorDefaultRtf"))}).ToList
                    }
                    ).ToList()
        Catch ex As Exception
            Throw New BErrorException(ex)
        Finally
            ds.Dispose()
        End Try
    End Function

#End Region

#Region "Atributos dinâmicos"

    Public Shared Function GetAttributesValues(Transaction As SqlTransaction, ModuleName As String, Key As String) As List(Of AttributeValue)
        ' A single key is wrapped in a one-item list and delegated with the default values table
        ' DL_Extensibility_Fields and key column Key.
        Return GetAttributesValues(Transaction, ModuleName, "DL_Extensibility_Fields", "Key", {Key}.ToList())
    End Function

    Public Shared Function GetAttributesValues(Transaction As SqlTransaction, ModuleName As String, Keys As List(Of String)) As List(Of AttributeValue)
        ' Delegates a list of keys with the same default table and key column.
        Return GetAttributesValues(Transaction, ModuleName, "DL_Extensibility_Fields", "Key", Keys)
    End Function

    ''' <summary>
    ''' Opens its own connection and reads inside a transaction that is always rolled back. Errors
    ''' are logged and Nothing is returned.
    ''' </summary>
    Public Shared Function GetOnlyAttributesValues(ByVal conexao As String, ByVal ModuleName As String, ByVal Key As String) As List(Of AttributeValue)

        Dim ListaValores As List(Of AttributeValue) = Nothing

        ' PersistSecurityInfo keeps the password available on the connection that the delegated
        ' call receives through the transaction.
        Dim csb As New SqlConnectionStringBuilder(conexao) With {.PersistSecurityInfo = True}
        Dim Transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing
        Try
            connection = New SqlConnection(csb.ConnectionString)
            connection.Open()
            Transaction = connection.BeginTransaction
            ' The single key becomes a one-item list for the table-and-field overload.
            ListaValores = GetOnlyAttributesValues(Transaction, ModuleName, "DL_Extensibility_Fields", "Key", {Key}.ToList())
            Transaction.Rollback()

        Catch err As Exception
            BError.LogSystemError(err)
            ' Rollback runs only when BeginTransaction succeeded; an error from Open leaves
            ' Transaction as Nothing.
            If Transaction IsNot Nothing Then Transaction.Rollback()
        Finally
            connection.Close()
            Transaction = Nothing
        End Try
        ' Nothing after a logged error, otherwise the delegated result.
        Return (ListaValores)

    End Function

    Public Shared Function GetOnlyAttributesValues(Transaction As SqlTransaction, ModuleName As String, Key As String) As List(Of AttributeValue)
        ' Transaction variant for one key; errors propagate to the caller, who owns the
        ' transaction.
        Return GetOnlyAttributesValues(Transaction, ModuleName, "DL_Extensibility_Fields", "Key", {Key}.ToList())
    End Function

    ''' <summary>
    ''' Connection-string variant for several keys, with the same open, rollback and logging pattern
    ''' as the single-key version.
    ''' </summary>
    Public Shared Function GetOnlyAttributesValues(ByVal conexao As String, ByVal ModuleName As String, ByVal Keys As List(Of String)) As List(Of AttributeValue)

        Dim ListaValores As List(Of AttributeValue) = Nothing

        Dim csb As New SqlConnectionStringBuilder(conexao) With {.PersistSecurityInfo = True}
        Dim Transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing
        Try
            connection = New SqlConnection(csb.ConnectionString)
            connection.Open()
            Transaction = connection.BeginTransaction
            ' Passes the caller's key list through unchanged with the default table and key
            ' column.
            ListaValores = GetOnlyAttributesValues(Transaction, ModuleName, "DL_Extensibility_Fields", "Key", Keys)
            Transaction.Rollback()

        Catch err As Exception
            BError.LogSystemError(err)
            If Transaction IsNot Nothing Then Transaction.Rollback()
        Finally
            connection.Close()
            Transaction = Nothing
        End Try
        Return (ListaValores)

    End Function

    Public Shared Function GetOnlyAttributesValues(Transaction As SqlTransaction, ModuleName As String, Keys As List(Of String)) As List(Of AttributeValue)
        ' Transaction variant for several keys, using the default table and key column.
        Return GetOnlyAttributesValues(Transaction, ModuleName, "DL_Extensibility_Fields", "Key", Keys)
    End Function

    Public Shared Function GetAttributesValues(Transaction As SqlTransaction, ModuleName As String, TableName As String, KeyField As String, Key As String) As List(Of AttributeValue)
        ' Lets a caller choose the table and key column while passing one key, which is wrapped in
        ' a list.
        Return GetAttributesValues(Transaction, ModuleName, TableName, KeyField, {Key}.ToList())
    End Function

#End Region

End Class
