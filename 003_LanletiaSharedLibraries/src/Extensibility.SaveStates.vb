Imports Lanletia.GalveTor.[Shared].Libraries
Imports Lanletia.GalveTor.[Shared].Libraries.DBHelper
Imports Lanletia.[Shared].Libraries.Interfaces
Imports Microsoft.Data.SqlClient

Partial Public Class Extensibility

    Public Enum enumAttributeType
        Methods = 1
    End Enum

#Region "Private"

#Region "Assign Values"

    Partial Private Class AttributeValuesSave
        ''' <summary>
        ''' Shared accumulator for this save: the mandatory check, the validation SQL failures and
        ''' the merged multimedia results in this file are all added to it.
        ''' </summary>
        Public Errors As Lanletia.GalveTor.[Shared].Libraries.BError
        ''' <summary>
        ''' Used both as the column that holds the record key and as the name of the SQL parameter
        ''' that carries KeyValue into the validation query.
        ''' </summary>
        Public KeyField As String
        Public KeyValue As String
        Public Transaction As SqlTransaction

        ''' <summary>
        ''' Runs two independent checks on one value. The mandatory-field error is recorded when
        ''' HasError is set, and the validation SQL still runs afterwards, so one value can report
        ''' both errors.
        ''' </summary>
        Friend Sub ValidateValue(a As AttributeValue)
            If a.HasError Then Errors.SetArgs(Errors.SetError(My.Resources.Messages.AtributoObrigatorio, Lanletia.GalveTor.[Shared].Libraries.BError.enumErrorType.Validate), a.Descricao, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)

            ' An empty or missing SQLValida means the value has no database validation step.
            If Not String.IsNullOrEmpty(a.SQLValida) Then
                Try
                    Dim v_parameters As Object() = Nothing
                    ' The parameter array is reset before use, so each call sends only the record
                    ' key and the value.
                    Lanletia.GalveTor.[Shared].Libraries.DBHelper.LimpaParametros(v_parameters)
                    Lanletia.GalveTor.[Shared].Libraries.DBHelper.AdicionaParametros(v_parameters, Me.KeyField, SqlDbType.VarChar, Me.KeyValue)

                    ' A missing value is sent and substituted as an empty string, so the
                    ' validation SQL always receives a string for valor.
                    Dim valor As String = If(IsNothing(a.Valor), String.Empty, a.Valor)
                    Lanletia.GalveTor.[Shared].Libraries.DBHelper.AdicionaParametros(v_parameters, "valor", SqlDbType.VarChar, valor)
                    ' The SQL is lowercased first, and a marker written as '[@valor]' becomes the
                    ' bare parameter @valor. Any remaining markers are handled by SubstituiValor.
                    ' The value is inserted after lowercasing, so its case is kept. The query runs
                    ' inside the save's transaction.
                    Lanletia.GalveTor.[Shared].Libraries.DBHelper.ExecuteUpdate(Me.Transaction, SubstituiValor(a.SQLValida.ToLower().Replace("'[@valor]'", "@valor"), valor), v_parameters)
                Catch ex As SqlException
                    ' A SQL error that BError classes as a validation exception keeps its own
                    ' message. Other SQL failures get a message naming the field and showing the
                    ' exception text.
                    If Lanletia.GalveTor.[Shared].Libraries.BError.IsSQLValidationException(ex) Then
                        Errors.SetError(ex) 'SQL Exception with user defined error
                    Else
                        Dim id = Errors.SetError("Erro ao executar o SQL de validação do campo {0}; '{1}'", Lanletia.GalveTor.[Shared].Libraries.BError.enumErrorType.Validate)
                        Errors.SetArgs(id, a.Descricao, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)
                        Errors.SetArgs(id, ex.Message, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)
                    End If
                Catch ex As Exception
                    Dim id = Errors.SetError("Erro ao executar o SQL de validação do campo {0}; '{1}'", Lanletia.GalveTor.[Shared].Libraries.BError.enumErrorType.Validate)
                    Errors.SetArgs(id, a.Descricao, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)
                    Errors.SetArgs(id, ex.Message, Lanletia.GalveTor.[Shared].Libraries.BError.enumArgType.Value)
                End Try
            End If
        End Sub

        Private Shared Function SubstituiValor(sql As String, valor As String) As String
            Const marcador As String = "[@valor]"
            Dim sb As New System.Text.StringBuilder()
            Dim dentroTexto As Boolean = False
            Dim i As Integer = 0
            While i < sql.Length
                If String.CompareOrdinal(sql, i, marcador, 0, marcador.Length) = 0 Then
                    sb.Append(If(dentroTexto, valor.Replace("'", "''"), "@valor"))
                    i += marcador.Length
                Else
                    ' Each apostrophe flips the inside-literal state. A doubled apostrophe flips
                    ' it twice, so an escaped quote inside a literal leaves the state unchanged.
                    If sql(i) = "'"c Then dentroTexto = Not dentroTexto
                    sb.Append(sql(i))
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function

    End Class

#End Region

#Region "Obj Attributes"

    ''' <summary>
    ''' Writes attribute values into the loaded values table. It deletes rows for attributes that
    ''' were not sent, updates or adds rows for the ones that were, and records which values
    ''' changed.
    ''' </summary>
    Private Class AttributeValueRows
        Public AttributeIdColumn As String
        Public ValuesDataSet As DataSet
        Public Adapters As Dictionary(Of String, SqlDataAdapter)
        Public Save As AttributeValuesSave

        ''' <summary>
        ''' The copy takes the column name, data set and adapters but not Save, which must be
        ''' assigned separately before any method here is called.
        ''' </summary>
        Public Sub New(other As AttributeValueRows)
            If other IsNot Nothing Then
                Me.AttributeIdColumn = other.AttributeIdColumn
                Me.ValuesDataSet = other.ValuesDataSet
                Me.Adapters = other.Adapters
            End If
        End Sub

        ''' <summary>
        ''' A stored row is kept only when some item in Save.Values has the same attribute id.
        ''' Otherwise its gallery media are removed and the row is marked for deletion.
        ''' </summary>
        Friend Sub DeleteValueNotSent(r As DataRow)
            If Not Save.Values.Any(Function(a) a.CodAtributo = CInt(r(AttributeIdColumn))) Then
                ' Media are keyed as "attributeId-module-key". Example: attribute 12, module MOD
                ' and key 345 give "12-MOD-345". WriteValue builds the same key.
                Dim res As Lanletia.GalveTor.[Shared].Libraries.BError = Controladores.ControladorMultimedia.ApagaMultimedias(Save.Transaction, ContextosMultimedia.Attributes, String.Format("{0}-{1}-{2}", r(AttributeIdColumn), Save.ModuleName, Save.KeyValue))
                If res.HasErrors() Then
                    Save.Errors.Merge(res)
                End If
                ' The row is marked deleted even when removing its media reported errors; those
                ' errors only reach Save.Errors.
                r.Delete()
            End If
        End Sub

        ''' <summary>
        ''' Upserts one value row, matched by attribute id among current rows. New rows get the
        ''' record key and attribute id before the other columns are set.
        ''' </summary>
        Friend Sub WriteValue(item As AttributeValue)
            Dim filtro As String = String.Format("{0}={1}", AttributeIdColumn, item.CodAtributo)
            ' Rows already marked deleted are excluded by CurrentRows, so a row deleted earlier in
            ' this save counts as missing and a new row is created.
            Dim isNew As Boolean = ValuesDataSet.Tables(Save.ValuesTableName).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length = 0
            Dim row As DataRow = Nothing
            If isNew Then
                row = ValuesDataSet.Tables(Save.ValuesTableName).NewRow()
                row(Save.KeyField) = Save.KeyValue
                row(AttributeIdColumn) = item.CodAtributo
            Else
                row = ValuesDataSet.Tables(Save.ValuesTableName).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
            End If

            ' Only a new survey value with no participant yet gets one. The helper is created by
            ' class name at run time, and the participant id it returns becomes the stored value.
            If isNew AndAlso item.Type = Attribute.enumType.Survey AndAlso String.IsNullOrEmpty(item.Valor) Then
                Dim helper As IInqueritoHelper = (New Lanletia.GalveTor.[Shared].Libraries.Factory(Of IInqueritoHelper) With {.[Class] = "Lanletia.GalveTor.QMS.Modules.InqueritoHelper", .Assembly = "Lanletia.GalveTor.QMS.Modules"}).CreateIntance()
                helper.Inicia(Save.Transaction.Connection.ConnectionString, Save.ModuleName, Save.UserId)
                item.Valor = helper.NovoParticipanteInquerito(Save.KeyValue, item.SurveyID.Value)
            End If

            ' The change test runs before the row is overwritten, so it compares the incoming
            ' value with the stored one. Every new row counts as changed.
            If Save.ValuesTableName = "DL_Extensibility_Fields" Then
                If isNew OrElse String.Compare(item.Valor, BUtils.ACStr(row("Value"))) <> 0 Then
                    Save.ChangedValues.Add(item)
                End If
            ElseIf isNew OrElse String.Compare(item.Valor, BUtils.ACStr(row("Valor"))) <> 0 Then
                Save.ChangedValues.Add(item)
            End If

            ' Two table layouts are supported: DL_Extensibility_Fields uses English column names
            ' plus Module and Mandatory, and every other table uses the Portuguese column names.
            If Save.ValuesTableName = "DL_Extensibility_Fields" Then
                row("Sequencia") = item.Sequencia
                row("Module") = Save.ModuleName
                ' A gallery with media stores the media key rather than the raw value, so the row
                ' points to the media saved below.
                If item.Type = Attribute.enumType.ImageGallery AndAlso item.ValorObj IsNot Nothing Then
                    row("Value") = String.Format("{0}-{1}-{2}", item.CodAtributo, Save.ModuleName, Save.KeyValue)
                Else
                    row("Value") = item.Valor
                End If
                row("ValueRtf") = item.ValorRtf
                row("Mandatory") = item.Mandatory
            Else
                row("Sequencia") = item.Sequencia
                If item.Type = Attribute.enumType.ImageGallery AndAlso item.ValorObj IsNot Nothing Then
                    row("Valor") = String.Format("{0}-{1}-{2}", item.CodAtributo, Save.ModuleName, Save.KeyValue)
                Else
                    row("Valor") = item.Valor
                End If
                row("ValorRtf") = item.ValorRtf
            End If

            If isNew Then
                ValuesDataSet.Tables(Save.ValuesTableName).Rows.Add(row)
            Else
                ValuesDataSet.Tables(Save.ValuesTableName).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = row.ItemArray
            End If

            ' A gallery value with no media removes any stored media under its key. Otherwise its
            ' media list replaces what is stored, and any errors are merged into the save's
            ' errors.
            If item.Type = Attribute.enumType.ImageGallery Then
                Dim res As New Lanletia.GalveTor.[Shared].Libraries.BError()
                If item.ValorObj Is Nothing Then
                    res = Controladores.ControladorMultimedia.ApagaMultimedias(Save.Transaction, ContextosMultimedia.Attributes, String.Format("{0}-{1}-{2}", item.CodAtributo, Save.ModuleName, Save.KeyValue))
                Else
                    res = Controladores.ControladorMultimedia.SetMultimedias(Save.Transaction, ContextosMultimedia.Attributes, String.Format("{0}-{1}-{2}", item.CodAtributo, Save.ModuleName, Save.KeyValue), CType(item.ValorObj, List(Of Interfaces.Multimedia.IMultimedia)))
                End If
                If res.HasErrors() Then
                    Save.Errors.Merge(res)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The key must exist in Adapters, because Dictionary.Item throws for an unknown key.
        ''' Binding the adapter makes its later batch update run in the same transaction.
        ''' </summary>
        Friend Sub SetAdapterTransaction(k As String)
            DBHelper.SetDataAdapterTransaction(Me.Adapters.Item(k), Me.Save.Transaction)
        End Sub
    End Class

#End Region

#Region "Save Attributes"

    ''' <summary>
    ''' Builds rows for the history table. Every row in one batch shares SavedAt, UserId, ModuleName
    ''' and KeyValue.
    ''' </summary>
    Private Class AttributeHistoryRows
        Public HistoryDataSet As DataSet
        Public HistoryTableName As String
        Public SavedAt As Date
        Public UserId As Integer
        Public ModuleName As String
        Public KeyValue As String
        Public Adapters As Dictionary(Of String, SqlDataAdapter)
        Public Transaction As SqlTransaction

        ''' <summary>
        ''' A copy constructor that copies every field. Passing Nothing leaves all of them unset for
        ''' a With initializer to fill.
        ''' </summary>
        Public Sub New(other As AttributeHistoryRows)
            If other IsNot Nothing Then
                Me.HistoryDataSet = other.HistoryDataSet
                Me.HistoryTableName = other.HistoryTableName
                Me.SavedAt = other.SavedAt
                Me.UserId = other.UserId
                Me.ModuleName = other.ModuleName
                Me.KeyValue = other.KeyValue
                Me.Adapters = other.Adapters
                Me.Transaction = other.Transaction
            End If
        End Sub

        Friend Sub AddHistoryRow(item As AttributeValue)
            Dim row As DataRow = HistoryDataSet.Tables(HistoryTableName).NewRow()
            row("Date") = SavedAt
            row("UserId") = UserId
            row("Module") = ModuleName
            row("Key") = KeyValue
            ' The history row records the value's Id, not its CodAtributo.
            row("AttributeId") = item.Id
            row("Value") = item.Valor
            row("ValueRTF") = item.ValorRtf
            HistoryDataSet.Tables(HistoryTableName).Rows.Add(row)
        End Sub

        Friend Sub SetAdapterTransaction(k As String)
            DBHelper.SetDataAdapterTransaction(Me.Adapters.Item(k), Me.Transaction)
        End Sub

    End Class

#End Region

#Region "ModuleType Attributes"

    ''' <summary>
    ''' Holds the valid module types and the attribute being saved. Used to reject unknown modules
    ''' and to drop stored module rows that are no longer selected.
    ''' </summary>
    Private Class AttributeModules
        Public ModuleTypes As List(Of ModuleType)
        Public TargetAttribute As Attribute
        Public Transaction As SqlTransaction

        Public Sub New(other As AttributeModules)
            If other IsNot Nothing Then
                Me.ModuleTypes = other.ModuleTypes
                Me.TargetAttribute = other.TargetAttribute
                Me.Transaction = other.Transaction
            End If
        End Sub

        ''' <summary>
        ''' A module is unknown when no module type has an Identifier equal to its CodModulo. The
        ''' comparison is case-sensitive.
        ''' </summary>
        Friend Function IsUnknownModule(m As Attribute.[Module]) As Boolean
            Return Not ModuleTypes.Any(Function(m2) m2.Identifier = m.CodModulo)
        End Function

        ''' <summary>
        ''' Matching is by CodModulo only. A stored row survives exactly when the target attribute
        ''' still lists that module.
        ''' </summary>
        Friend Sub DeleteRowIfModuleRemoved(r As DataRow)
            If Not TargetAttribute.Modules.Any(Function(a) a.CodModulo = CStr(r.Item("CodModulo"))) Then
                r.Delete()
            End If
        End Sub
    End Class

#End Region

#Region "Save ModuleType Attributes"

    ''' <summary>
    ''' Adds or updates the attribute's module lines. LastLn carries the highest line number so far,
    ''' and each new line takes the next one.
    ''' </summary>
    Private Class AttributeModuleLines
        Public AttributeDataSet As DataSet
        Public LastLn As Integer
        Public Adapters As Dictionary(Of String, SqlDataAdapter)
        Public Modules As AttributeModules

        ''' <summary>
        ''' Modules is not copied and must be set separately, because WriteModuleLine reads the
        ''' target attribute's Id from it.
        ''' </summary>
        Public Sub New(other As AttributeModuleLines)
            If other IsNot Nothing Then
                Me.AttributeDataSet = other.AttributeDataSet
                Me.LastLn = other.LastLn
                Me.Adapters = other.Adapters
            End If
        End Sub

        Friend Sub WriteModuleLine(a As Attribute.[Module])
            Dim filtro As String = String.Format("CodModulo='{0}'", a.CodModulo)
            ' The module code is placed inside quotes in the DataTable filter, so a lookup matches
            ' one current row by exact code.
            Dim isNew As Boolean = AttributeDataSet.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length = 0
            Dim row As DataRow = Nothing
            If isNew Then
                row = AttributeDataSet.Tables(TableName_Module).NewRow()
                ' Line numbers continue from the previous maximum. Example: LastLn 5 gives the
                ' first new module 6 and the next 7.
                LastLn += 1
                row("Ln") = LastLn
                row("CodAtributo") = Modules.TargetAttribute.Id
            Else
                row = AttributeDataSet.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
            End If
            row("CodModulo") = a.CodModulo
            row("Fixo") = a.Fixo
            row("Ordem") = BUtils.ACNullableInt(a.Order)
            If isNew Then
                AttributeDataSet.Tables(TableName_Module).Rows.Add(row)
            Else
                ' ControlTS is read-only in the loaded table, and assigning ItemArray writes every
                ' column. The column is unlocked only for the copy and locked again afterwards.
                AttributeDataSet.Tables(TableName_Module).Columns("ControlTS").ReadOnly = False
                AttributeDataSet.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = row.ItemArray
                AttributeDataSet.Tables(TableName_Module).Columns("ControlTS").ReadOnly = True
            End If
        End Sub

        Friend Sub SetAdapterTransaction(k As String)
            DBHelper.SetDataAdapterTransaction(Me.Adapters.Item(k), Me.Modules.Transaction)
        End Sub

    End Class

#End Region

    Private Class KeyNameMatch
        Public KeyName As String

        Public Sub New(other As KeyNameMatch)
            If other IsNot Nothing Then
                Me.KeyName = other.KeyName
            End If
        End Sub

        ''' <summary>
        ''' The two names are compared after lowercasing both sides, so "ID" and "id" match.
        ''' </summary>
        Friend Function HasKeyName(r As Key) As Boolean
            Return r.Name.ToLower() = KeyName.ToLower()
        End Function
    End Class

    Private Class ParameterDeclarations
        Public Builder As System.Text.StringBuilder

        Public Sub New(other As ParameterDeclarations)
            If other IsNot Nothing Then
                Me.Builder = other.Builder
            End If
        End Sub

        Friend Sub AppendDeclaration(keyItem As Key)
            ' Appends one declaration in the form "@name SqlDbTypeName". The caller adds the comma
            ' separators between declarations.
            Builder.Append(String.Format("@{0} {1}", keyItem.Name, DBHelper.TypeToSqlDbType(keyItem.Type).ToString()))
        End Sub
    End Class

    ''' <summary>
    ''' Reads the transaction through Holder when called, so a transaction set on the holder after
    ''' construction is still used. Holder is not copied by the constructor.
    ''' </summary>
    Private Class AdapterTransactionBinder
        Public Adapters As Dictionary(Of String, SqlDataAdapter)
        Public Holder As TransactionHolder

        Public Sub New(other As AdapterTransactionBinder)
            If other IsNot Nothing Then
                Me.Adapters = other.Adapters
            End If
        End Sub

        Friend Sub SetAdapterTransaction(k As String)
            DBHelper.SetDataAdapterTransaction(Me.Adapters.Item(k), Me.Holder.Transaction)
        End Sub
    End Class

    ''' <summary>
    ''' Shares one transaction reference between the objects that hold this instance.
    ''' </summary>
    Private Class TransactionHolder
        Public Transaction As SqlTransaction

        Public Sub New(other As TransactionHolder)
            If other IsNot Nothing Then
                Me.Transaction = other.Transaction
            End If
        End Sub
    End Class

#Region "Group Attributes"

    ''' <summary>
    ''' Holds a group being saved, the attributes that belong to the module and the transaction used
    ''' to save them.
    ''' </summary>
    Private Class GroupScope
        Public ModuleAttributes As List(Of Attribute)
        Public TargetGroup As Group
        Public Transaction As SqlTransaction

        Public Sub New(other As GroupScope)
            If other IsNot Nothing Then
                Me.ModuleAttributes = other.ModuleAttributes
                Me.TargetGroup = other.TargetGroup
                Me.Transaction = other.Transaction
            End If
        End Sub

        ''' <summary>
        ''' True when the group entry's CodAtributo matches no Id in ModuleAttributes.
        ''' IsOutsideModuleAttributes applies the same test.
        ''' </summary>
        Friend Function IsNotModuleAttribute(a As Group.Attribute) As Boolean
            Return Not ModuleAttributes.Any(Function(a2) a2.Id = a.CodAtributo)
        End Function

        Friend Function IsOutsideModuleAttributes(a As Group.Attribute) As Boolean
            Return Not ModuleAttributes.Any(Function(a2) a2.Id = a.CodAtributo)
        End Function

        ''' <summary>
        ''' A stored group row is marked for deletion when its CodAtributo no longer appears in the
        ''' target group's attributes.
        ''' </summary>
        Friend Sub DeleteRowIfRemovedFromGroup(r As DataRow)
            If Not TargetGroup.Attributes.Any(Function(a) a.CodAtributo = CInt(r("CodAtributo"))) Then
                r.Delete()
            End If
        End Sub
    End Class

    Private Class AttributeDescriptions
        Public Attributes As List(Of Attribute)

        Public Sub New(other As AttributeDescriptions)
            If other IsNot Nothing Then
                Me.Attributes = other.Attributes
            End If
        End Sub

        ''' <summary>
        ''' a.CodAtributo must match the Id of an entry in Attributes. The description is returned
        ''' wrapped in single quotes without further escaping.
        ''' </summary>
        Friend Function QuotedDescription(a As Group.Attribute) As String
            Return String.Format("'{0}'", Attributes.FirstOrDefault(Function(a3) a3.Id = a.CodAtributo).Descricao)
        End Function
    End Class

#End Region

#Region "Save Group Attributes"
    ''' <summary>
    ''' Same pattern as the module lines, applied to the attributes of a group. Scope is not copied
    ''' by the constructor and supplies the group Id and the transaction.
    ''' </summary>
    Private Class GroupAttributeLines
        Public GroupDataSet As DataSet
        Public LastLn As Integer
        Public Adapters As Dictionary(Of String, SqlDataAdapter)
        Public Scope As GroupScope

        Public Sub New(other As GroupAttributeLines)
            If other IsNot Nothing Then
                Me.GroupDataSet = other.GroupDataSet
                Me.LastLn = other.LastLn
                Me.Adapters = other.Adapters
            End If
        End Sub

        ''' <summary>
        ''' Rows are matched by a numeric CodAtributo filter. A matched row gets its description,
        ''' sequence and defaults replaced, and an unmatched entry becomes a new line.
        ''' </summary>
        Friend Sub WriteGroupLine(a As Group.Attribute)
            Dim filtro As String = String.Format("CodAtributo={0}", a.CodAtributo)
            Dim isNew As Boolean = GroupDataSet.Tables(TableName_Group_Attributes).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length = 0
            Dim row As DataRow = Nothing
            If isNew Then
                row = GroupDataSet.Tables(TableName_Group_Attributes).NewRow()
                ' New group lines number on from LastLn, in the order the entries are written.
                LastLn += 1
                row("Ln") = LastLn
                row("IDGrupo") = Scope.TargetGroup.Id
            Else
                row = GroupDataSet.Tables(TableName_Group_Attributes).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
            End If
            row("CodAtributo") = a.CodAtributo
            row("Descricao") = a.Descricao
            row("Sequencia") = a.Sequencia
            row("ValorDefault") = a.ValorDefault
            row("ValorDefaultRtf") = a.ValorDefaultRtf
            If isNew Then
                GroupDataSet.Tables(TableName_Group_Attributes).Rows.Add(row)
            Else
                ' Unlocks ControlTS only while the whole row is copied, for the same reason as in
                ' WriteModuleLine.
                GroupDataSet.Tables(TableName_Group_Attributes).Columns("ControlTS").ReadOnly = False
                GroupDataSet.Tables(TableName_Group_Attributes).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = row.ItemArray
                GroupDataSet.Tables(TableName_Group_Attributes).Columns("ControlTS").ReadOnly = True
            End If
        End Sub

        Friend Sub SetAdapterTransaction(k As String)
            DBHelper.SetDataAdapterTransaction(Me.Adapters.Item(k), Me.Scope.Transaction)
        End Sub
    End Class
#End Region

#Region "Save Module Attributes"

    ''' <summary>
    ''' Binds adapters to a transaction held directly rather than through a holder object.
    ''' </summary>
    Private Class ModuleAdapterTransactionBinder
        Public Adapters As Dictionary(Of String, SqlDataAdapter)
        Public Transaction As SqlTransaction

        Public Sub New(other As ModuleAdapterTransactionBinder)
            If other IsNot Nothing Then
                Me.Adapters = other.Adapters
                Me.Transaction = other.Transaction
            End If
        End Sub

        Friend Sub SetAdapterTransaction(k As String)
            DBHelper.SetDataAdapterTransaction(Me.Adapters.Item(k), Me.Transaction)
        End Sub
    End Class

    ''' <summary>
    ''' Updates only module lines that already exist. Holder is not copied by the constructor and
    ''' supplies the transaction when adapters are bound.
    ''' </summary>
    Private Class ModuleLinesUpdate
        Public ModuleDataSet As DataSet
        Public Adapters As Dictionary(Of String, SqlDataAdapter)
        Public Holder As ModuleTransactionHolder

        Public Sub New(other As ModuleLinesUpdate)
            If other IsNot Nothing Then
                Me.ModuleDataSet = other.ModuleDataSet
                Me.Adapters = other.Adapters
            End If
        End Sub

        ''' <summary>
        ''' A row must match both CodModulo and AttributeId. An entry with no matching row is
        ''' skipped rather than added.
        ''' </summary>
        Friend Sub UpdateModuleLine(a As Attribute.[Module])
            Dim filtro As String = String.Format("CodModulo='{0}' and CodAtributo={1}", a.CodModulo, a.AttributeId)
            Dim isNew As Boolean = ModuleDataSet.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows).Length = 0
            Dim row As DataRow = Nothing
            If Not isNew Then
                row = ModuleDataSet.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0)
                row("CodModulo") = a.CodModulo
                row("Ordem") = BUtils.ACNullableInt(a.Order)
                ' Fixo goes through ACNullableBool here, while WriteModuleLine writes it directly.
                row("Fixo") = BUtils.ACNullableBool(a.Fixo)
                ModuleDataSet.Tables(TableName_Module).Select(filtro, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = row.ItemArray
            End If
        End Sub

        Friend Sub SetAdapterTransaction(k As String)
            DBHelper.SetDataAdapterTransaction(Me.Adapters.Item(k), Me.Holder.Transaction)
        End Sub
    End Class

    ''' <summary>
    ''' A transaction holder used only by ModuleLinesUpdate, kept apart from TransactionHolder.
    ''' </summary>
    Private Class ModuleTransactionHolder
        Public Transaction As SqlTransaction

        Public Sub New(other As ModuleTransactionHolder)
            If other IsNot Nothing Then
                Me.Transaction = other.Transaction
            End If
        End Sub
    End Class

#End Region

#End Region

End Class
