' Reads and writes extensible attribute values kept per record key, either in
' DL_Extensibility_Fields (columns AttributeId and Value, limited by Module) or in a table the
' caller names (columns CodAtributo and Valor). Reading builds a SELECT over the values table and
' fills a DataSet. It then loads the attribute definitions with GetAttributes for the ids found,
' and turns each row into an AttributeValue according to the definition's type. Connection-string
' overloads open a connection, call the transaction overload inside a new transaction, then commit
' or roll back, so callers holding a transaction can share it instead. Saving validates every
' value before touching the tables, deletes stored values that were not sent, writes the sent ones
' through data adapters, and then records the changed values in the history.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.BError

Imports Microsoft.Data.SqlClient
Imports System.Text

Partial Public Class Extensibility



    ''' <summary>
    ''' Returns one AttributeValue per stored row whose attribute has a definition, in row order;
    ''' rows without a definition are dropped. With Nothing or an empty Keys list every row of the
    ''' table is read, limited to the module when the table is DL_Extensibility_Fields. Any failure
    ''' is rethrown as BErrorException.
    ''' </summary>
    Public Shared Function GetAttributesValues(Transaction As SqlTransaction, ModuleName As String, TableName As String, KeyField As String, Keys As List(Of String)) As List(Of Extensibility.AttributeValue)

        Dim tableName_ = TableName
        Dim keyField_ = KeyField
        Dim dSExtensibilityField = New DataSet()

        Try

            ' The column names depend on the table. The value column name is also the stem of the
            ' rich-text column read later, so it becomes "ValorRtf" here or "ValueRtf" for
            ' DL_Extensibility_Fields.
            Dim fieldKey = "CodAtributo"
            Dim valueField = "Valor"
            If tableName_ = "DL_Extensibility_Fields" Then
                fieldKey = "AttributeId"
                valueField = "Value"
            End If

            Dim parameters As Object()
            DBHelper.LimpaParametros(parameters)
            ' @ModuleName is the only bound parameter. It feeds the Ordem subquery and, for
            ' DL_Extensibility_Fields, the Module filter.
            DBHelper.AdicionaParametros(parameters, "ModuleName", SqlDbType.VarChar, ModuleName)

            Dim query = New StringBuilder


            ' Besides its own columns, each row gets TemplateFicheiro and SQLLimitaLista from
            ' AMS_Atributos and its Ordem for this module from AMS_AtributosModulo, each matched
            ' on the row's attribute code. A missing match gives NULL in that column.
            query.Append("SELECT *")
            query.AppendFormat(" , (SELECT TemplateFicheiro FROM AMS_Atributos where CodAtributo=T.{0}) TemplateFicheiro ", fieldKey)
            query.AppendFormat(", (SELECT Ordem FROM AMS_AtributosModulo WHERE CodModulo = @ModuleName AND CodAtributo = T.{0}) Ordem", fieldKey)
            query.AppendFormat(" , (SELECT SQLLimitaLista FROM AMS_Atributos where CodAtributo=T.{0}) SQLLimitaLista ", fieldKey)

            query.Append(" FROM")
            ' The table name and the key column go into the SQL text as given, so they must name
            ' an existing table and column.
            query.AppendFormat(" {0} T", tableName_)
            query.Append(" WHERE")

            ' Keys become quoted literals with single quotes doubled: keys A1 and O'B give [Key]
            ' in ('A1','O''B'). The 1=1 branch keeps the WHERE valid, so the module filter can
            ' still be appended with AND.
            If Keys Is Nothing = False AndAlso Keys.Any = True Then
                query.AppendFormat(" [{0}] in ({1}) ", keyField_, String.Join(",", Keys.Select(Function(k) String.Format("'{0}'", Replace(k, "'", "''"))).ToList))
            Else
                query.Append(" 1=1 ")
            End If

            If tableName_ = "DL_Extensibility_Fields" Then
                query.Append(" AND Module = @ModuleName")
            End If


            ' The rows land in a DataSet table named after the values table; the lookups below
            ' read that table by the same name.
            DBHelper.FillDataSet(Transaction, query.ToString(), parameters, dSExtensibilityField, tableName_)

            ' Attribute ids of all current rows, duplicates included. CInt throws on a NULL id,
            ' which surfaces as BErrorException.
            Dim ids = dSExtensibilityField.Tables(tableName_).Select(String.Empty, String.Empty, DataViewRowState.CurrentRows).Select(Function(r) CInt(r.Item(fieldKey))).ToList

            ' Loads the definitions for those ids. A row whose id gets no definition is filtered
            ' out in the next step, so the later lookup by id always finds one.
            Dim attributes = Extensibility.GetAttributes(Transaction, New Extensibility.Attribute.Filter With {.Id = Nothing, .IDs = ids, .ModuleName = ""})

            Dim values = dSExtensibilityField.Tables(tableName_).AsEnumerable.
                Where(Function(r) attributes.Any(Function(a) a.Id = CInt(r.Item(fieldKey)))).
                Select(Function(r)

                           Dim attribute = attributes.FirstOrDefault(Function(a) a.Id = CInt(r.Item(fieldKey)))

                           ' The definition's type, not the stored text, decides how the value
                           ' column is converted.
                           Select Case attribute.Type
                               Case Attribute.enumType.[Boolean]

                                   ' A true value (S, 1, True) gives "True" and a false one
                                   ' gives an empty value.
                                   If attribute.toBoolean(BUtils.ACStr(r.Item(valueField))) = True Then
                                       Return Extensibility.AttributeValue.CreateValue(attribute, Boolean.TrueString)
                                   Else
                                       Return Extensibility.AttributeValue.CreateValue(attribute)
                                   End If

                               ' A NULL or a text that CDate cannot read throws, and the catch
                               ' gives a value with an empty Date?.
                               Case Attribute.enumType.[Date]
                                   Try
                                       Return Extensibility.AttributeValue.CreateValue(attribute, CDate(r.Item(valueField)))
                                   Catch ex As Exception
                                       Return Extensibility.AttributeValue.CreateValue(attribute, New Date?)
                                   End Try

                               ' Text that Decimal.TryParse reads under the current culture is
                               ' stored as the decimal's ToString. When TryParse fails but CDec
                               ' converts the raw item, the result is that decimal followed by
                               ' ";0" (5 gives "5;0"). When both fail, the outer catch gives an
                               ' empty value.
                               Case Attribute.enumType.Number
                                   Try
                                       Dim dec As Decimal = Nothing
                                       If Not Decimal.TryParse(CStr(r.Item(valueField)), dec) Then
                                           dec = CDec(r.Item(valueField))
                                           Return Extensibility.AttributeValue.CreateValue(attribute, dec & ";0")
                                       End If

                                       Return Extensibility.AttributeValue.CreateValue(attribute, dec.ToString)
                                   Catch ex As Exception
                                       ' A DBNull value makes CStr throw, which lands here
                                       ' and gives an empty value.
                                       Return Extensibility.AttributeValue.CreateValue(attribute)
                                   End Try
                               Case Else
                                   ' Other types take the stored value as text; an empty one (NULL, as a
                                   ' title or an empty field is saved) stays Nothing.
                                   Return Extensibility.AttributeValue.CreateValue(attribute, BUtils.ACStrNullable(r.Item(valueField)))
                           End Select
                       End Function).
                       ToList

            ' The stored text of the rich value, the line and the key go with each value (same row order).
            Dim rows = dSExtensibilityField.Tables(tableName_).AsEnumerable.Where(Function(r) attributes.Any(Function(a) a.Id = CInt(r.Item(fieldKey)))).ToList
            ' This ForEach overload passes each item with its Int64 index in values. values and
            ' rows come from the same filter over the same table, so index i names the row that
            ' item came from. Each call writes only its own item. The table must have the Rtf,
            ' Sequencia and key columns, or Item throws inside the loop.
            System.Threading.Tasks.Parallel.ForEach(values,
                                                    Sub(f, state, i)
                                                        f.ValorRtf = BUtils.ACStrNullable(rows(CInt(i)).Item(valueField & "Rtf"))
                                                        f.Sequencia = BUtils.ACInt(rows(CInt(i)).Item("Sequencia"))
                                                        f.Key = BUtils.ACStr(rows(CInt(i)).Item(keyField_))
                                                    End Sub)
            ' A gallery's value is the key of its items in AMS_Multimedia: they go with it, as the save reads them.
            values.Where(Function(v) v.Type = Attribute.enumType.ImageGallery AndAlso Not String.IsNullOrEmpty(v.Valor)).ToList().ForEach(Sub(v) v.ValorObj = Controladores.ControladorMultimedia.GetMultimedias(Transaction, ContextosMultimedia.Attributes, v.Valor))

            Return values

        Catch ex As Exception
            ' Any failure, including a conversion error inside the loops, reaches the caller as
            ' BErrorException. The DataSet is disposed in Finally either way.
            Throw New Exceptions.BErrorException(ex)
        Finally
            dSExtensibilityField.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' The attribute definitions of the values stored for the keys, returned with no value.
    ''' </summary>
    Public Shared Function GetOnlyAttributesValues(Transaction As SqlTransaction, ModuleName As String, TableName As String, KeyField As String, Keys As List(Of String)) As List(Of AttributeValue)

        ' Runs the same key and module selection as GetAttributesValues but converts no stored
        ' value. Rich text, Sequencia and Key are not copied onto the results.
        Dim tableName_ = TableName
        Dim keyField_ = KeyField
        Dim dSExtensibilityField = New DataSet

        Try

            ' Only the attribute column is needed here, so no value column name is chosen.
            Dim fieldKey = "CodAtributo"
            If tableName_ = "DL_Extensibility_Fields" Then
                fieldKey = "AttributeId"
            End If

            Dim parameters As Object()
            DBHelper.LimpaParametros(parameters)
            DBHelper.AdicionaParametros(parameters, "ModuleName", SqlDbType.VarChar, ModuleName)

            Dim query = New StringBuilder
            query.Append("Select *")
            ' Only the Ordem subquery is added. The template and list-limit columns of the other
            ' reader are not fetched.
            query.AppendFormat(", (Select Ordem FROM AMS_AtributosModulo WHERE CodModulo = @ModuleName And CodAtributo = T.{0}) Ordem", fieldKey)

            query.Append(" FROM")
            query.AppendFormat(" {0} T", tableName_)

            query.Append(" WHERE")

            ' Same key rule as the full reader: quoted literals with quotes doubled, or every row
            ' when the list is Nothing or empty.
            If Keys IsNot Nothing AndAlso Keys.Any Then
                query.AppendFormat(" [{0}] In ({1}) ", keyField_, String.Join(",", Keys.Select(Function(k) String.Format("'{0}'", Replace(k, "'", "''"))).ToList))
            Else
                query.Append(" 1=1 ")
            End If

            If tableName_ = "DL_Extensibility_Fields" Then
                query.Append(" AND Module = @ModuleName")
            End If

            DBHelper.FillDataSet(Transaction, query.ToString(), parameters, dSExtensibilityField, tableName_)

            ' The result has one entry per row whose attribute exists, in row order. No rows gives an
            ' empty list. Each definition comes from AMS_Atributos (GetAttributes).
            Dim attributes = Extensibility.GetAttributes(Transaction, New Extensibility.Attribute.Filter With {.IDs = dSExtensibilityField.Tables(tableName_).AsEnumerable.Select(Function(r) CInt(r.Item(fieldKey))).ToList})
            ' Each entry is a new AttributeValue built from the module name and the first
            ' definition with the row's id. A row whose id repeats gives one entry per row.
            Return dSExtensibilityField.Tables(tableName_).AsEnumerable.
                Where(Function(r) attributes.Any(Function(a) a.Id = CInt(r.Item(fieldKey)))).
                Select(Function(register) New AttributeValue(ModuleName, attributes.First(Function(a) a.Id = CInt(register.Item(fieldKey))))).
                ToList

        Catch ex As Exception
            ' Failures are wrapped in BErrorException, and the DataSet is released in Finally.
            Throw New Exceptions.BErrorException(ex)
        Finally
            dSExtensibilityField.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Função que devolve os campos extensíveis de um objeto 
    ''' Ex.:De uma OV com os campos extensíveis da OV
    ''' </summary>
    Public Shared Function GetAttributesValues(connectionString As String, ModuleName As String, TableName As String, KeyField As String, Key As String) As List(Of Extensibility.AttributeValue)

        ' The single key becomes a one-element list, so it follows the same IN filter as several
        ' keys.
        Return GetAttributesValues(connectionString, ModuleName, TableName, KeyField, {Key}.ToList)

    End Function

    ''' <summary>
    ''' Função que devolve os campos extensíveis de um objeto 
    ''' Ex.:De uma OV com os campos extensíveis da OV
    ''' </summary>
    Public Shared Function GetAttributesValues(connectionString As String, ModuleName As String, TableName As String, KeyField As String, Keys As List(Of String)) As List(Of Extensibility.AttributeValue)

        ' Stays Nothing if anything fails. Errors are logged and not thrown, so callers of this
        ' overload get Nothing rather than an empty list or an exception.
        Dim values As List(Of Extensibility.AttributeValue) = Nothing

        Dim connectionStringBuilder As New SqlConnectionStringBuilder(connectionString)
        ' SqlConnection hides the password in its ConnectionString after opening unless
        ' PersistSecurityInfo is True. The save path passes
        ' Transaction.Connection.ConnectionString on to DBHelper, which needs the password to stay
        ' in it.
        connectionStringBuilder.PersistSecurityInfo = True

        Dim tmpTrans As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing
        Try

            connection = New SqlConnection(connectionStringBuilder.ConnectionString)

            connection.Open()

            ' The read runs inside its own transaction, which is committed once the values are
            ' built.
            tmpTrans = connection.BeginTransaction

            values = GetAttributesValues(tmpTrans, ModuleName, TableName, KeyField, Keys)

            tmpTrans.Commit()


        Catch ex As Exception

            ' The error is logged, the transaction rolled back, and the exception swallowed,
            ' leaving values as Nothing.
            BError.LogSystemError(ex)
            If tmpTrans IsNot Nothing Then tmpTrans.Rollback()

        Finally
            connection.Close()
            tmpTrans = Nothing

        End Try

        Return values

    End Function

    ''' <summary>
    ''' Função que devolve os campos extensíveis de um processo
    ''' </summary>
    Public Shared Function GetAttributesValues(connectionString As String, ModuleName As String, Key As String) As List(Of Extensibility.AttributeValue)

        ' A process's values live in DL_Extensibility_Fields keyed by the Key column.
        Return GetAttributesValues(connectionString, ModuleName, "DL_Extensibility_Fields", "Key", {Key}.ToList)

    End Function

    ''' <summary>
    ''' Função que devolve os campos extensíveis de um processo
    ''' </summary>
    Public Shared Function GetAttributesValues(connectionString As String, ModuleName As String, Keys As List(Of String)) As List(Of Extensibility.AttributeValue)

        Return GetAttributesValues(connectionString, ModuleName, "DL_Extensibility_Fields", "Key", Keys)

    End Function


    ''' <summary>
    ''' Opens its own connection and transaction around the transaction overload. It commits on
    ''' success, and on failure it logs, rolls back and returns Nothing.
    ''' </summary>
    Public Shared Function GetDefaultAttributesValues(connectionString As String, ModuleName As String, TableName As String, KeyField As String, Key As String, type As enumAttributeType, keyTypeField As String, KeyType As String) As List(Of Extensibility.AttributeValue)

        Dim values As List(Of Extensibility.AttributeValue) = Nothing

        Dim connectionStringBuilder As New SqlConnectionStringBuilder(connectionString)
        connectionStringBuilder.PersistSecurityInfo = True

        Dim tmpTrans As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing
        Try

            connection = New SqlConnection(connectionStringBuilder.ConnectionString)

            connection.Open()

            tmpTrans = connection.BeginTransaction

            values = GetDefaultAttributesValues(tmpTrans, ModuleName, TableName, KeyField, Key, type, keyTypeField, KeyType)

            tmpTrans.Commit()


        Catch ex As Exception

            BError.LogSystemError(ex)
            If tmpTrans IsNot Nothing Then tmpTrans.Rollback()

        Finally
            connection.Close()
            tmpTrans = Nothing

        End Try

        Return values

    End Function


    ''' <summary>
    ''' Shortcut to DL_Extensibility_Fields with key column Key.
    ''' </summary>
    Public Shared Function GetDefaultAttributesValues(connectionString As String, ModuleName As String, Key As String, type As enumAttributeType, keyTypeField As String, KeyType As String) As List(Of Extensibility.AttributeValue)

        Return GetDefaultAttributesValues(connectionString, ModuleName, "DL_Extensibility_Fields", "Key", Key, type, keyTypeField, KeyType)

    End Function

    ''' <summary>
    ''' Same shortcut for a caller that already holds a transaction.
    ''' </summary>
    Public Shared Function GetDefaultAttributesValues(Transaction As SqlTransaction, ModuleName As String, Key As String, type As enumAttributeType, keyTypeField As String, KeyType As String) As List(Of Extensibility.AttributeValue)

        Return GetDefaultAttributesValues(Transaction, ModuleName, "DL_Extensibility_Fields", "Key", Key, type, keyTypeField, KeyType)

    End Function


    ''' <summary>
    ''' Builds default values for a key type. It reads the configured attributes for that type,
    ''' loads their definitions for the module, and returns one value per configured row, converted
    ''' by the definition's type. Failures are rethrown as BErrorException.
    ''' </summary>
    Public Shared Function GetDefaultAttributesValues(Transaction As SqlTransaction, ModuleName As String, TableName As String, KeyField As String, Key As String, type As enumAttributeType, keyTypeField As String, KeyType As String) As List(Of Extensibility.AttributeValue)

        Dim tableName_ = TableName
        Dim keyValue = Key
        Dim dSExtensibilityField = New DataSet()

        Dim fieldKey = "CodAtributo"
        Dim tableKey = "TableType"

        ' For DL_Extensibility_Fields the attribute column is AttributeId and the key column is
        ' forced to Key, whatever KeyField the caller passed.
        If tableName_ = "DL_Extensibility_Fields" Then fieldKey = "AttributeId"
        If tableName_ = "DL_Extensibility_Fields" Then KeyField = "Key"


        Dim parameters As Object()

        DBHelper.LimpaParametros(parameters)
        ' Parameters take the names of the key column and key-type column, so the @{0}
        ' placeholders built from those same names in the queries bind to them.
        DBHelper.AdicionaParametros(parameters, KeyField, SqlDbType.VarChar, keyValue)
        DBHelper.AdicionaParametros(parameters, keyTypeField, SqlDbType.VarChar, KeyType)
        DBHelper.AdicionaParametros(parameters, "ModuleName", SqlDbType.VarChar, ModuleName)

        Dim ids As List(Of Integer)
        Try

            Dim query As StringBuilder = New StringBuilder
            ' Only enumAttributeType.Methods builds a query; for any other type the query text
            ' stays empty.
            Select Case type
                Case enumAttributeType.Methods

                    query.Append("Select ")
                    query.AppendFormat("	m.CodAtributo as {0} ", fieldKey)
                    query.Append("	,m.Obrigatorio as Mandatory ")
                    query.Append("	,m.ValorDefault as DefaultValue ")

                    query.Append("	,m.Sequencia as [Order] ")
                    query.Append("From  ")
                    query.Append("	AMS_CamposAdicionaisMetAnalises m ")
                    query.Append("Where ")
                    ' The key-type column is used both as the column and as the parameter name:
                    ' keyTypeField X gives m.[X] = @X.
                    query.AppendFormat(" m.[{0}] = @{0}", keyTypeField)


            End Select

            ' The configuration rows go into a DataSet table named "TableType", separate from the
            ' values table filled later.
            DBHelper.FillDataSet(Transaction, query.ToString(), parameters, dSExtensibilityField, tableKey)

            ' Ids of the attributes configured for this key type, in configuration order.
            ids = dSExtensibilityField.Tables(tableKey).Select(String.Empty, String.Empty, DataViewRowState.CurrentRows).Select(Function(r) CInt(r.Item(fieldKey))).ToList

            ' The builder is reused for the second query, so it must be cleared first.
            query.Clear()
            query.Append("SELECT *")
            query.AppendFormat(", (SELECT Ordem FROM AMS_AtributosModulo WHERE CodModulo = @ModuleName AND CodAtributo = T.{0}) Ordem", fieldKey)
            query.Append(" FROM")
            query.AppendFormat(" {0} T", tableName_)
            query.Append(" WHERE")

            ' An empty or Nothing key matches rows whose key column is NULL instead of binding the
            ' parameter.
            If String.IsNullOrEmpty(keyValue) = False Then
                query.AppendFormat(" [{0}] = @{0} ", KeyField)
            Else
                query.AppendFormat(" [{0}] is null ", KeyField)
            End If

            ' Ids are joined as quoted literals: ids 3 and 7 give AttributeId in ('3','7'). With
            ' no ids, the attribute column is not filtered.
            If ids.Any = True Then
                query.AppendFormat(" and {0} in ({1})", fieldKey, String.Join(",", ids.Select(Function(i) String.Format("'{0}'", i))))
            End If

            If tableName_ = "DL_Extensibility_Fields" Then
                query.Append(" AND Module = @ModuleName ")
            End If

            DBHelper.FillDataSet(Transaction, query.ToString(), parameters, dSExtensibilityField, tableName_)

            ' Definitions are limited to the configured ids and to this module.
            Dim attributes = Extensibility.GetAttributes(Transaction, New Extensibility.Attribute.Filter With {.Id = Nothing, .IDs = ids, .ModuleName = ModuleName})

            ' The list follows the configuration rows in "TableType", one value per row, rather
            ' than the stored values table.
            Dim list = dSExtensibilityField.Tables(tableKey).AsEnumerable.
                Select(Function(register)
                           ' Find returns Nothing when a configured id has no definition. Reading
                           ' its Type then throws, and that surfaces as BErrorException.
                           Dim attribute_ = attributes.Find(Function(a) a.Id = CInt(register.Item(fieldKey)))

                           Dim attributeValue As AttributeValue = Nothing


                           Select Case attribute_.Type
                               Case Extensibility.Attribute.enumType.[Boolean]
                                   ' CBool and CDate have no local catch, so a default they cannot
                                   ' convert aborts the whole call.
                                   attributeValue = Extensibility.AttributeValue.CreateValue(attribute_, CBool(register.Item("DefaultValueData")))
                               Case Extensibility.Attribute.enumType.[Date]
                                   attributeValue = Extensibility.AttributeValue.CreateValue(attribute_, CDate(register.Item("DefaultValueData")))
                               Case Extensibility.Attribute.enumType.Number
                                   ' A Decimal declared as Nothing is 0, and the empty Catch keeps
                                   ' it, so a NULL or non-numeric default gives 0.
                                   Dim numericTmp As Decimal = Nothing
                                   Try
                                       numericTmp = CDec(register.Item("DefaultValueData"))
                                   Catch
                                   End Try
                                   attributeValue = Extensibility.AttributeValue.CreateValue(attribute_, numericTmp)
                               Case Else
                                   attributeValue = Extensibility.AttributeValue.CreateValue(attribute_, CStr(register.Item("DefaultValueData")))
                           End Select

                           Return attributeValue
                       End Function
                ).
                ToList

            Return list
        Catch ex As Exception
            Throw New Exceptions.BErrorException(ex)
        Finally
            dSExtensibilityField.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Shortcut to DL_Extensibility_Fields with key column Key.
    ''' </summary>
    Public Shared Function SetAttributesValues(connectionString As String, userId As Integer, [Module] As String, Key As String, Attributes As List(Of Extensibility.AttributeValue)) As BError

        Return SetAttributesValues(connectionString, userId, [Module], "DL_Extensibility_Fields", "Key", Key, Attributes)

    End Function


    ''' <summary>
    ''' Runs the save in its own transaction. It commits only when the returned BError has no errors
    ''' and rolls back otherwise. Exceptions are recorded in the BError instead of being thrown.
    ''' </summary>
    Public Shared Function SetAttributesValues(connectionString As String, userId As Integer, [Module] As String, TableName As String, KeyField As String, Key As String, Attributes As List(Of Extensibility.AttributeValue)) As BError

        Dim bError_ = New BError

        Dim connectionStringBuilder As New SqlConnectionStringBuilder(connectionString)
        connectionStringBuilder.PersistSecurityInfo = True

        Dim tmpTrans As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing
        Try

            connection = New SqlConnection(connectionStringBuilder.ConnectionString)

            connection.Open()

            tmpTrans = connection.BeginTransaction

            bError_.Merge(SetAttributesValues(tmpTrans,
                                              userId,
                                              [Module],
                                              TableName,
                                              KeyField,
                                              Key,
                                              Attributes))

            If bError_.HasErrors = False Then

                tmpTrans.Commit()

            Else

                tmpTrans.Rollback()

            End If

        Catch ex As Exception

            ' An exception rolls back whatever the save had written and is returned as an error.
            If tmpTrans IsNot Nothing Then tmpTrans.Rollback()

            bError_.SetError(ex)

        Finally
            connection.Close()
            tmpTrans = Nothing

        End Try

        Return bError_

    End Function

    ''' <summary>
    ''' Runs the validation inside the transaction of a ContextoBaseDados built from the connection
    ''' string; the Using block disposes the context after the call.
    ''' </summary>
    Public Shared Function ExecutaSqlValida(conexao As String, atributo As Extensibility.AttributeValue) As BError
        Using contexto As New ContextoBaseDados(conexao)
            Return ExecutaSqlValida(contexto.TransacaoSql, atributo)
        End Using
    End Function

    Public Shared Function ExecutaSqlValida(transacao As SqlTransaction, atributo As AttributeValue) As BError

        Dim BError_ = New BError

        If String.IsNullOrEmpty(atributo.SQLValida) = True Then Return BError_

        Try
            Dim parameters As Object()
            DBHelper.LimpaParametros(parameters)
            DBHelper.AdicionaParametros(parameters, "valor", SqlDbType.VarChar, BUtils.ACStr(atributo.Valor))

            ' The whole SQL is lowercased, so each placeholder form is matched in lowercase,
            ' including an N prefix that becomes n. The quoted forms are replaced before the bare
            ' form, or their quotes and prefix would stay around @valor. For example, where
            ' n'[@valor]' <> '' becomes where @valor <> ''. String literals in the SQL are
            ' lowercased as well.
            Dim sqlValida = atributo.SQLValida.ToLower.
                Replace("n'[@valor]'", "@valor").
                Replace("'[@valor]'", "@valor").
                Replace("[@valor]", "@valor")

            ' The statement is run for its effect only; only a SQL error counts as failure.
            DBHelper.ExecuteUpdate(transacao, sqlValida, parameters)

        Catch sqlEx As SqlException

            ' Errors that BError classifies as validation errors are passed through as they are.
            ' Any other SQL error becomes a system error naming the field and carrying the
            ' server's message.
            If BError.IsSQLValidationException(sqlEx) = True Then

                BError_.SetError(sqlEx)

            Else
                With BError_
                    ' {0} takes the attribute description and {1} the exception message, in the
                    ' order of the SetArgs calls.
                    Dim iErro = .SetError("Erro ao executar o SQL de validação do campo {0}; '{1}'", BError.enumErrorType.System)
                    .SetArgs(iErro, atributo.Descricao, BError.enumArgType.Value)
                    .SetArgs(iErro, sqlEx.Message, BError.enumArgType.Value)
                End With

            End If

        Catch ex As Exception
            With BError_
                Dim iErro = .SetError("Erro ao executar o SQL de validação do campo {0}; '{1}'", BError.enumErrorType.System)
                .SetArgs(iErro, atributo.Descricao, BError.enumArgType.Value)
                .SetArgs(iErro, ex.Message, BError.enumArgType.Value)
            End With

        End Try

        Return BError_

    End Function


    ''' <summary>
    ''' Função que faz o update dos campos extensíveis
    ''' </summary>
    Public Shared Function SetAttributesValues(Transaction As SqlTransaction, UserId As Integer, [Module] As String, Key As String, Attributes As List(Of Extensibility.AttributeValue)) As BError

        ' Shortcut to DL_Extensibility_Fields with key column Key.
        Return SetAttributesValues(Transaction, UserId, [Module], "DL_Extensibility_Fields", "Key", Key, Attributes)

    End Function


    ''' <summary>
    ''' Função que faz o update dos campos extensíveis
    ''' </summary>
    Public Shared Function SetAttributesValues(Transaction As SqlTransaction, UserId As Integer, [Module] As String, TableName As String, KeyField As String, Key As String, Attributes As List(Of Extensibility.AttributeValue)) As BError
        'Tal como no save normal, aqui tbm faz o update só dos campos extensíveis

        Dim bError_ = New BError

        ' State of the save (Extensibility.SaveStates.vb); save.ChangedValues collects the values whose change goes to the history.
        Dim save As New AttributeValuesSave With {.Errors = bError_, .KeyField = KeyField, .KeyValue = Key, .Transaction = Transaction, .Values = Attributes, .ModuleName = [Module], .ValuesTableName = TableName, .UserId = UserId}

        ' Separators carry no value and are not validated. Mandatory values and the validation SQL of each attribute.
        Attributes.Where(Function(a) a.Type <> Extensibility.Attribute.enumType.Separator).ToList.ForEach(AddressOf save.ValidateValue)

        ' Stops before touching the database when any value failed validation.
        If bError_.HasErrors = True Then Return bError_

        Try

            ' The adapter for the values table is kept in a dictionary by table name. It is built
            ' from the connection string, and the transaction is attached to it only just before
            ' Update.
            Dim dSExtensibilityField = New DataSet()
            Dim dataAdaptners = New Dictionary(Of String, Microsoft.Data.SqlClient.SqlDataAdapter)
            DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, dataAdaptners, dSExtensibilityField, TableName)
            Dim fieldKey = "CodAtributo"
            ' Outside DL_Extensibility_Fields the table has a ControlTS column. It is made
            ' writable while rows are changed and set back to read-only before the adapters
            ' update.
            If TableName <> "DL_Extensibility_Fields" Then
                dSExtensibilityField.Tables(TableName).Columns("ControlTS").ReadOnly = False
            Else
                fieldKey = "AttributeId"
            End If

            Dim parameters As Object()
            DBHelper.LimpaParametros(parameters)
            DBHelper.AdicionaParametros(parameters, KeyField, SqlDbType.VarChar, Key)
            DBHelper.AdicionaParametros(parameters, "Module", SqlDbType.VarChar, [Module])
            ' Loads the rows stored for this key, plus this module for DL_Extensibility_Fields.
            ' With KeyField Key this gives select * from DL_Extensibility_Fields where [Key]=@Key
            ' and [Module]=@Module.
            Dim tmpSelect As String = String.Format("select * from {0} where [{1}]=@{1}", TableName, KeyField)
            If TableName = "DL_Extensibility_Fields" Then tmpSelect = String.Format("select * from {0} where [{1}]=@{1} and [Module]=@Module", TableName, KeyField)

            DBHelper.FillDataSet(Transaction.Connection.ConnectionString, tmpSelect, parameters, dSExtensibilityField, TableName)

            ' Stored values of attributes no longer sent are deleted (with their image galleries)
            ' before the incoming values are written, so these two steps must keep this order.
            Dim rows As New AttributeValueRows(Nothing) With {.AttributeIdColumn = fieldKey, .ValuesDataSet = dSExtensibilityField, .Adapters = dataAdaptners, .Save = save}
            ' Select with no arguments returns every row, and ToList copies them, so
            ' DeleteValueNotSent can change row state while the loop runs.
            dSExtensibilityField.Tables(TableName).Select.ToList.ForEach(AddressOf rows.DeleteValueNotSent)

            'os "permanetes" vão substituir o valor que estava lá 
            'Os que vêm com novo valor vão ser acrescentados 

            Attributes.ForEach(AddressOf rows.WriteValue)


            ' Nothing is written when a value reported an error. The errors are returned,
            ' and the connection-string overload then rolls the transaction back.
            If bError_.HasNoErrors = True Then


                ' Every adapter gets the caller's transaction, so its writes commit or roll back
                ' together with the rest of the save.
                dataAdaptners.Keys.ToList.ForEach(AddressOf rows.SetAdapterTransaction)

                If TableName <> "DL_Extensibility_Fields" Then
                    dSExtensibilityField.Tables(TableName).Columns("ControlTS").ReadOnly = True
                End If

                ' GetChanges returns Nothing when no row was added, changed or deleted, and then
                ' no adapter runs. Each adapter is given the whole change set.
                Dim changes = dSExtensibilityField.GetChanges
                If changes IsNot Nothing Then
                    For Each adapterKey In dataAdaptners.Keys
                        dataAdaptners(adapterKey).Update(changes)
                    Next
                End If

                ' The history is written in the same transaction, only after the values, and its
                ' errors join the same BError.
                bError_.Merge(SetAttributesValuesHistory(Transaction,
                                            UserId,
                                            [Module],
                                            Key,
                                            save.ChangedValues))

            End If

            Return bError_

        Catch ex As Exception
            ' Exceptions from the write phase go to the caller; the connection-string overload
            ' records them and rolls back.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Writes history entries in its own transaction. It commits only without errors and rolls back
    ''' otherwise; exceptions are returned in the BError rather than thrown.
    ''' </summary>
    Public Shared Function SetAttributesValuesHistory(connectionString As String, UserId As Integer, [Module] As String, Key As String, AttributesHistory As List(Of Extensibility.AttributeValue)) As BError

        Dim Berror_ As BError = New BError

        Dim connectionStringBuilder As New SqlConnectionStringBuilder(connectionString)
        connectionStringBuilder.PersistSecurityInfo = True

        Dim tmpTrans As SqlTransaction = Nothing
        Dim connection As SqlConnection = Nothing
        Try

            connection = New SqlConnection(connectionStringBuilder.ConnectionString)

            connection.Open()

            tmpTrans = connection.BeginTransaction

            Berror_.Merge(SetAttributesValuesHistory(tmpTrans,
                                              UserId,
                                             [Module],
                                              Key,
                                              AttributesHistory))

            If Berror_.HasErrors = False Then

                tmpTrans.Commit()

            Else

                tmpTrans.Rollback()

            End If

        Catch ex As Exception

            If tmpTrans IsNot Nothing Then tmpTrans.Rollback()

            Berror_.SetError(ex)

        Finally
            connection.Close()
            tmpTrans = Nothing

        End Try

        Return Berror_

    End Function


End Class
