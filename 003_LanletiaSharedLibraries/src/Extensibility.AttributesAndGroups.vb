' Deletes extensibility attributes and saves or deletes attribute groups. Each public operation
' comes in two overloads. The connection-string overload opens a connection, starts a transaction,
' calls the transaction overload, and then commits or rolls back according to the returned BError.
' The transaction overloads check their preconditions first and report each failed check as a
' Warning. Only when every check passes do they load rows into a DataSet, change them, point each
' SqlDataAdapter at the open transaction and call Update. Callers receive all outcomes, exceptions
' included, through the returned BError rather than as thrown exceptions.
Imports System.Text
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.BError
Imports Microsoft.Data.SqlClient
Imports System.Linq
Partial Public Class Extensibility
    ''' <summary>
    ''' Returns True when any of the listed tables references codAtributo. UNION removes duplicate
    ''' values before the WHERE filter runs, so the count can only be 0 or 1. Because the query runs
    ''' on the caller's transaction, it also sees rows that transaction has changed but not yet
    ''' committed.
    ''' </summary>
    Private Shared Function AtributoUtilizado(transaction As SqlTransaction, codAtributo As Integer) As Boolean
        'Verificar se o atributo está a ser utilizado em alguma das tabelas relevantes.
        Dim parameters() As Object = Nothing
        DBHelper.LimpaParametros(parameters)
        DBHelper.AdicionaParametros(parameters, "@CodAtributo", SqlDbType.Int, codAtributo)
        Dim sql = New StringBuilder
        sql.AppendLine(" SELECT count(1) ")
        sql.AppendLine(" FROM ( ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisTiposCliente ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM ProjTiposProj_CamposAdicionais ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_TpPlanoCamposAdicionais ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisProcEnsaio ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisColheitas ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisEquipamento_Atrib ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM ConstTipoAcaoCamposAdicionais ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisPlano ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisBoletim ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM ConstTipoConstCamposAdicionais ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisAmostra ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisPlanoDet ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisMetAnalises ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisConfParametros ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_ListaTrabalho ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_ECLI_CamposAdicionaisEstudos ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_RelEnsaio ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_ECLI_CamposAdicionais_TpEstudos ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_RelColheita ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisTpAmostra ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM FormacaoTiposCamposAdicionais ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisListaTrab ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM VersAMS_CamposAdicionais_Ent ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM VersAMS_CamposAdicionais_Equip ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_ActPer ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_Art ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_ArtDim ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_Audit ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_BMExpOrdens ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_Ent ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_Equip ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_ProdCamposAdicionais ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_EquipManReg ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_Proj ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_ProjAtividadeTarefa ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_Veiculos ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisTpColheitaTpAmostra ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionais_Cliente ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	SELECT CodAtributo ")
        sql.AppendLine(" 	FROM AMS_CamposAdicionaisListas ")
        sql.AppendLine(" 	 ")
        sql.AppendLine(" 	UNION ")
        sql.AppendLine(" 	 ")
        ' The column is aliased to CodAtributo so that it matches the other branches of the UNION
        ' and the outer WHERE can refer to tabela.CodAtributo.
        sql.AppendLine(" 	SELECT AttributeId CodAtributo ")
        sql.AppendLine(" 	FROM DL_Extensibility_Fields ")
        sql.AppendLine(" 	) AS tabela ")
        sql.AppendLine(" WHERE tabela.CodAtributo = @CodAtributo ")
        ' count(1) always returns exactly one row, so the scalar holds a number even when no table
        ' uses the attribute.
        Dim count = BUtils.ACInt(DBHelper.ExecuteScalar(transaction, sql.ToString, parameters))
        If count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Wraps the transaction overload in its own connection and transaction. The work is committed
    ''' only when the result has neither errors nor warnings, so a delete refused because the
    ''' attribute is in use changes nothing.
    ''' </summary>
    Public Shared Function DeleteAttribute(ConnectionString As String, EmployeeId As Integer, UserId As Integer, Id As Integer) As BError

        Dim result = New BError()

        Dim builder = New SqlConnectionStringBuilder(ConnectionString)
        ' With PersistSecurityInfo on, SqlConnection keeps the password in ConnectionString after
        ' Open. The inner methods reuse Transaction.Connection.ConnectionString to reach the
        ' database again, so they need the full string.
        builder.PersistSecurityInfo = True

        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try

            connection = New SqlConnection(builder.ConnectionString)
            connection.Open()

            transaction = connection.BeginTransaction

            result.Merge(Extensibility.DeleteAttribute(transaction, EmployeeId, UserId, Id))

            ' Warnings count as failure here, so a refused delete is rolled back just as an error
            ' would be.
            If Not (result.HasErrors OrElse result.HasErrors(BError.enumErrorType.Warning)) Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception

            ' The transaction is rolled back only if it was started. The exception is stored in
            ' the result instead of being rethrown, so callers always receive a BError.
            If transaction IsNot Nothing Then transaction.Rollback()
            result.SetError(ex)

        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Refuses the delete with a Warning when the attribute is still referenced by any table or by
    ''' any group. Otherwise it marks the attribute's row and all of its module rows as deleted and
    ''' sends those deletes through the adapters inside Transaction.
    ''' </summary>
    Public Shared Function DeleteAttribute(Transaction As SqlTransaction, EmployeeId As Integer, UserId As Integer, Id As Integer) As BError

        Dim result = New BError()

        Dim parameters() As Object = Nothing
        DBHelper.LimpaParametros(parameters)
        ' @Id is reused by both FillDataSet queries below, so it is built only once.
        DBHelper.AdicionaParametros(parameters, "@Id", SqlDbType.Int, Id)

        ' The usage check runs on Transaction itself, so it takes into account changes already
        ' made earlier in the same transaction.
        If AtributoUtilizado(Transaction, Id) Then
            result.SetError(My.Resources.Messages.NotDeleteAtrib, BError.enumErrorType.Warning)
        End If

        If Not (result.HasErrors OrElse result.HasErrors(BError.enumErrorType.Warning)) Then

            ' The group check runs only if the usage check passed. The warning names every group
            ' that contains the attribute, joined with commas.
            Dim groups = Extensibility.GetGroups(Transaction.Connection.ConnectionString, New Extensibility.Group.Filter() With {.CodAtributo = Id})

            If groups.Any() Then
                result.SetError($"Não pode apagar o atributo porque já está a ser utilizado nos grupos: {String.Join(", ", groups.Select(Function(g) g.Descricao))}.", BError.enumErrorType.Warning)
            End If

            If Not (result.HasErrors OrElse result.HasErrors(BError.enumErrorType.Warning)) Then

                Dim ds = New DataSet()
                Dim da As Dictionary(Of String, SqlDataAdapter) = New Dictionary(Of String, SqlDataAdapter)

                ' Adapters are registered for both tables before the fills, so the DataSet has the
                ' tables that the later deletes and Update calls rely on.
                DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, da, ds, TableName_Module)
                DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, da, ds, TableName)

                DBHelper.FillDataSet(Transaction.Connection.ConnectionString, $"select * from {TableName_Module} where CodAtributo=@Id", parameters, ds, TableName_Module)
                DBHelper.FillDataSet(Transaction.Connection.ConnectionString, $"select * from {TableName} where CodAtributo=@Id", parameters, ds, TableName)

                ' Rows.Count is converted to Boolean: any non-zero count is True, so the first row
                ' is deleted only if the attribute exists. If no row was found, only the module
                ' rows (if any) are deleted.
                If ds.Tables(TableName).Rows.Count Then
                    ds.Tables(TableName).Rows(0).Delete()
                End If

                ' Select() copies the rows into an array first, so marking them deleted does not
                ' disturb the loop.
                ds.Tables(TableName_Module).Select().ToList().ForEach(Sub(r) r.Delete())

                ' SqlClient rejects a command on a connection with a pending transaction unless the
                ' command carries that transaction. This points each adapter's commands at it.
                da.Keys.ToList.ForEach(AddressOf New AdapterTransactionBinder(Nothing) With {.Adapters = da, .Holder = New TransactionHolder(Nothing) With {.Transaction = Transaction}}.SetAdapterTransaction)

                ' GetChanges returns Nothing when no row was marked, which happens when the Id was
                ' not found. In that case Update is skipped. Otherwise every adapter receives the
                ' same change set.
                Dim changes = ds.GetChanges()
                If changes IsNot Nothing Then
                    For Each key In da.Keys
                        da(key).Update(changes)
                    Next
                End If

                ' The result reports success and the deleted Id even when no row existed for that
                ' Id.
                result.SetID(CStr(Id))
                result.SetSuccess(BError.enumOperSuccess.DeletedRecord, Id)

            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' Same wrapper pattern as DeleteAttribute: one connection and one transaction for the whole
    ''' save, committed only when the result has neither errors nor warnings.
    ''' </summary>
    Public Shared Function SetGroup(ConnectionString As String, EmployeeId As Integer, UserId As Integer, Group As Extensibility.Group) As BError

        Dim result = New BError()

        Dim builder = New SqlConnectionStringBuilder(ConnectionString)
        builder.PersistSecurityInfo = True

        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try

            connection = New SqlConnection(builder.ConnectionString)
            connection.Open()

            transaction = connection.BeginTransaction()

            result.Merge(Extensibility.SetGroup(transaction, EmployeeId, UserId, Group))

            If Not (result.HasErrors OrElse result.HasErrors(BError.enumErrorType.Warning)) Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception

            If transaction IsNot Nothing Then transaction.Rollback()
            result.SetError(ex)

        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Creates or edits a group (it is new when Id is 0 or no stored row matches) and synchronises
    ''' its attribute lines. All validation runs first and only adds warnings, so the caller sees
    ''' every problem at once. No table is touched unless all checks pass.
    ''' </summary>
    Public Shared Function SetGroup(Transaction As SqlTransaction, EmployeeId As Integer, UserId As Integer, Group As Extensibility.Group) As BError

        Dim result = New BError

        If String.IsNullOrEmpty(Group.Descricao) Then
            result.SetError("O nome é obrigatório.", BError.enumErrorType.Warning)
        End If

        If String.IsNullOrEmpty(Group.TipoGrupo) Then
            result.SetError("O módulo é obrigatório.", BError.enumErrorType.Warning)
        End If

        ' Detects repeated attribute codes. For example, codes 3, 5, 3 give 2 distinct values
        ' against 3 entries, which produces the warning.
        If Group.Attributes.Select(Function(m) m.CodAtributo).Distinct().Count() <> Group.Attributes.Count Then
            result.SetError("Existem atributos duplicados para o grupo.", BError.enumErrorType.Warning)
        End If

        ' Only attributes registered for the group's TipoGrupo may belong to the group. Any other
        ' code is reported by name.
        Dim moduleAttributes = Extensibility.GetAttributes(Transaction.Connection.ConnectionString, New Extensibility.Attribute.Filter() With {.ModuleName = Group.TipoGrupo})

        If Group.Attributes.Any(Function(f) Not moduleAttributes.Any(Function(m) m.Id = f.CodAtributo)) Then
            Dim attributes = Extensibility.GetAttributes(Transaction.Connection.ConnectionString, New Extensibility.Attribute.Filter())
            ' The full attribute list is fetched only to turn codes into descriptions for the
            ' message. A code with no matching attribute falls back to the number itself, because
            ' the ?. operator gives Nothing and If then uses CStr.
            result.SetError($"Os atributos {String.Join(", ", Group.Attributes.Where(Function(f) Not moduleAttributes.Any(Function(m) m.Id = f.CodAtributo)).Select(Function(m) If(attributes.FirstOrDefault(Function(a) a.Id = m.CodAtributo)?.Descricao, CStr(m.CodAtributo))))} não pertencem ao tipo seleccionado.", BError.enumErrorType.Warning)
        End If

        If Not (result.HasErrors OrElse result.HasErrors(BError.enumErrorType.Warning)) Then

            Dim ds = New DataSet()
            Dim da As Dictionary(Of String, SqlDataAdapter) = New Dictionary(Of String, SqlDataAdapter)

            DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, da, ds, TableName_Groups)
            DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, da, ds, TableName_Group_Attributes)

            ' ControlTS is allowed to be null in the DataSet, so that new group and line rows can
            ' be added without giving it a value.
            ds.Tables(TableName_Groups).Columns("ControlTS").AllowDBNull = True
            ds.Tables(TableName_Group_Attributes).Columns("ControlTS").AllowDBNull = True

            Dim addGroup = Group.Id = 0

            Dim parameters() As Object = Nothing
            DBHelper.LimpaParametros(parameters)
            DBHelper.AdicionaParametros(parameters, "@Id", SqlDbType.Int, Group.Id)
            DBHelper.FillDataSet(Transaction.Connection.ConnectionString, $"select * from {TableName_Groups} where IDGrupo=@Id", parameters, ds, TableName_Groups)
            DBHelper.FillDataSet(Transaction.Connection.ConnectionString, $"select * from {TableName_Group_Attributes} where IDGrupo=@Id", parameters, ds, TableName_Group_Attributes)

            ' Or is evaluated after =, so this reads addGroup Or (Rows.Count = 0). A non-zero Id
            ' with no stored row is therefore also saved as a new group.
            addGroup = addGroup Or ds.Tables(0).Rows.Count = 0

            Dim row As DataRow = Nothing
            If addGroup Then

                row = ds.Tables(TableName_Groups).NewRow()
                ' The next IDGrupo is max+1, or 1 when the table is empty (isnull gives 0+1). For
                ' example, a max of 7 gives 8. The updlock and holdlock hints keep the range
                ' locked until the transaction ends, so a concurrent save waits instead of reading
                ' the same max.
                Group._IDGrupo = DBHelper.ExecuteScalar(Transaction, $"select isnull(max(IDGrupo), 0)+1 from {TableName_Groups} with (updlock, holdlock)")

            Else
                row = ds.Tables(TableName_Groups).Rows(0)
            End If

            row("IDGrupo") = Group.IDGrupo
            ' The description is cut to its first 100 characters before it is stored.
            row("Descricao") = BUtils.ACStr(Left(Group.Descricao, 100))
            row("TipoGrupo") = Group.TipoGrupo

            If addGroup Then
                ds.Tables(TableName_Groups).Rows.Add(row)
            Else
                ' Assigning ItemArray writes every column, ControlTS included. That column is
                ' read-only, so the flag is lifted for the copy and then restored.
                ds.Tables(TableName_Groups).Columns("ControlTS").ReadOnly = False
                ds.Tables(TableName_Groups).Rows(0).ItemArray = row.ItemArray
                ds.Tables(TableName_Groups).Columns("ControlTS").ReadOnly = True
            End If

            Dim ln = 0
            If ds.Tables(TableName_Group_Attributes).Rows.Count > 0 Then
                ln = CInt(ds.Tables(TableName_Group_Attributes).Compute("max(Ln)", String.Empty))
            End If

            ' Lines of attributes no longer in the group are deleted; the others are written over
            ' (description, order and default value) or added with the next Ln (Extensibility.SaveStates.vb).
            Dim linhas As New GroupAttributeLines(Nothing) With {.GroupDataSet = ds, .LastLn = ln, .Adapters = da, .Scope = New GroupScope(Nothing) With {.TargetGroup = Group, .Transaction = Transaction}}
            ' Existing lines are handled before the group's attributes are written, so removed
            ' attributes are marked deleted before anything is added.
            ds.Tables(TableName_Group_Attributes).Select().ToList().ForEach(AddressOf linhas.Scope.DeleteRowIfRemovedFromGroup)
            Group.Attributes.ForEach(AddressOf linhas.WriteGroupLine)

            ' Same reason as in DeleteAttribute: the adapters' commands must carry the open
            ' transaction.
            da.Keys.ToList.ForEach(AddressOf linhas.SetAdapterTransaction)

            ' Unlike DeleteAttribute, there is no Nothing check before Update. Every adapter is
            ' given the full change set.
            Dim changes = ds.GetChanges()
            For Each key In da.Keys
                da(key).Update(changes)
            Next

            ' The ID and success state are taken from Group.Id, after IDGrupo may have been
            ' assigned above for a new group.
            result.SetID(CStr(Group.Id))

            If addGroup Then
                result.SetSuccess(BError.enumOperSuccess.CreatedRecord, Group.Id)
            Else
                result.SetSuccess(BError.enumOperSuccess.EditedRecord, Group.Id)
            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' Same wrapper pattern as the other operations, but only HasErrors decides the outcome here. A
    ''' result that carries only warnings is still committed.
    ''' </summary>
    Public Shared Function DeleteGroup(ConnectionString As String, EmployeeId As Integer, UserId As Integer, Id As Integer) As BError

        Dim result = New BError()

        Dim builder = New SqlConnectionStringBuilder(ConnectionString)
        builder.PersistSecurityInfo = True

        Dim transaction As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing

        Try

            connection = New SqlConnection(builder.ConnectionString)
            connection.Open()

            transaction = connection.BeginTransaction

            result.Merge(Extensibility.DeleteGroup(transaction, EmployeeId, UserId, Id))

            If Not result.HasErrors Then
                transaction.Commit()
            Else
                transaction.Rollback()
            End If

        Catch ex As Exception

            If transaction IsNot Nothing Then transaction.Rollback()
            result.SetError(ex)

        Finally
            connection.Close()
            transaction = Nothing
        End Try

        Return result

    End Function

End Class
