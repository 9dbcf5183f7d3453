' Saves and deletes extensibility attributes, their module lines, their stored values and value
' history in SQL Server. Each public overload that takes a connection string opens its own
' connection and transaction and calls the matching overload that takes a transaction. It commits
' when the returned BError has no errors, and rolls back otherwise or on an exception.
' SetAttribute checks the attribute, loads its header row and module rows into a DataSet, edits
' them in memory and writes them back with batch updates. VerificaSQL, with GetParametrosSql
' building its parameter list, confirms that the value and display columns exist in the
' attribute's query.
Imports Lanletia.GalveTor.[Shared].Libraries
Imports Microsoft.Data.SqlClient

Partial Public Class Extensibility

#Region "Historic Module"

    ''' <summary>
    ''' Adds one history row (date, user, module, key, attribute, value) per value given, in the caller's
    ''' transaction; nothing is committed here.
    ''' </summary>
    Public Shared Function SetAttributesValuesHistory(Transaction As SqlTransaction, UserId As Integer, [Module] As String, Key As String, AttributesHistory As List(Of AttributeValue)) As BError
        ' Nothing in this method sets the result, so a failure reaches the caller only as an
        ' exception from the adapter calls.
        Dim result As New BError
        ' Rows of the history (Extensibility.SaveStates.vb); every row saved in one call gets the same time.
        Dim history As New AttributeHistoryRows(Nothing) With {.HistoryDataSet = New DataSet, .HistoryTableName = TableNameHistory, .SavedAt = DateTime.Now, .UserId = UserId, .ModuleName = [Module], .KeyValue = Key,
            .Adapters = New Dictionary(Of String, SqlDataAdapter), .Transaction = Transaction}
        ' The adapter and table for TableNameHistory must be in history's dictionary and DataSet
        ' before AddHistoryRow is called for the values.
        DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, history.Adapters, history.HistoryDataSet, TableNameHistory)

        ' Each value in AttributesHistory goes to AddHistoryRow in list order.
        AttributesHistory.ForEach(AddressOf history.AddHistoryRow)

        ' Every adapter in the dictionary is flushed through the caller's transaction, so the
        ' history rows commit or roll back with the caller's other work.
        history.Adapters.Keys.ToList.ForEach(Sub(v)
                                           DBHelper.BatchUpdate(Transaction, history.Adapters(v), history.HistoryDataSet)
                                       End Sub)

        Return result
    End Function

#End Region


    ''' <summary>
    ''' Deletes rows from any table by one key column, in a transaction it opens and closes itself,
    ''' with the module left empty.
    ''' </summary>
    Public Shared Function DeleteAttributesValues(ConnectionString As String, TableName As String, KeyField As String, Key As String) As BError
        Dim result As New BError

        Dim builder As New SqlConnectionStringBuilder(ConnectionString)
        ' With PersistSecurityInfo on, the password stays in the connection string after Open, so
        ' code that reads Transaction.Connection.ConnectionString can still open its own
        ' connections.
        builder.PersistSecurityInfo = True
        Dim transaction As SqlTransaction = Nothing
        Dim sqlconn As SqlConnection = Nothing

        Try

            sqlconn = New SqlConnection(builder.ConnectionString)
            sqlconn.Open()

            transaction = sqlconn.BeginTransaction

            ' The module passed is empty, so for DL_Extensibility_Fields only rows whose Module is
            ' empty match.
            result.Merge(DeleteAttributesValues(transaction, String.Empty, TableName, KeyField, Key))
            If Not result.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception
            ' The transaction is Nothing when Open or BeginTransaction failed, so only a started
            ' transaction is rolled back.
            If transaction IsNot Nothing Then transaction.Rollback()
            result.SetError(ex)
        Finally
            ' Runs on success and on failure, so the connection opened here is closed on every
            ' path.
            If sqlconn IsNot Nothing Then sqlconn.Close()
            transaction = Nothing
        End Try

        Return result
    End Function

    Public Shared Function DeleteAttributesValues(Transaction As SqlTransaction, [Module] As String, Key As String) As BError
        ' KeyField is passed blank because the five-argument overload replaces it with "Key" for
        ' this table.
        Return DeleteAttributesValues(Transaction, [Module], "DL_Extensibility_Fields", "", Key)
    End Function

    Public Shared Function DeleteAttributesValues(Transaction As SqlTransaction, TableName As String, KeyField As String, Key As String) As BError
        Return DeleteAttributesValues(Transaction, String.Empty, TableName, KeyField, Key)
    End Function

    ''' <summary>
    ''' Builds and runs a parameterized delete inside the caller's transaction, without committing.
    ''' </summary>
    Public Shared Function DeleteAttributesValues(Transaction As SqlTransaction, [Module] As String, TableName As String, KeyField As String, Key As String) As BError
        Dim result As New BError
        If result.HasErrors Then Return result

        Try
            Dim DADataKey As Object() = Nothing
            ' For DL_Extensibility_Fields the key column is always "Key", whatever the caller
            ' passed, and the delete is also filtered by module.
            If TableName = "DL_Extensibility_Fields" Then
                KeyField = "Key"
            End If
            DBHelper.LimpaParametros(DADataKey)
            DBHelper.AdicionaParametros(DADataKey, KeyField, SqlDbType.VarChar, Key)
            ' The Module parameter is added for every table, even when the statement does not use
            ' it.
            DBHelper.AdicionaParametros(DADataKey, "Module", SqlDbType.VarChar, [Module])

            ' Example: table "DL_Extensibility_Fields" with module "M1" gives "delete from
            ' DL_Extensibility_Fields where [Key]=@Key and [Module]=@Module"; table "T" with key
            ' field "Id" gives "delete from T where [Id]=@Id".
            Dim sSQL As String = $"delete from {TableName} where [{KeyField}]=@{KeyField}"
            If TableName = "DL_Extensibility_Fields" Then
                sSQL += " and [Module]=@Module"
            End If

            DBHelper.ExecuteUpdate(Transaction, sSQL, DADataKey)

            ' DeletedRecord is reported even when no row matched.
            result.SetSuccess(BError.enumOperSuccess.DeletedRecord)

        Catch ex As Exception
            ' The exception is rethrown, so the connection-string overloads catch it and roll
            ' back.
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Deletes a key's values for one module from DL_Extensibility_Fields, in its own transaction.
    ''' </summary>
    Public Shared Function DeleteAttributesValues(ConnectionString As String, [Module] As String, Key As String) As BError
        Dim result As New BError

        Dim builder As New SqlConnectionStringBuilder(ConnectionString)
        builder.PersistSecurityInfo = True
        Dim transaction As SqlTransaction = Nothing
        Dim sqlconn As SqlConnection = Nothing

        Try

            sqlconn = New SqlConnection(builder.ConnectionString)
            sqlconn.Open()

            transaction = sqlconn.BeginTransaction

            result.Merge(DeleteAttributesValues(transaction, [Module], Key))
            If Not result.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception
            If transaction IsNot Nothing Then transaction.Rollback()
            result.SetError(ex)
        Finally
            If sqlconn IsNot Nothing Then sqlconn.Close()
            transaction = Nothing
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Saves one attribute in its own transaction, with no audit detail.
    ''' </summary>
    Public Shared Function SetAttribute(ConnectionString As String, EmployeeId As Integer, UserId As Integer, Attribute As Attribute) As BError
        Dim result As New BError
        Dim builder As New Microsoft.Data.SqlClient.SqlConnectionStringBuilder(ConnectionString)
        builder.PersistSecurityInfo = True
        Dim transaction As SqlTransaction = Nothing
        Dim sqlconn As SqlConnection = Nothing

        Try

            sqlconn = New SqlConnection(builder.ConnectionString)
            sqlconn.Open()

            transaction = sqlconn.BeginTransaction

            result.Merge(SetAttribute(transaction, EmployeeId, UserId, Attribute))
            If Not result.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception
            If transaction IsNot Nothing Then transaction.Rollback()
            result.SetError(ex)
        Finally
            If sqlconn IsNot Nothing Then sqlconn.Close()
            transaction = Nothing
        End Try

        Return result
    End Function

    Public Shared Function SetAttribute(Transaction As SqlTransaction, EmployeeId As Integer, UserId As Integer, Attribute As Attribute) As BError
        ' With no audit detail, no audit log service is created for this save.
        Return SetAttribute(Transaction, EmployeeId, UserId, Attribute, Nothing)
    End Function
    ''' <summary>
    ''' Every check adds its error and the checks go on, so the caller gets all failures at once.
    ''' Nothing is written unless all checks pass, and the caller's transaction is neither committed
    ''' nor rolled back here.
    ''' </summary>
    Public Shared Function SetAttribute(Transaction As SqlTransaction, EmployeeId As Integer, UserId As Integer, Attribute As Attribute, auditoriaDetalhe As AuditoriaDetalhe) As BError

        Dim result As New BError
        If String.IsNullOrEmpty(Attribute.Descricao) Then
            result.SetError("Tem de definir o Atributo.")
        End If
        If String.IsNullOrEmpty(Attribute.TipoAtributo) Then
            result.SetError("O tipo de atributo é obrigatório.")
        End If

        If Not Attribute.Modules.Any() Then
            result.SetError("Tem de definir os módulos onde o atributo pode ser utilizado.")
        End If

        ' Example: modules with CodModulo 3, 3 and 5 give a count of 3 but 2 distinct codes, so
        ' the duplicate error is set.
        If Not Attribute.Modules.Count = Attribute.Modules.Select(Function(m) m.CodModulo).Distinct.Count Then
            result.SetError("Existem módulos duplicados para o campo adicional.")
        End If

        If Attribute.Type = Attribute.enumType.Survey Then
            ' A SurveyID of 0 counts the same as no survey.
            If Not Attribute.SurveyID.HasValue OrElse Attribute.SurveyID.Value = 0 Then
                result.SetError("O inquérito é obrigatório para atributos do tipo definido.")
            End If
        End If

        If Attribute.TipoAtributo = "S" Then
            If String.IsNullOrEmpty(Attribute.SQLDisplayMember) Then
                result.SetError("A coluna Descrição é obrigatória.")
            End If
            If String.IsNullOrEmpty(Attribute.SQLValueMember) Then
                result.SetError("A coluna Valor é obrigatória.")
            End If
            ' VerificaSQL returns False when either column name is empty, so an empty column also
            ' adds this error next to the specific one above.
            If Not VerificaSQL(Transaction.Connection.ConnectionString, Attribute.SQL, Attribute.SQLValueMember, Attribute.SQLDisplayMember) Then
                result.SetError("A(s) coluna(s) Valor e/ou Descrição não existem no resultado do campo SQL.")
            End If
        End If


        ' Module lines of the attribute (Extensibility.SaveStates.vb).
        Dim modulos As New AttributeModules(Nothing) With {.ModuleTypes = GetModuleTypes(Transaction.Connection.ConnectionString), .TargetAttribute = Attribute, .Transaction = Transaction}

        ' Each selected module is checked by IsUnknownModule, with the module types read from the
        ' database.
        If Attribute.Modules.Any(AddressOf modulos.IsUnknownModule) Then
            result.SetError("Existem módulos selecionados que não são válidos.")
        End If

        ' For type "M" a missing group returns at once, because the group checks below need a
        ' group ID to look up.
        If Attribute.TipoAtributo = "M" Then
            If Attribute.GrupoAtributosId Is Nothing Then
                result.SetError("Tem de definir um Grupo de Atributos.")
                Return result
            End If

            Dim attributes As List(Of Attribute) = GetAttributes(Transaction, New Extensibility.Attribute.Filter With {.GroupIDs = New List(Of Integer) From {Attribute.GrupoAtributosId}})
            If Not attributes.Any() Then
                result.SetError("O grupo de atributos não tem atributos.")
            End If

            ' All is true on an empty list, but the Any check above already reports an empty
            ' group.
            If Not attributes.Select(Function(a) a.TipoAtributo).All(Function(tipo) {"D", "H", "S", "C", "B", "N", "T"}.Contains(tipo)) Then
                result.SetError("O grupo de atributos só pode ter atributos do tipo Data, Hora, Lista, Booleano, Número ou Texto.")
            End If

        End If

        If Not result.HasErrors Then
            ' The flag is true only when the configured value is exactly "S", and it picks which
            ' ID range a new attribute gets.
            Dim SincronizaComIDsBase = Configurations.GetValorChave(Transaction, "CentralConfiguracoes", "SincronizaComIDsBase").Equals("S")

            Dim DADic As Dictionary(Of String, SqlDataAdapter)
            Dim dsDataSet As New DataSet()

            DADic = New Dictionary(Of String, SqlDataAdapter)
            DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, DADic, dsDataSet, TableName)
            DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, DADic, dsDataSet, TableName_Module)
            ' ControlTS is made nullable in both tables, so rows built here are accepted without a
            ' value for it.
            dsDataSet.Tables(TableName).Columns("ControlTS").AllowDBNull = True
            dsDataSet.Tables(TableName_Module).Columns("ControlTS").AllowDBNull = True
            ' carrega o registo

            Dim novoRegisto = Attribute.Id = 0
            Dim DADataKey As Object() = Nothing
            DBHelper.LimpaParametros(DADataKey)
            DBHelper.AdicionaParametros(DADataKey, "@Id", SqlDbType.Int, Attribute.Id)
            ' Both reads use the same @Id parameter and run through the connection string, not
            ' through the transaction.
            DBHelper.FillDataSet(Transaction.Connection.ConnectionString, $"select * from {TableName} where CodAtributo=@Id", DADataKey, dsDataSet, TableName)
            DBHelper.FillDataSet(Transaction.Connection.ConnectionString, $"select * from {TableName_Module} where CodAtributo=@Id", DADataKey, dsDataSet, TableName_Module)
            ' A record is new when its Id is 0 or when no header row exists for it. Example: Id 7
            ' with no stored row is created as new. Tables(0) is taken as the attribute table.
            novoRegisto = novoRegisto OrElse dsDataSet.Tables(0).Rows.Count = 0

            Dim auditServico As AuditLogServico = Nothing

            If auditoriaDetalhe IsNot Nothing Then
                ' The pre-audit runs before any change. The post-audit runs after the batch
                ' update, near the end of the method.
                auditServico = GetNovoAuditLogServico(Transaction, UserId, New List(Of Integer) From {Attribute.CodAtributo})
                auditServico.SetPreAuditoria(IIf(novoRegisto, AuditLog.Audit.enumOperation.[New], AuditLog.Audit.enumOperation.Change))
            End If

            Dim dtAgora = BUtils.GetDataHoraAtual(Transaction)
            Dim editRow As DataRow = Nothing
            If novoRegisto Then
                editRow = dsDataSet.Tables(TableName).NewRow
                If Attribute.CodAtributo = 0 Then
                    If SincronizaComIDsBase Then
                        ' Only a CodAtributo of 0 gets a new code. With sync on, codes come from
                        ' 10000000 up, so an empty range gives 10000001; without sync they stay
                        ' below 10000000 and start at 1. The updlock and holdlock hints hold the
                        ' range until the transaction ends, so two concurrent saves cannot take
                        ' the same code.
                        Attribute._CodAtributo = CInt(DBHelper.ExecuteScalar(Transaction, $"select isnull(max(CodAtributo), 10000000)+1 from {TableName} with (updlock, holdlock) WHERE CodAtributo >= 10000000"))
                    Else
                        Attribute._CodAtributo = CInt(DBHelper.ExecuteScalar(Transaction, $"select isnull(max(CodAtributo), 0)+1 from {TableName} with (updlock, holdlock) WHERE CodAtributo < 10000000"))
                    End If
                End If
                editRow("UtCriacao") = UserId
                editRow("DataCriacao") = dtAgora
            Else
                ' For an existing record, editRow is the loaded row itself, so every assignment
                ' below changes it in place.
                editRow = dsDataSet.Tables(TableName).Rows(0)
            End If

            editRow("UtAlt") = UserId
            editRow("DataAlt") = dtAgora

            editRow("CodAtributo") = Attribute.CodAtributo
            ' Descricao and DescricaoExterna are cut to 100 characters and FormatoResultado to
            ' 250.
            editRow("Descricao") = BUtils.ACStr(Left(Attribute.Descricao, 100))
            editRow("DescricaoExterna") = BUtils.ACStr(Left(Attribute.DescricaoExterna, 100))
            editRow("TipoAtributo") = Attribute.TipoAtributo
            editRow("SQL") = BUtils.ACStr(Attribute.SQL)
            editRow("IDConnstr") = ACNullableInt(Attribute.IDConnstr)
            editRow("FormatoResultado") = Left(Attribute.FormatoResultado, 250)
            editRow("Obrigatorio") = Attribute.Obrigatorio
            editRow("IDFormulaCalculo") = ACNullableInt(Attribute.IDFormulaCalculo)
            editRow("SurveyID") = ACNullableInt(Attribute.SurveyID)
            editRow("ListagemId") = ACNullableInt(Attribute.ListagemId)
            editRow("DocID") = ACNullableInt(Attribute.DocID)
            editRow("ValorDefeito") = BUtils.ACStr(Attribute.ValorDefeito)
            editRow("SQLValida") = BUtils.ACStr(Attribute.SQLValida)
            ' These columns are named exactly like the Attribute properties, so renaming a
            ' property also renames the target column.
            editRow(NameOf(Attribute.TemplateFicheiro)) = BUtils.ACStr(Attribute.TemplateFicheiro)
            editRow(NameOf(Attribute.IsReadOnly)) = BUtils.ACBool(Attribute.IsReadOnly)
            editRow(NameOf(Attribute.SQLLimitaLista)) = BUtils.ACStrNullable(Attribute.SQLLimitaLista)
            editRow(NameOf(Attribute.SQLValueMember)) = BUtils.ACStrNullable(Attribute.SQLValueMember)
            editRow(NameOf(Attribute.SQLDisplayMember)) = BUtils.ACStrNullable(Attribute.SQLDisplayMember)
            editRow(NameOf(Attribute.GrupoAtributosId)) = ACNullableInt(Attribute.GrupoAtributosId)
            editRow(NameOf(Attribute.NumeroMaximoLinhasTabela)) = ACNullableInt(Attribute.NumeroMaximoLinhasTabela)

            If novoRegisto Then
                dsDataSet.Tables(TableName).Rows.Add(editRow)
            Else
                ' ControlTS is unlocked only for this copy, so setting ItemArray does not fail on
                ' the read-only column, and is locked again afterwards.
                dsDataSet.Tables(TableName).Columns("ControlTS").ReadOnly = False
                dsDataSet.Tables(TableName).Rows(0).ItemArray = editRow.ItemArray
                dsDataSet.Tables(TableName).Columns("ControlTS").ReadOnly = True
            End If

            ' maxln is read before any module row is deleted. New module lines are numbered after
            ' the highest Ln loaded, and it stays 0 when there are none.
            Dim maxln As Integer = 0
            If dsDataSet.Tables(TableName_Module).Rows.Count > 0 Then
                maxln = dsDataSet.Tables(TableName_Module).Compute("max(Ln)", String.Empty)
            End If

            ' Select with no filter returns all rows. Each loaded module row goes to
            ' DeleteRowIfModuleRemoved before the current modules are written.
            dsDataSet.Tables(TableName_Module).Select.ToList.ForEach(AddressOf modulos.DeleteRowIfModuleRemoved)

            ' A module is matched by CodModulo: a matched row takes its Fixo and Ordem, and a
            ' module with no match is added as a new line.
            Attribute.Modules.ForEach(AddressOf New AttributeModuleLines(Nothing) With {.AttributeDataSet = dsDataSet, .LastLn = maxln, .Adapters = DADic, .Modules = modulos}.WriteModuleLine)

            ' Both adapters, for the header table and the module table, are flushed through the
            ' same transaction, one after the other in dictionary key order.
            DADic.Keys.ToList.ForEach(Sub(v)
                                          DBHelper.BatchUpdate(Transaction, DADic(v), dsDataSet)
                                      End Sub)

            ' For a new record Attribute.Id is reported as the created record's ID.
            result.SetID(Attribute.Id)
            If novoRegisto Then
                result.SetSuccess(BError.enumOperSuccess.CreatedRecord, Attribute.Id)
            Else
                result.SetSuccess(BError.enumOperSuccess.EditedRecord, Attribute.Id)
            End If

            If auditServico IsNot Nothing Then
                auditServico.SetPosAuditoria(auditoriaDetalhe)
            End If

        End If

        Return result
    End Function

    Public Shared Function VerificaSQL(conexao As String, sql As String, sqlValor As String, sqlDescricao As String) As Boolean
        Return VerificaSQL(conexao, sql, sqlValor, sqlDescricao, Nothing)
    End Function
    ''' <summary>
    ''' Returns True when both column names appear in the query's first result set. Either name
    ''' being empty gives False straight away.
    ''' </summary>
    Public Shared Function VerificaSQL(conexao As String, sql As String, sqlValor As String, sqlDescricao As String, tabelaDataSource As DataTable) As Boolean

        If String.IsNullOrEmpty(sqlValor) OrElse String.IsNullOrEmpty(sqlDescricao) Then
            Return False
        End If

        ' A DataTable that already holds both columns answers the check without calling the
        ' database.
        If tabelaDataSource IsNot Nothing AndAlso tabelaDataSource.Columns.Contains(sqlValor) AndAlso tabelaDataSource.Columns.Contains(sqlDescricao) Then
            Return True
        End If

        Dim DADataKey As Object() = Nothing
        DBHelper.LimpaParametros(DADataKey)
        DBHelper.AdicionaParametros(DADataKey, "@SQL", SqlDbType.NVarChar, sql)
        ' The declaration list is null when the query uses no undeclared parameters.
        DBHelper.AdicionaParametros(DADataKey, "@Params", SqlDbType.NVarChar, ACNullableStr(GetParametrosSql(sql)))
        ' The value column is bound to @SQLDisplayMember and the display column to
        ' @SQLValueMember. The WHERE clause accepts either name, so the count is the same.
        DBHelper.AdicionaParametros(DADataKey, "@SQLDisplayMember", SqlDbType.NVarChar, sqlValor)
        DBHelper.AdicionaParametros(DADataKey, "@SQLValueMember", SqlDbType.NVarChar, sqlDescricao)


        Dim sb = New Text.StringBuilder()
        sb.AppendLine("Select ")
        sb.AppendLine("count(1) ")
        sb.AppendLine(" FROM ")
        ' This SQL Server function describes the columns of the query's first result set without
        ' running the query.
        sb.AppendLine(" sys.dm_exec_describe_first_result_set(@SQL, @Params, 0) ")
        sb.AppendLine("WHERE ")
        sb.AppendLine(" [name] = @SQLDisplayMember ")
        sb.AppendLine(" Or [name] = @SQLValueMember ")

        ' The count runs on its own connection, outside any transaction.
        Dim tot = BUtils.ACInt(DBHelper.ExecuteScalar(conexao, sb.ToString, DADataKey))

        ' Two matches means both columns exist. One match is enough when both names are the same,
        ' for example "Id" used as both value and display.
        If tot = 2 Then
            Return True
        ElseIf tot = 1 AndAlso sqlValor.Equals(sqlDescricao) Then
            Return True
        End If

        Return False

    End Function

    Private Shared Function GetParametrosSql(query As String) As String
        Dim vars As New List(Of Key)
        ' The pattern takes @ followed by word characters, dots or $, and gives up after 100 ms.
        For Each Match As System.Text.RegularExpressions.Match In (New System.Text.RegularExpressions.Regex("@([\w.$]+)", System.Text.RegularExpressions.RegexOptions.None, TimeSpan.FromMilliseconds(100))).Matches(query)
            If DBHelper.VerificaVariavelDeclarada(query, Match.Value) Then Continue For

            Dim varName = Match.Value.Substring(1)
            ' Names are compared without regard to case, so the first spelling found is kept.
            If Not vars.Where(Function(v) v.Name.ToUpper.Equals(varName.ToUpper)).Any() Then
                ' Match.Value is a String, so every entry gets the String type and an empty value.
                vars.Add(New Key() With {.Name = varName, .Value = String.Empty, .Type = Match.Value.GetType()})
            End If
        Next

        Dim s As New Text.StringBuilder
        If vars IsNot Nothing AndAlso vars.Any Then
            vars.ForEach(Sub(v)
                             If s.Length > 0 Then
                                 s.Append(", ")
                             End If
                             Call New ParameterDeclarations(Nothing) With {.Builder = s}.AppendDeclaration(v)
                         End Sub)
        Else
            ' Nothing, rather than an empty string, signals a query with no parameters to declare.
            Return Nothing
        End If

        Return s.ToString

    End Function


End Class
