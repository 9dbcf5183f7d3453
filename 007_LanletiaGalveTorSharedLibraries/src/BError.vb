' Collects validation errors, warnings, success messages and changed-record IDs for one operation
' in an in-memory DataSet with Errors, Args and Metadata tables. SetError adds an Errors row with
' a per-table number and returns that number; SetArgs attaches arguments to it, and SetID or
' RegistaIDEspecifico append Metadata rows for affected records. The validation helpers test a
' value, record a resource-based message with its arguments, and report the outcome. HasErrors,
' GetErrorsAsStructure and GetErrorMessage read the same tables, and Merge folds in another
' instance's tables and exceptions. Every entry is also sent to the shared logger, and logging
' failures are swallowed.
Imports Lanletia.GalveTor.Shared.Libraries.Logs
Imports Lanletia.GalveTor.Shared.Libraries.Models
Imports Lanletia.GalveTor.Shared.Libraries.Interfaces

''' <summary>
''' Manages error messages
''' </summary>
Public Class BError
    Implements IDisposable


    ''' <summary>
    ''' Holds the three tables built by InicializeDataSet. Every instance method reads or writes
    ''' this dataset, GetErrors and GetDSet hand out this same object rather than a copy, and
    ''' Dispose releases it.
    ''' </summary>
    Protected myDataSet As DataSet

    ''' <summary>
    ''' Filled by the instance SetError(ex) and by Merge(BError). HasErrors and the type-filtered
    ''' queries read only the dataset, never this list.
    ''' </summary>
    Public Property Excecoes As New List(Of Exception)()


    ''' <summary>
    ''' The numeric values are stored in the Type column and matched by Select filters such as
    ''' "Type=1". Renumbering a member would therefore mismatch rows already held or merged in from
    ''' another instance.
    ''' </summary>
    Public Enum enumErrorType
        System = 0
        Validate = 1
        Warning = 2
        Success = 3
        Version = 4
        LogChanged = 5
        Question = 6
        Audit = 7
        SQLException = 8
        ''' <summary>Information for the user, neither an error nor a success (shown with the information icon).</summary>
        Information = 9
    End Enum

    ''' <summary>
    ''' Kind of each Args row. Translatable holds a key such as a field name, Value holds literal
    ''' text, and DateValue holds a DateTime that GetErrorsAsStructure formats with
    ''' BCulture.GetDate.
    ''' </summary>
    Public Enum enumArgType
        Translatable = 0
        Value = 1
        DateValue = 2
    End Enum

    Public Enum enumFieldWarning
        Mandatory = 0
        HasError = 1
        MandatoryOK = 2
        NoErrors = 3
    End Enum

    ''' <summary>
    ''' Chooses which record message SetSuccess records and which of the texts "Created", "Updated"
    ''' or "Deleted" SetID stores in the Metadata table.
    ''' </summary>
    Public Enum enumOperSuccess
        CreatedRecord
        EditedRecord
        DeletedRecord
    End Enum

    ''' <summary>
    ''' Each constructor builds and initialises its own dataset before anything is written, because
    ''' SetArgs and all the readers look tables up by name.
    ''' </summary>
    Public Sub New()
        Me.myDataSet = New DataSet()
        InicializeDataSet(Me.myDataSet)
    End Sub

    ''' <summary>
    ''' Records the text at once as a Validate entry. It is stored as given and is not looked up as
    ''' a resource key.
    ''' </summary>
    Public Sub New(ByVal err As String)
        Me.myDataSet = New DataSet()

        InicializeDataSet(Me.myDataSet)

        SetError(Me.myDataSet, err, enumErrorType.Validate)

    End Sub


    ''' <summary>
    ''' Goes through the instance SetError(ex), so the exception is classified, logged and also
    ''' appended to Excecoes.
    ''' </summary>
    Sub New(ByVal ex As Exception)
        Me.myDataSet = New DataSet()

        InicializeDataSet(Me.myDataSet)

        SetError(ex)

    End Sub

    ''' <summary>
    ''' Acede ao conteudo de erros do tipo dataset
    ''' </summary>
    Public ReadOnly Property GetDSet() As DataSet
        Get
            Return Me.myDataSet
        End Get
    End Property

    ''' <summary>
    ''' Inicializa a estrutura do DataSet
    ''' </summary>
    Protected Shared Sub InicializeDataSet(ByRef dSet As DataSet)
        ' One Guid per call becomes the default Identifier of both new Errors and Args rows, so
        ' rows written into one dataset share it. After a Merge, GetErrorsAsStructure pairs
        ' arguments with errors by ErrorID plus Identifier, which keeps error 1 of one instance
        ' apart from error 1 of another.
        Dim Identifier As Guid = Guid.NewGuid()

        ' Each table is created only when absent. Calling this again, as SetError does on every
        ' call, keeps existing rows and the first Identifier default, and rebuilds an Args table
        ' that GetErrors dropped.
        If Not dSet.Tables.Contains("Errors") Then
            dSet.Tables.Add("Errors")
            With dSet.Tables("Errors")
                .Columns.Add("ID", GetType(Integer))
                .Columns.Add("Identifier", GetType(Guid))
                .Columns.Item("Identifier").DefaultValue = Identifier
                .Columns.Add("Type", GetType(enumErrorType))
                .Columns.Add("Descr", GetType(String))
                .Columns.Add("LogEntry", GetType(Exception))
            End With
        End If

        If Not dSet.Tables.Contains("Args") Then
            dSet.Tables.Add("Args")
            With dSet.Tables("Args")
                .Columns.Add("ErrorID", GetType(Integer))
                .Columns.Add("Identifier", GetType(Guid))
                .Columns.Item("Identifier").DefaultValue = Identifier
                .Columns.Add("Arg", GetType(String))
                .Columns.Add("Type", GetType(enumArgType))
            End With
        End If

        ' Metadata holds one row per affected record, written by RegistaIDEspecifico and read by
        ' GetID, GetIDs, GetRegistosAlterados and HasID. It has no Identifier column.
        If Not dSet.Tables.Contains("Metadata") Then
            dSet.Tables.Add("Metadata")
            dSet.Tables.Item("Metadata").Columns.Add("ID", GetType(String))
            dSet.Tables.Item("Metadata").Columns.Add("Descricao", GetType(String))
            dSet.Tables.Item("Metadata").Columns.Add("Operacao", GetType(String))
            dSet.Tables.Item("Metadata").Columns.Add("IDModulo", GetType(Integer))
            dSet.Tables.Item("Metadata").Columns.Add("ParEntrada", GetType(String))
        End If

    End Sub

    ''' <summary>
    ''' Indica que é necessário preencher os controlos de versões
    ''' </summary>
    Sub setVersionControlUnfilled()
        ' Stored with the Version type, which the parameterless HasErrors counts as an error. The
        ' description is this literal key, not a resolved resource string.
        SetError(Me.myDataSet, "VersionControlUnfilled", enumErrorType.Version)
    End Sub

    ''' <summary>
    ''' Sets the undefined version error
    ''' </summary>
    Sub setVersionUndefined()
        ' Unlike the other version marker, this one is recorded as Validate, so it appears when
        ' GetErrorsAsStructure is asked for its default type.
        SetError(Me.myDataSet, "VersionUndefined", enumErrorType.Validate)
    End Sub


    Sub setAuditControlUnfilled()
        ' Audit entries make HasErrors true, but GetErrorsAsStructure lists them only when asked
        ' for the Audit type.
        Me.SetError(Me.myDataSet, "AuditControlUnfilled", enumErrorType.Audit)
    End Sub

    ''' <summary>
    ''' Define o erro de Pesquisa com Insucesso
    ''' </summary>
    Sub SetUnsuccessfulSearch()
        ' This setter and those that follow store already resolved texts from the Errors resource
        ' class. All use the Validate type except SetLogChangedError, which uses LogChanged.
        SetError(Me.myDataSet, My.Resources.Errors.ErrPesqInsucesso, enumErrorType.Validate)
    End Sub

    ''' <summary>
    ''' Define o erro de falta de permissão para a operação "NewRecord"
    ''' </summary>
    Sub SetAllowNewError()
        SetError(Me.myDataSet, My.Resources.Errors.ErrAllowNew, enumErrorType.Validate)
    End Sub

    ''' <summary>
    ''' Define que o utilizador tenta gravar um registo que não tem permissão de escrita.
    ''' </summary>
    Sub SetAllowUpdateError()
        SetError(Me.myDataSet, My.Resources.Errors.ErrAllowUpdate, enumErrorType.Validate)
    End Sub

    ''' <summary>
    ''' Define o erro de falta de permissão para a operação "DeleteRecord"
    ''' </summary>
    Sub SetAllowRemoveError()
        SetError(Me.myDataSet, My.Resources.Errors.ErrAllowRemove, enumErrorType.Validate)
    End Sub

    ''' <summary>
    ''' Set LogChangedError
    ''' </summary>
    Sub SetLogChangedError()
        SetError(Me.myDataSet, My.Resources.Errors.ErrRegistoAltOutroUt, enumErrorType.LogChanged)
    End Sub

    ''' <summary>
    ''' Set NoList
    ''' </summary>
    Sub SetNoListDefined()
        SetError(Me.myDataSet, My.Resources.Errors.ErrNoList, enumErrorType.Validate)
    End Sub

    ''' <summary>
    ''' Set Config Lista Inválido
    ''' </summary>
    Sub SetConfigListError()
        SetError(Me.myDataSet, My.Resources.Errors.ErrConfigList, enumErrorType.Validate)
    End Sub


    ''' <summary>
    ''' Adds an error subset to the dataset
    ''' </summary>
    Overloads Sub Merge(ByVal dSet As DataSet)
        ' DataSet.Merge appends the source rows into the matching tables. Excecoes is not touched
        ' by this overload, so only the BError overload carries exceptions across.
        Me.myDataSet.Merge(dSet)
    End Sub

    Overloads Sub Merge(ByVal myError As BError)
        ' Merged rows keep their own Identifier, so their arguments can still be found after the
        ' merge. The source's exceptions are appended to Excecoes after its tables are merged.
        Me.myDataSet.Merge(myError.GetDSet)
        Me.Excecoes.AddRange(myError.Excecoes)
    End Sub

    ''' <summary>
    ''' Define the ID that caused the error.
    ''' </summary>
    Sub SetID(ByVal id As String)
        ' The instance SetID overloads forward to the Shared versions with this object's dataset.
        ' When no operation is given, the Operacao column stays empty.
        SetID(Me.myDataSet, id)
    End Sub

    ''' <summary>
    ''' Define o ID and adiciona informação á descrição combinando com o parametro operation
    ''' </summary>
    Sub SetID(ByVal id As String, ByVal operacao As Nullable(Of enumOperSuccess))
        SetID(Me.myDataSet, id, Nothing, operacao)
    End Sub

    Sub SetID(ByVal id As String, ByVal descricao As String, ByVal operacao As Nullable(Of enumOperSuccess))
        SetID(Me.myDataSet, id, descricao, operacao)
    End Sub

    ''' <summary>
    ''' Takes the operation as free text and stores it as is, whereas SetID first maps the enum to
    ''' "Created", "Updated" or "Deleted".
    ''' </summary>
    Sub RegistaIDEspecifico(ByVal id As String, ByVal descricao As String, ByVal operacao As String)
        RegistaIDEspecifico(Me.myDataSet, id, descricao, operacao)
    End Sub

    ''' <summary>
    ''' Set message for records created y OperSuccess 0 ou edited 1 with  message id
    ''' </summary>
    Sub SetSuccess(ByVal operacao As enumOperSuccess, ByVal idsCriados As List(Of String), ByVal idsEditados As List(Of String))
        ' Writes one Success row per non-empty list, each with a single Value argument holding the
        ' joined IDs. For example, created IDs ["7","9"] give ErrRegCriado with the argument "7,
        ' 9". Empty or Nothing lists add nothing, so two empty lists record no message.
        Dim id As Integer
        If idsCriados IsNot Nothing AndAlso idsCriados.Count > 0 Then
            id = SetError(Me.myDataSet, My.Resources.Errors.ErrRegCriado, enumErrorType.Success)
            SetArgs(id, String.Join(", ", idsCriados), enumArgType.Value)
        End If
        If idsEditados IsNot Nothing AndAlso idsEditados.Count > 0 Then
            id = SetError(Me.myDataSet, My.Resources.Errors.ErrRegAlterado, enumErrorType.Success)
            SetArgs(id, String.Join(", ", idsEditados), enumArgType.Value)
        End If
    End Sub

    ''' <summary>
    ''' Set message for records created 0 ed edited 1 with  message id
    ''' </summary>
    Sub SetSuccess(ByVal operSuccess As enumOperSuccess, ByVal id As Object)
        ' An operSuccess outside the three members matches no Case, so a row is still added but
        ' with an empty description.
        Dim shortResource As String = String.Empty

        Select Case operSuccess
            Case enumOperSuccess.CreatedRecord
                shortResource = My.Resources.Errors.ErrRegCriado
            Case enumOperSuccess.EditedRecord
                shortResource = My.Resources.Errors.ErrRegAlterado
            Case enumOperSuccess.DeletedRecord
                shortResource = My.Resources.Errors.ErrRegApagado
        End Select

        ' SetError returns the new row's number, which becomes the argument's ErrorID. CType turns
        ' the id object into its string form.
        SetArgs(SetError(Me.myDataSet, shortResource, enumErrorType.Success), CType(id, String), enumArgType.Value)

    End Sub

    Sub SetSuccess(ByVal operSuccess As enumOperSuccess)
        Dim shortResource As String = String.Empty

        Select Case operSuccess
            Case enumOperSuccess.CreatedRecord
                shortResource = My.Resources.Errors.ErrRegCriadoSemID
            Case enumOperSuccess.EditedRecord
                shortResource = My.Resources.Errors.ErrRegAlteradoSemID
            Case enumOperSuccess.DeletedRecord
                shortResource = My.Resources.Errors.ErrRegApagadoSemID
        End Select

        ' The SemID resource variants are for results with no record identifier, so no argument
        ' row is added.
        SetError(Me.myDataSet, shortResource, enumErrorType.Success)

    End Sub

    ''' <summary>
    ''' Defines an argument to an ERROR.
    ''' </summary>
    Sub SetArgs(ByVal errorId As Integer, ByVal arg As String, ByVal type As enumArgType)
        ' No Identifier is set here, so the column default from InicializeDataSet applies. errorId
        ' must be a number returned by SetError for the argument to be found later, and the order
        ' of calls decides the order in which arguments are stored.
        Dim dRow As DataRow = Me.myDataSet.Tables("Args").NewRow()

        With dRow
            .Item("ErrorID") = errorId
            .Item("Arg") = arg
            .Item("Type") = type
        End With

        Me.myDataSet.Tables("Args").Rows.Add(dRow)
    End Sub

    ''' <summary>
    ''' Gets current error log as a dataset
    ''' </summary>
    Function GetErrors() As DataSet
        ' Drops Args only when there are no Errors rows, so the returned set then holds just
        ' Errors and Metadata. The result is the live internal dataset, not a copy.
        If Me.myDataSet.Tables("Errors").Rows.Count = 0 AndAlso Me.myDataSet.Tables.Contains("Args") Then
            'If no errors, and Args table exists, remove it.
            Me.myDataSet.Tables.Remove("Args")
        End If

        Return Me.myDataSet
    End Function

    Function GetErrorsExt() As BError
        If Me.myDataSet.Tables("Errors").Rows.Count = 0 AndAlso Me.myDataSet.Tables.Contains("Args") Then
            'If no errors, and Args table exists, remove it.
            Me.myDataSet.Tables.Remove("Args")
        End If

        ' Returns Nothing when only non-error entries such as Success or Warning exist, so callers
        ' can test the result for Nothing.
        If Me.HasErrors() Then
            Return Me
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Verifies if errorlog has system errors
    ''' </summary>
    ReadOnly Property HasSystemError() As Boolean
        Get
            ' Looks for at least one row of type System (0). GetErrorsAsStructure uses this to
            ' hide detailed texts behind a generic message.
            If Me.myDataSet.Tables.Contains("Errors") AndAlso Me.myDataSet.Tables("Errors").Rows.Count > 0 Then
                If Me.myDataSet.Tables("Errors").Select("Type=" & CType(enumErrorType.System, String)).Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Verifies if errorlog has entries
    ''' </summary>
    Function HasErrors() As Boolean
        Return HasErrors(GetDSet())
    End Function


    ''' <summary>
    ''' Verifies if the error log has entries for the specific type of error
    ''' </summary>
    ''' <remarks>Does not check Excecoes list</remarks>
    Public Function HasErrors(ByVal type As enumErrorType) As Boolean
        ' Unlike the parameterless overload, this one can test any type, Success and Warning
        ' included.
        If myDataSet.Tables.Contains("Errors") Then
            If myDataSet.Tables("Errors").Select("Type=" & CType(type, String)).Length > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Verifies if errorlog has no entries
    ''' </summary>
    ReadOnly Property HasNoErrors() As Boolean
        Get
            Return Not HasErrors()
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of error entries
    ''' </summary>
    ReadOnly Property Count() As Integer
        Get
            ' Counts rows of every type, success and warning entries included, so it can be above
            ' zero while HasErrors is False.
            Return Me.myDataSet.Tables("Errors").Rows.Count()
        End Get
    End Property

    ''' <summary>
    ''' Returns all error entries of a specific type separated by newline char
    ''' </summary>
    Public Function GetErrorsAsString(Optional errorType As enumErrorType = enumErrorType.Validate) As String
        ' An empty list gives an empty string, which is what GetErrorMessage reports for a
        ' category with no entries.
        Return String.Join(vbCrLf, GetErrorsAsList(errorType))
    End Function

    ''' <summary>
    ''' Returns all error entries of a specific type in a structure more easily converted to json/xml
    ''' </summary>
    Public Function GetErrorsAsStructure(Optional errorType As enumErrorType = enumErrorType.Validate) As List(Of Models.Error)
        Dim items As New List(Of Models.Error)()

        ' Anything thrown while building the list is caught at the end and replaced by the single
        ' ErrInterno message.
        Try
            ' If has other than system
            ' otherwise, clear it and add a generic error message 
            If Not HasSystemError Then

                ' Rows are read only when one of these types exists. An instance holding only
                ' Version, SQLException or Information rows therefore yields an empty list for
                ' every requested type.
                If HasErrors(enumErrorType.Validate) OrElse HasErrors(enumErrorType.Warning) OrElse HasErrors(enumErrorType.Success) OrElse HasErrors(enumErrorType.Question) _
                        OrElse HasErrors(enumErrorType.LogChanged) OrElse HasErrors(enumErrorType.Audit) Then

                    ' Only the requested type is listed, even though the gate above checks several
                    ' types.
                    Dim rows = Me.myDataSet.Tables("Errors").Select($"Type={CInt(errorType)}")

                    For Each row As DataRow In rows
                        Dim args As New List(Of Models.ErrorArgument)

                        ' Arguments are matched on both the error's number and its Identifier, as
                        ' in "ErrorID=2 and Identifier='<guid>'", because a merged dataset can
                        ' hold several rows numbered 2.
                        Dim filter As String = "ErrorID=" & row.Item("ID") & " and Identifier='" & CType(row.Item("Identifier"), Guid).ToString() & "'"

                        Dim argRow As DataRow() = Me.myDataSet.Tables("Args").Select(filter)

                        For Each argItem As DataRow In argRow
                            ' DateValue arguments are converted to DateTime and formatted through
                            ' BCulture.GetDate. Other kinds pass through unchanged with their kind
                            ' attached.
                            If CType(argItem.Item("Type"), Integer) = enumArgType.DateValue Then
                                args.Add(New Models.ErrorArgument(BCulture.GetDate(CType(argItem.Item("Arg"), DateTime)), CType(argItem.Item("Type"), enumArgType)))
                            Else
                                args.Add(New Models.ErrorArgument(argItem.Item("Arg"), CType(argItem.Item("Type"), enumArgType)))
                            End If
                        Next

                        Dim error_description As String

                        Dim bDescOK As Boolean = True
                        Try
                            row.Item("Descr").ToString()
                        Catch ex As Exception
                            bDescOK = False
                        End Try

                        If bDescOK AndAlso row.Item("Descr").ToString() IsNot Nothing Then
                            error_description = CType(row.Item("Descr"), String)
                        ElseIf BResourceManager.GetString(row.Item("Descr").ToString()) IsNot Nothing Then
                            error_description = BResourceManager.GetString(row.Item("Descr").ToString())
                        Else
                            error_description = row.Item("Descr").ToString()
                        End If

                        ' If building the entry with its arguments throws, the entry is still
                        ' kept, without arguments.
                        Try
                            items.Add(New Models.Error(error_description, args))
                        Catch ex As Exception
                            items.Add(New Models.Error(error_description))
                        End Try
                    Next row

                End If
            Else
                ' A System row hides every other entry. Requests for Validate or System get the
                ' raw system texts when a debugger is attached, and otherwise the single
                ' ErrInterno resource message. Requests for any other type get an empty list.
                items.Clear()

                If errorType = enumErrorType.Validate OrElse errorType = enumErrorType.System Then
                    If Debugger.IsAttached Then
                        Dim rows = Me.myDataSet.Tables("Errors").Select($"Type={CInt(enumErrorType.System)}")

                        For Each row As DataRow In rows
                            items.Add(New Models.Error(row.Item("Descr")))
                        Next row
                    Else
                        items.Add(New Models.Error(BResourceManager.GetString("ErrInterno")))
                    End If
                End If
            End If
        Catch ex As Exception
            items.Clear()
            items.Add(New Models.Error(BResourceManager.GetString("ErrInterno")))
        End Try
        Return items
    End Function

    ''' <summary>
    ''' Returns all error entries of a specific type in a string list
    ''' </summary>
    Public Function GetErrorsAsList(Optional errorType As enumErrorType = enumErrorType.Validate) As List(Of String)
        ' Each entry is flattened by its own GetErrorAsString, so this list follows the same
        ' System masking as GetErrorsAsStructure.
        Return GetErrorsAsStructure(errorType).Select(Function(x) x.GetErrorAsString()).ToList()
    End Function

    ''' <summary>
    ''' Returns only the errors of a given type
    ''' </summary>
    Public Function GetErrosDoTipo(tipoErro As enumErrorType) As DataSet
        ' Works on a copy so this instance is unchanged. Rows of other types are only marked
        ' Deleted, so Select and the default view skip them while Rows.Count still includes them
        ' until AcceptChanges.
        Dim dSErroTipoEspecifico As New DataSet()

        Dim dSCopia As DataSet = Me.myDataSet.Copy()

        Dim listaErrosOUTROTipo = dSCopia.Tables("Errors").Select($"Type <> {BUtils.ACInt(tipoErro)}").ToList()

        listaErrosOUTROTipo.ForEach(Sub(dr)
                                        dr.Delete()
                                    End Sub)
        Return dSCopia
    End Function


#Region "Error Message"

    ''' <summary>
    ''' Returns a simple error message that will be part of a response.
    ''' </summary>
    Public Overridable Function GetErrorMessage() As ErrorMessage
        ' Errors holds only Validate texts, while HasErrors reflects every error-like type. An
        ' instance holding only a Version row therefore reports HasErrors True with an empty
        ' Errors string. Id is the Metadata IDs joined by commas.
        Return New ErrorMessage() With {
            .HasErrors = HasErrors(),
            .Successes = GetErrorsAsString(enumErrorType.Success),
            .Warnings = GetErrorsAsString(enumErrorType.Warning),
            .Errors = GetErrorsAsString(enumErrorType.Validate),
            .Id = String.Join(",", GetIDs())
        }
    End Function

#End Region

#Region "With datasets"

    ''' <summary>
    ''' Defines the ID of the record/record that was created/edited.
    ''' </summary>
    Public Shared Sub SetID(ByRef dset As DataSet, ByVal id As String)
        ' Passing Nothing for both description and operation leaves those columns empty in the
        ' Metadata row.
        SetID(dset, id, Nothing, Nothing)
    End Sub

    Shared Sub SetID(ByRef dset As DataSet, ByVal id As String, ByVal operacao As Nullable(Of enumOperSuccess))
        SetID(dset, id, Nothing, operacao)
    End Sub

    Public Shared Sub SetID(ByRef dset As DataSet, ByVal id As String, ByVal descricao As String, ByVal operacao As Nullable(Of enumOperSuccess))

        Dim opcao As String = Nothing

        ' A Nothing operation matches no Case and leaves opcao Nothing. Otherwise the enum becomes
        ' the same text that ErrorMessage.Registo.MapeiaOperacaoBD reads back.
        Select Case operacao
            Case enumOperSuccess.CreatedRecord
                opcao = "Created"
            Case enumOperSuccess.EditedRecord
                opcao = "Updated"
            Case enumOperSuccess.DeletedRecord
                opcao = "Deleted"
        End Select

        RegistaIDEspecifico(dset, id, descricao, opcao)
    End Sub

    Public Shared Sub RegistaIDEspecifico(ByRef dset As DataSet, ByVal id As String, ByVal descricao As String, ByVal operacao As String)
        ' Initialises first, so a dataset from elsewhere gains the Metadata table before the row
        ' is added. The four values fill ID, Descricao, Operacao and IDModulo, and ParEntrada
        ' stays empty.
        InicializeDataSet(dset)
        Dim metaRow() As Object = New Object() {BUtils.ACStr(id), BUtils.ACStr(descricao), BUtils.ACStr(operacao), Nothing}
        dset.Tables("Metadata").Rows.Add(metaRow)
    End Sub

    ''' <summary>
    ''' Returns the ID. Empty if none has been defined.
    ''' </summary>
    Public Shared Function GetID(ByVal dset As DataSet) As String
        ' Each Metadata row overwrites ID, so the last row added wins; for example, IDs "5" then
        ' "8" give "8". With no table or no rows the result is an empty string.
        Dim ID As String = String.Empty

        Dim row As DataRow

        If dset.Tables.Contains("Metadata") Then

            For Each row In dset.Tables("Metadata").Rows
                ID = CType(row.Item("ID"), String)
            Next
        End If

        Return ID
    End Function

    ''' <summary>
    ''' Returns the defined ID, empty if none has been defined
    ''' </summary>
    Public Function GetID() As String
        Return GetID(myDataSet)
    End Function

    ''' <summary>
    ''' Returns a list of strings with the IDs
    ''' </summary>
    Public Function GetIDs() As List(Of String)
        ' Returns every ID in row order; GetErrorMessage joins them, for example "5,8".
        Dim ids As New List(Of String)()
        Dim row As DataRow

        If myDataSet.Tables.Contains("Metadata") Then

            For Each row In myDataSet.Tables("Metadata").Rows
                ids.Add(CType(row.Item("ID"), String))
            Next
        End If

        Return ids
    End Function

    Public Function GetRegistosAlterados() As List(Of RegistoAlterados)
        Dim registosAlter As New List(Of RegistoAlterados)()
        Dim row As DataRow

        If myDataSet.Tables.Contains("Metadata") Then

            For Each row In myDataSet.Tables("Metadata").Rows
                ' Each Metadata row becomes one RegistoAlterados, with its columns read through
                ' the BUtils converters into the nullable fields.
                registosAlter.Add(New RegistoAlterados(BUtils.ACStr(row.Item("ID")),
                                                       BUtils.ACStrNullable(row.Item("Descricao")),
                                                       BUtils.ACIntNullable(row.Item("Operacao")),
                                                       BUtils.ACIntNullable(row.Item("IDModulo")),
                                                       BUtils.ACStrNullable(row.Item("ParEntrada"))))
            Next
        End If

        Return registosAlter
    End Function

    ''' <summary>
    ''' Tells if an ID has been set.
    ''' </summary>
    Public Shared ReadOnly Property HasID(ByVal dset As DataSet) As Boolean
        Get
            ' A Nothing dataset, a missing Metadata table and an empty one all give False.
            If Not dset Is Nothing Then
                If dset.Tables.Contains("Metadata") Then
                    If dset.Tables("Metadata").Rows.Count() > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property

#End Region

#Region "Log Messages"

    ''' <summary>
    ''' Logs the string passed as argument as a system error
    ''' </summary>
    Shared Sub LogSystemError(ByVal descr As String)
        ' These Shared entry points write straight to the logger and add no row to any dataset.
        LogError(descr)
    End Sub

    ''' <summary>
    ''' Logs the exception passed as argument as a system error
    ''' </summary>
    Shared Sub LogSystemError(ByVal ex As Exception)
        LogError(ex)
    End Sub

#Region "With dataset"

    Public Sub SetError(ByVal ex As Exception)
        SetError(Me.myDataSet, ex)
        Me.Excecoes.Add(ex)
    End Sub
    ''' <summary>
    ''' The default type is Validate, and the returned number is what SetArgs needs.
    ''' </summary>
    Public Function SetError(ByVal descr As String, Optional ByVal type As enumErrorType = enumErrorType.Validate) As Integer
        Return SetError(Me.myDataSet, descr, type)
    End Function

    Public Shared Function SetError(ByRef dset As DataSet, ByVal descr As String, ByVal type As enumErrorType) As Integer
        ' A Nothing description adds no row and returns 0, a number no row carries because
        ' numbering starts at 1.
        If Not descr Is Nothing Then
            InicializeDataSet(dset)
            Dim drow As DataRow = dset.Tables("Errors").NewRow()
            ' Numbers are Rows.Count + 1, so with two rows the next is 3. The count includes
            ' merged rows, so each new number exceeds every earlier one sharing this dataset's
            ' Identifier.
            drow.Item("ID") = dset.Tables("Errors").Rows.Count() + 1
            drow.Item("Type") = type
            drow.Item("Descr") = descr

            dset.Tables("Errors").Rows.Add(drow)

            ' Only System entries go to the error log. Every other type, Validate and Warning
            ' included, is logged at Success level.
            If (type = enumErrorType.System) Then
                LogError(descr)
            Else
                LogSuccess(descr)
            End If

            Return CType(drow.Item("ID"), Integer)
        Else
            Return 0
        End If

    End Function

    Public Shared Function SetError(ByRef dset As DataSet, ByVal ex As Exception) As Integer
        InicializeDataSet(dset)
        Dim drow As DataRow = dset.Tables("Errors").NewRow()
        drow.Item("ID") = dset.Tables("Errors").Rows.Count() + 1
        ' SQL validation exceptions become ordinary Validate messages without a LogEntry, so they
        ' reach the user and do not trigger System masking. Other SQL exceptions get their own
        ' type and keep the exception object.
        If IsSQLValidationException(ex) Then
            drow.Item("Type") = enumErrorType.Validate
        ElseIf TypeOf ex Is Microsoft.Data.SqlClient.SqlException Then
            drow.Item("Type") = enumErrorType.SQLException
            drow.Item("LogEntry") = ex
        Else
            drow.Item("Type") = enumErrorType.System
            drow.Item("LogEntry") = ex
        End If
        ' The exception's Message becomes the description, and the exception is logged whatever
        ' type was chosen.
        drow.Item("Descr") = ex.Message

        dset.Tables("Errors").Rows.Add(drow)

        LogError(ex)

        Return CType(drow.Item("ID"), Integer)
    End Function

    Public Shared Function IsSQLValidationException(ex As Exception) As Boolean
        ' Severity class 16 together with state 1 is the combination treated here as a user-facing
        ' validation message raised from SQL.
        Return TypeOf ex Is Microsoft.Data.SqlClient.SqlException AndAlso CType(ex, Microsoft.Data.SqlClient.SqlException).Class = 16 AndAlso CType(ex, Microsoft.Data.SqlClient.SqlException).State = 1
    End Function

    Public Shared ReadOnly Property HasSystemError(ByVal dset As DataSet) As Boolean
        Get
            ' Same test as the instance property, but on a dataset passed in.
            If dset.Tables.Contains("Errors") AndAlso dset.Tables("Errors").Rows.Count > 0 Then
                If dset.Tables("Errors").Select("Type=" & CType(enumErrorType.System, String)).Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property

    Public Shared Function HasErrors(ByVal dset As DataSet) As Boolean
        If dset.Tables.Contains("Errors") Then
            ' Row types are compared as integers against this set. Warning, Success, Question and
            ' Information are left out, so a dataset holding only success messages reports no
            ' errors.
            If dset.Tables("Errors").AsEnumerable().Any(Function(row) _
                                                                    {CInt(enumErrorType.System),
                                                                     CInt(enumErrorType.Validate),
                                                                     CInt(enumErrorType.Version),
                                                                     CInt(enumErrorType.LogChanged),
                                                                     CInt(enumErrorType.Audit),
                                                                     CInt(enumErrorType.SQLException)}.Contains(row.Field(Of Integer)("Type"))) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    Public Shared Function HasErrors(ByVal dset As DataSet, ByVal type As enumErrorType) As Boolean
        If dset.Tables.Contains("Errors") Then
            If dset.Tables("Errors").Select("Type=" & CType(type, String)).Length > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Shared ReadOnly Property HasNoErrors(ByVal dset As DataSet) As Boolean
        Get
            Return Not HasErrors(dset)
        End Get
    End Property

    Public Shared ReadOnly Property HasWarnings(ByVal dset As DataSet) As Boolean
        Get
            If dset.Tables.Contains("Errors") Then
                If dset.Tables("Errors").Select("Type=" & CType(enumErrorType.Warning, String)).Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property

    Public Shared Sub SetUnsuccessfulSearch(ByRef dset As DataSet)
        InicializeDataSet(dset)
        SetError(dset, My.Resources.Errors.ErrPesqInsucesso, enumErrorType.Validate)
    End Sub

    Public Shared Sub SetLogChangedError(ByRef dset As DataSet)
        InicializeDataSet(dset)
        SetError(dset, My.Resources.Errors.ErrRegistoAltOutroUt, enumErrorType.LogChanged)
    End Sub

#End Region

    ''' <summary>
    ''' Each logging helper swallows any exception from the logger, so a logging failure never
    ''' interrupts validation or data work.
    ''' </summary>
    Public Shared Sub LogInfo(message As String)
        Try
            Logs.Logger.Instance.Log(message, Logger.LogType.Info)
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub LogDebug(message As String)
        Try
            Logs.Logger.Instance.Log(message, Logger.LogType.Debug)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub LogSuccess(ByVal descr As String)
        Try
            Logs.Logger.Instance.Log(descr, Logger.LogType.Success)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub LogError(ByVal ex As Exception)
        Try
            ' Inner exceptions are logged first through recursion, so the deepest cause appears
            ' before the outer one. A chain of three exceptions gives three entries, innermost
            ' first.
            If ex.InnerException IsNot Nothing Then
                LogError(ex.InnerException)
            End If
            Logs.Logger.Instance.Log(ex)
        Catch ex1 As Exception
        End Try
    End Sub

    Private Shared Sub LogError(ByVal descr As String)
        Try
            Logs.Logger.Instance.Log(descr)
        Catch ex1 As Exception
        End Try
    End Sub

    Public Shared Sub LogWarn(ByVal descr As String)
        Try
            Logs.Logger.Instance.Log(descr, Logger.LogType.Warn)
        Catch ex1 As Exception
        End Try
    End Sub
#End Region

#Region "Atributes Validation"
    ''' <summary>
    ''' Validates a mandatory character string.
    ''' </summary>
    ''' <returns>true if there's an error, false if ok.</returns>
    ''' <remarks>This function will test for the value sent as an argument, but typically they'll be an empty string or zero.</remarks>
    Function ValidateCampoObrigatorio(ByVal keyField As String, ByVal field As Object, ByVal errorValue As Object) As Boolean

        ' errorValue decides what counts as missing, for example "" for text or 0 for numbers.
        ' True means an error was recorded.
        If field = errorValue Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Set Campo Inválido
    ''' </summary>
    Function ValidateCampoInvalido(keyField As String) As Boolean
        ' Always records ErrCampoInvalido for the key and returns True. It is meant for callers
        ' that have already judged the value invalid themselves.
        Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoInvalido, enumErrorType.Validate)
        Me.SetArgs(iError, keyField, enumArgType.Translatable)
        Return True
    End Function


    ''' <summary>
    ''' Checks for valid Postal Code
    ''' </summary>
    Function ValidaCodPostal(ByVal keyField As String, ByVal field As String) As Boolean
        ' Unlike most validators here, True means valid. The value must split on "-" into exactly
        ' two numeric parts of four and three characters. For example, "1234-567" passes, while
        ' "1234567" or "123-4567" record ErrCampoInvalido.
        Dim bOK As Boolean = False
        ' Tem que terem Mininos e Máximo de 4 por 3 digitos e ser numérico
        Dim arrStr() As String
        arrStr = Trim(field).Split("-")

        If arrStr.Length = 2 AndAlso IsNumeric(arrStr(0)) AndAlso IsNumeric(arrStr(1)) AndAlso arrStr(0).Length = 4 AndAlso arrStr(1).Length = 3 Then
            bOK = True
        End If

        If Not bOK Then
            Dim iError = Me.SetError(My.Resources.Errors.ErrCampoInvalido, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Checks for valid taxpayer ID
    ''' </summary>
    Public Function ValidaContrib(ByVal keyField As String, ByVal field As String) As Boolean
        ' True means valid, the opposite of most validators in this class. Any failed check
        ' records ErrCampoInvalido.
        Dim bOK As Boolean = False

        Dim sTrimField As String = Trim(field)
        Dim sFirstDigit As Char

        ' Tem que terem Mininos e Máximo de 9 digitos
        If sTrimField.Length = 9 Then
            sFirstDigit = sTrimField.Chars(0)

            'O sistema não admite números de contribuinte iniciados por 3, 4 ou 7
            If sFirstDigit.Equals("1"c) OrElse sFirstDigit.Equals("2"c) OrElse sFirstDigit.Equals("5"c) OrElse sFirstDigit.Equals("6"c) OrElse sFirstDigit.Equals("8"c) OrElse sFirstDigit.Equals("9"c) Then
                ' Aplica-se a fórmula ao campo para obtenção do último digito
                Dim ValidField As Integer = Val(sFirstDigit) * 9

                Dim index As Integer = 2

                ' After the first digit's weight of 9, the weights fall from 8 for the second
                ' digit to 2 for the eighth.
                While index <= 8
                    ValidField = ValidField + Val(sTrimField.Chars(index - 1)) * (10 - index)
                    index += 1
                End While

                ' Worked example for "123456789": 1×9+2×8+3×7+4×6+5×5+6×4+7×3+8×2 = 156, and 156
                ' mod 11 = 2. Then 11−2 = 9, which equals the ninth digit, so the value passes. A
                ' result of 10 or 11 counts as 0.
                ValidField = 11 - (ValidField Mod 11)

                If ValidField >= 10 Then
                    ValidField = 0
                End If

                ' Compara último digito com 9º digito do campo
                If ValidField = Val(sTrimField.Chars(8)) Then
                    bOK = True
                End If
            End If
        End If

        If Not bOK Then
            Dim iError = Me.SetError(My.Resources.Errors.ErrCampoInvalido, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Checks if a field is integer
    ''' </summary>
    Public Function ValidaCampoInteiro(keyfield As String, field As String) As Boolean

        Dim bError As Boolean = False

        ' Returns True on error. IsNumeric accepts any numeric text, so values such as "1.5" pass
        ' this check.
        If Not IsNumeric(field) Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoInt, enumErrorType.Validate)
            Me.SetArgs(iError, keyfield, enumArgType.Translatable)
            bError = True
        End If

        Return bError

    End Function

    ''' <summary>
    ''' Checks if two fields have the same value.
    ''' </summary>
    ''' <returns>True if the two fields are different or both empty when mandatory, False if there's no error</returns>
    Public Function ValidaCampoIgual(ByVal keyfield1 As String, ByVal field1 As String, ByVal keyfield2 As String, ByVal field2 As String, Optional ByVal mandatory As Boolean = False) As Boolean
        Dim bError As Boolean = False

        ' When not mandatory, only differing values are reported, so two empty values pass. When
        ' mandatory, two empty values give ErrCamposObrig and any other difference gives
        ' ErrCampoIgual; for example, "" and "x" give ErrCampoIgual. Both keys are attached as
        ' arguments, first key first.
        If Not mandatory AndAlso field1 <> field2 Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoIgual, enumErrorType.Validate)
            Me.SetArgs(iError, keyfield1, enumArgType.Translatable)
            Me.SetArgs(iError, keyfield2, enumArgType.Translatable)

            bError = True
        End If

        If mandatory Then
            If field1 = "" AndAlso field2 = "" Then
                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCamposObrig, enumErrorType.Validate)
                Me.SetArgs(iError, keyfield1, enumArgType.Translatable)
                Me.SetArgs(iError, keyfield2, enumArgType.Translatable)

                bError = True
            ElseIf field1 <> field2 Then
                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoIgual, enumErrorType.Validate)
                Me.SetArgs(iError, keyfield1, enumArgType.Translatable)
                Me.SetArgs(iError, keyfield2, enumArgType.Translatable)

                bError = True
            End If
        End If


        Return bError
    End Function


    ''' <summary>
    ''' Validates an email 
    ''' </summary>
    ''' <param name="domain">If only a certain domain is to be validated.</param>
    ''' <remarks>Also sets any eventual error state.</remarks>
    Public Function ValidaEmail(ByVal keyfield As String, ByRef field As String, Optional ByVal domain As String = Nothing, Optional ByVal mandatory As Boolean = False) As Boolean
        Dim name As String = "\w+([-+.']\w+)*"

        ' A supplied domain replaces the whole domain pattern and is appended as regex text after
        ' the name pattern.
        If (domain Is Nothing) Then domain = "@\w+([-.]\w+)*\.\w+([-.]\w+)*" 'allows any domain

        ' The caller's variable is rewritten, trimmed and lower-cased, even when no error is
        ' recorded.
        field = field.Trim().ToLower()

        If field = "" AndAlso mandatory <> False Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyfield, enumArgType.Translatable)
            Return True
        End If

        ' The format is checked only when mandatory, so a non-mandatory value returns False
        ' whatever it holds. IsMatch is not anchored, so a valid address anywhere inside the text
        ' is enough.
        If mandatory Then
            '  Confirmacao do Regex
            If Not System.Text.RegularExpressions.Regex.IsMatch(field, name & domain) Then
                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrEmailFormat, enumErrorType.Validate)
                Me.SetArgs(iError, keyfield, enumArgType.Translatable)
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Validates an email without setting the error state.
    ''' </summary>
    Public Function IsEmail(email As String) As Boolean
        Dim name As String = "\w+([-+.']\w+)*"
        Dim domain As String = "@\w+([-.]\w+)*\.\w+([-.]\w+)*"

        ' Uses the same patterns as ValidaEmail with any domain, records nothing, and here True
        ' means the text matched.
        email = email.Trim().ToLower()

        '  Confirmacao do Regex
        If Not Text.RegularExpressions.Regex.IsMatch(email, name & domain) Then

            Return False

        Else

            Return True

        End If

    End Function

    ''' <summary>
    ''' Validates IP address.
    ''' </summary>
    Public Function ValidaIP(ByVal keyfield As String, ByVal field As String) As Boolean
        Dim bOK As Boolean = False

        ' Returns True on error. The pattern accepts octets from 0 to 255 but is not anchored, so
        ' a matching dotted quad inside longer text is enough.
        If Not System.Text.RegularExpressions.Regex.IsMatch(field, "(((2[0-4]\d|25[0-5]|[01]?\d\d?)\.){3}(2[0-4]\d|25[0-5]|[01]?\d\d?))") Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrIPFormat, enumErrorType.Validate)
            Me.SetArgs(iError, keyfield, enumArgType.Translatable)

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Validates NUMBER type
    ''' </summary>
    ''' <param name="min">Defines the scope inferior range</param>
    ''' <param name="max">Defines the scope superior range</param>
    ''' <param name="mandatory">Defines if is mandatory, if its set True, the acceptsZero and has min params will be validated.</param>
    ''' <param name="acceptsZero">Will only be used if the field is mandatory.</param>
    ''' <param name="hasMin">Will only be validated if the field is not NULL and the field is not mandatory.</param>
    ''' <param name="hasMax">Will only be validated if the field is not NULL and the field is not mandatory.</param>
    ''' <returns>FALSE if the field is in the scope and TRUE if there's an error</returns>
    ''' <remarks>Also sets any eventual error state.</remarks>
    Public Function ValidateNumber(ByVal keyfield As String, ByVal field As Integer, Optional ByVal min As Integer = 0, Optional ByVal max As Integer = 0, Optional ByVal mandatory As Boolean = False, Optional ByVal acceptsZero As Boolean = False, Optional ByVal hasMin As Boolean = False, Optional ByVal hasMax As Boolean = False) As Boolean

        'If field is null and min accepts a negative range
        If field < 0 AndAlso mandatory <> False AndAlso hasMin <> False AndAlso min >= (-1) Then
            ' A negative value is read as "no value" only when the field is mandatory, hasMin is
            ' set and min is at least -1. For example, field -1 with min 0 records ErrCampoObrig
            ' instead of a range error.
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyfield, enumArgType.Translatable)
            Return True
        ElseIf field = 0 AndAlso mandatory <> False AndAlso Not acceptsZero Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyfield, enumArgType.Translatable)
            Return True
        Else

            ' The range checks run only when the required checks above pass. With min 1 and max
            ' 10, field 12 records ErrNumInterval with the arguments "1" and "10". Field 5 passes
            ' that test and then the hasMin test, and because hasMin is True the max-only ElseIf
            ' is never reached.
            If hasMin AndAlso hasMax Then

                If field < min OrElse field > max Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumInterval, enumErrorType.Validate)
                    Me.SetArgs(iError, keyfield, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                    Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                    Return True

                End If

            End If
            ' hasMin takes precedence: when it is set, the max-only branch is skipped, so max is
            ' checked only by the combined test above.
            If hasMin Then

                If field < min Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumMin, enumErrorType.Validate)
                    Me.SetArgs(iError, keyfield, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                    Return True
                End If

            ElseIf hasMax AndAlso field > max Then

                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumMax, enumErrorType.Validate)
                Me.SetArgs(iError, keyfield, enumArgType.Translatable)
                Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                Return True
            End If
        End If

        Return False

    End Function
    ''' <summary>
    ''' Validates NUMERIC type
    ''' </summary>
    ''' <param name="min">Defines the scope inferior range</param>
    ''' <param name="max">Defines the scope superior range</param>
    ''' <returns>FALSE if the field is in the scope and TRUE if there's an error</returns>
    ''' <remarks>Also sets any eventual error state.</remarks>
    Public Function ValidateNumber(ByVal keyField As String, ByVal field As Decimal, Optional ByVal min As Decimal = Decimal.Zero, Optional ByVal max As Decimal = Decimal.Zero, Optional ByVal mandatory As Boolean = False, Optional ByVal acceptsZero As Boolean = False, Optional ByVal hasMin As Boolean = False, Optional ByVal hasMax As Boolean = False) As Boolean

        'If field is null and min accepts a negative range
        If field < Decimal.Zero AndAlso mandatory <> False AndAlso hasMin <> False AndAlso min >= Decimal.MinusOne Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
            Return True
        ElseIf field = Decimal.Zero AndAlso mandatory <> False AndAlso Not acceptsZero Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
            Return True
        Else

            ' Follows the same rules as the Integer overload, using Decimal arithmetic. The bounds
            ' become argument text through CType to String, formatted with the current culture.
            If hasMin AndAlso hasMax Then

                If field < min OrElse field > max Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumInterval, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                    Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                    Return True

                End If

            End If

            If hasMin Then

                If field < min Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumMin, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                    Return True

                End If

            ElseIf hasMax AndAlso field > max Then

                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumMax, enumErrorType.Validate)
                Me.SetArgs(iError, keyField, enumArgType.Translatable)
                Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                Return True

            End If

        End If

        Return False

    End Function
    ''' <summary>
    ''' Validates a double number type
    ''' </summary>
    ''' <param name="min">Defines the scope inferior range</param>
    ''' <param name="max">Defines the scope superior range</param>
    ''' <returns>FALSE if the field is in the scope and TRUE if there's an error</returns>
    ''' <remarks>Also sets any eventual error state.</remarks>
    Public Function ValidateNumber(ByVal keyField As String, ByVal field As Double, Optional ByVal min As Double = 0, Optional ByVal max As Double = 0, Optional ByVal mandatory As Boolean = False, Optional ByVal acceptsZero As Boolean = False, Optional ByVal hasMin As Boolean = False, Optional ByVal hasMax As Boolean = False) As Boolean

        'If field is null and min accepts a negative range
        If field < 0 AndAlso mandatory <> False AndAlso hasMin <> False AndAlso min >= (-1) Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
            Return True
        ElseIf field = 0 AndAlso mandatory <> False AndAlso Not acceptsZero Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
            Return True
        Else

            ' Follows the same rules using Double comparisons. A NaN field fails every comparison,
            ' so it passes all the checks and the method returns False.
            If hasMin AndAlso hasMax Then

                If field < min OrElse field > max Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumInterval, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                    Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                    Return True

                End If

            End If

            If hasMin Then

                If field < min Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumMin, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                    Return True

                End If

            ElseIf hasMax AndAlso field > max Then

                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumMax, enumErrorType.Validate)
                Me.SetArgs(iError, keyField, enumArgType.Translatable)
                Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                Return True

            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Validates DATE type
    ''' </summary>
    ''' <param name="field">Field ByRef, the minimum date is 01/01/1900</param>
    ''' <param name="min">Defines the scope inferior range.
    ''' Will only used if hasMin is set as TRUE.
    ''' </param>
    ''' <param name="max">Defines the scope superior range.
    ''' Will only used if hasMax is set as TRUE.
    ''' </param>
    ''' <param name="isMandatory">Defines whether is or not a mandatory field.</param>
    ''' <param name="hasMin">Defines if min param is or not null</param>
    ''' <param name="hasMax">Defines if max param is or not null</param>
    ''' <returns>False if there is no error or True if there is an error with the field type</returns>
    ''' <remarks>Also sets any eventual error state.</remarks>
    Public Function ValidateDate(ByVal keyField As String, ByRef field As Date, Optional ByVal min As Date = Nothing, Optional ByVal max As Date = Nothing, Optional ByVal isMandatory As Boolean = False, Optional ByVal hasMin As Boolean = False, Optional ByVal hasMax As Boolean = False) As Boolean

        'Field igual a date null
        If field = DateTime.MinValue AndAlso isMandatory <> False Then
            ' DateTime.MinValue, the value of an unset Date, stands for an empty date.
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
            Return True
        Else

            ' Bounds are used only when their flag is set, because min and max default to Nothing,
            ' which is DateTime.MinValue. The bounds are passed as culture-formatted strings of
            ' the Value kind, not DateValue.
            If hasMin AndAlso hasMax AndAlso (field < min OrElse field > max) Then

                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrDateInterval, enumErrorType.Validate)
                Me.SetArgs(iError, keyField, enumArgType.Translatable)
                Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                Return True

            ElseIf hasMin AndAlso field < min Then

                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrDateMin, enumErrorType.Validate)
                Me.SetArgs(iError, keyField, enumArgType.Translatable)
                Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                Return True

            ElseIf hasMax AndAlso field > max Then

                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrDateMax, enumErrorType.Validate)
                Me.SetArgs(iError, keyField, enumArgType.Translatable)
                Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                Return True

            End If

        End If

        ' An empty non-mandatory date that passed is rewritten in the caller's variable to 1
        ' January 1900. One that failed a bound returned earlier and keeps MinValue.
        If field = DateTime.MinValue AndAlso Not isMandatory Then field = New DateTime(1900, 1, 1)
        Return False

    End Function

    ''' <summary>
    ''' Validates STRING type
    ''' </summary>
    ''' <param name="min">Defines the min. range for the string lenght</param>
    ''' <param name="max">Defines the max. range for the string lenght</param>
    ''' <param name="mandatory">Defines whether is or not a mandatory field</param>
    ''' <param name="warning">Used to define whether is or not to send a warning message </param>
    ''' <remarks>Also sets any eventual error state.</remarks>
    Public Function ValidaTamText(ByVal keyField As String, ByRef field As String, Optional ByVal min As Integer = -1, Optional ByVal max As Integer = -1, Optional ByVal mandatory As Boolean = False, Optional ByVal warning As Boolean = False) As Boolean
        ' The caller's string is replaced by its trimmed form before any length test. VB Trim
        ' returns an empty string for Nothing, so a Nothing field becomes empty.
        field = Trim(field)
        If mandatory AndAlso field.Length = 0 Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrig, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
            Return True
        Else

            ' Branches are tried in order and only the first match runs: exact length when min =
            ' max, max only when min is -1, min only when max is -1, the empty-value warning, both
            ' bounds when min > 0, and finally max with min 0. With min 2, max 5 and "abcdef",
            ' this records ErrTamText with "6", "2" and "5"; with min 0 and max 5 it records
            ' ErrTamMax with "5".
            If min = max AndAlso min > -1 AndAlso max > -1 Then

                If field.Length <> min Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamAbs, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                    Return True

                End If

            ElseIf min = -1 AndAlso max > -1 Then

                If field.Length > max Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamMax, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                    Return True

                End If

            ElseIf max = -1 AndAlso min > -1 Then

                If field.Length < min Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamMin, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                    Return True

                End If

            ElseIf warning AndAlso field.Length = 0 Then

                ' The warning is recorded but the method still returns False. It is reached only
                ' when no earlier branch matched, for example when both limits are -1.
                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNoFill, enumErrorType.Warning)
                Me.SetArgs(iError, keyField, enumArgType.Translatable)

            ElseIf min > 0 Then

                If field.Length < min OrElse Trim(field).Length > max Then

                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamText, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, field.Length.ToString, enumArgType.Value)
                    Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                    Me.SetArgs(iError, CType(max, String), enumArgType.Value)

                    Return True

                End If

            ElseIf field.Length > max AndAlso max > -1 Then

                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamMax, enumErrorType.Validate)
                Me.SetArgs(iError, keyField, enumArgType.Translatable)
                Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                Return True

            End If

        End If

        Return False

    End Function

    Public Shared Function IsDouble(value As String) As Boolean
        Dim dbl As Double
        ' All three return True when the text does not parse under the current culture. For
        ' example, IsInteger("12") is False and IsInteger("x") is True.
        Return If(Double.TryParse(value, dbl), False, True)
    End Function
    Public Shared Function IsDecimal(value As String) As Boolean
        Dim dec As Decimal
        Return If(Decimal.TryParse(value, dec), False, True)
    End Function
    Public Shared Function IsInteger(value As String) As Boolean
        Dim int As Integer
        Return If(Integer.TryParse(value, int), False, True)
    End Function

#Region "Detail Validations"

    ''' <summary>
    ''' Validates a NUMBER type field inside a detail TABLE.
    ''' </summary>
    ''' <param name="keyField">Field key on the dataset</param>
    ''' <param name="table">Table for the respective dataset</param>
    ''' <param name="columnName">Field for the table</param>
    ''' <param name="min">Defines the min. range for the number type</param>
    ''' <param name="max">Defines the max. range for the number type</param>
    ''' <param name="mandatory">Defines whether is or not a mandatory field</param>
    ''' <param name="acceptsZero">Only used if mandatory is set as true</param>
    ''' <param name="hasMin">Only used if the field is not null, and empty</param>
    ''' <param name="hasMax">Only used if the field is not null, and empty</param>
    Public Function ValidateDetailNumber(keyField As String, table As DataTable, columnName As String, Optional min As Double = 0, Optional max As Double = 0, Optional mandatory As Boolean = False, Optional acceptsZero As Boolean = False, Optional hasMin As Boolean = False, Optional hasMax As Boolean = False) As Boolean

        Dim newKey As String = Nothing
        Dim hasError As Boolean = False

        ' Every row is checked and its errors accumulate. The key gets a zero-based suffix while
        ' the row argument is one-based, so keyField "Qty" on the third row gives the key "Qty#2"
        ' and the row argument "3".
        For count As Integer = 0 To table.Rows.Count - 1
            newKey = keyField & "#" & count
            Try
                ' A value that cannot convert to Double, such as DBNull or non-numeric text,
                ' throws. The Catch then records ErrCampoInvalidoDet for that row.
                Dim fieldNumber As Double = CType(table.Rows(count).Item(columnName), Double)
                ' Tamanho menor que zero
                If fieldNumber < 0 AndAlso mandatory <> False AndAlso hasMin <> False AndAlso min >= (-1) Then
                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrigDet, enumErrorType.Validate)
                    Me.SetArgs(iError, newKey, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                    hasError = True
                ElseIf fieldNumber = 0 AndAlso mandatory <> False AndAlso Not acceptsZero Then
                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrigDet, enumErrorType.Validate)
                    Me.SetArgs(iError, newKey, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                    hasError = True
                Else
                    If hasMin AndAlso hasMax Then
                        ' Está dentro do intervalo dos valores possiveis
                        If fieldNumber < min OrElse fieldNumber > max Then
                            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumIntervalDet, enumErrorType.Validate)
                            Me.SetArgs(iError, newKey, enumArgType.Translatable)
                            Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                            Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                            Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                            hasError = True
                            ' Exit Try skips the single-bound checks below, so this row gets only
                            ' one range message; the loop goes on with the next row.
                            Exit Try
                        End If
                    End If
                    If hasMin AndAlso fieldNumber < min Then
                        Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumMinDet, enumErrorType.Validate)
                        Me.SetArgs(iError, newKey, enumArgType.Translatable)
                        Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                        Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                        hasError = True
                    ElseIf hasMax AndAlso fieldNumber > max Then
                        Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNumMaxDet, enumErrorType.Validate)
                        Me.SetArgs(iError, newKey, enumArgType.Translatable)
                        Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                        Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                        hasError = True
                    End If
                End If
            Catch ex As Exception
                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoInvalidoDet, enumErrorType.Validate)
                Me.SetArgs(iError, newKey, enumArgType.Translatable)
                Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)

                hasError = True
            End Try

        Next

        Return hasError

    End Function

    ''' <summary>
    ''' Validates a DATE type field inside a detail TABLE.
    ''' </summary>
    ''' <param name="keyField">Field key on the dataset</param>
    ''' <param name="table">Table for the respective dataset</param>
    ''' <param name="columnName">Field for the table</param>
    ''' <param name="min">Defines the min. range for the date type</param>
    ''' <param name="max">Defines the max. range for the date type</param>
    ''' <param name="isMandatory">Defines whether is or not a mandatory field</param>
    ''' <param name="hasMin">Only used if the field is not null, and empty</param>
    ''' <param name="hasMax">Only used if the field is not null, and empty</param>
    Public Function ValidateDetailDate(keyField As String, table As DataTable, columnName As String, Optional min As Date = Nothing, Optional max As Date = Nothing, Optional isMandatory As Boolean = False, Optional hasMin As Boolean = False, Optional hasMax As Boolean = False) As Boolean

        Dim newKey As String = Nothing

        ' Unlike the number variant, most messages carry keyField without the row suffix; only the
        ' conversion failure uses the suffixed key. Failures show up only as recorded errors,
        ' because every path ends returning False, so callers check HasErrors afterwards.
        For count As Integer = 0 To table.Rows.Count - 1
            Try
                newKey = keyField & "#" & count

                Dim fieldDate As Date = CType(table.Rows(count).Item(columnName), Date)

                ' Se o campo for de data obrigatória e estiver a nulo
                If fieldDate = DateTime.MinValue AndAlso isMandatory <> False Then
                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrigDet, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                Else

                    If hasMin AndAlso hasMax Then

                        If fieldDate < min OrElse fieldDate > max Then

                            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrDateIntervalDet, enumErrorType.Validate)
                            Me.SetArgs(iError, keyField, enumArgType.Translatable)
                            Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                            Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                            Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                            Exit Try

                        End If

                    End If

                    If hasMin AndAlso fieldDate < min Then

                        Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrDateMinDet, enumErrorType.Validate)
                        Me.SetArgs(iError, keyField, enumArgType.Translatable)
                        Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                        Me.SetArgs(iError, CType(min, String), enumArgType.Value)

                    ElseIf hasMax AndAlso fieldDate > max Then

                        Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrDateMaxDet, enumErrorType.Validate)
                        Me.SetArgs(iError, keyField, enumArgType.Translatable)
                        Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                        Me.SetArgs(iError, CType(max, String), enumArgType.Value)

                    End If

                End If
                ' This rewrite changes only the local variable; the table row keeps its value.
                If fieldDate = DateTime.MinValue AndAlso Not isMandatory Then fieldDate = New DateTime(1900, 1, 1)
            Catch ex As Exception

                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoInvalidoDet, enumErrorType.Validate)
                Me.SetArgs(iError, newKey, enumArgType.Translatable)
                Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)

            End Try
        Next

        Return False
    End Function

    ''' <summary>
    ''' Applies the ValidaTamText branch order to each row and returns True if any row recorded an
    ''' entry. Messages carry keyField without the row suffix, and the row number argument is
    ''' one-based.
    ''' </summary>
    Public Function ValidateDetailTamText(ByVal keyField As String, ByVal table As DataTable, ByVal columnName As String, Optional ByVal min As Integer = -1, Optional ByVal max As Integer = -1, Optional ByVal isMandatory As Boolean = False, Optional ByVal warning As Boolean = False) As Boolean
        Dim bHasError As Boolean = False
        Dim newKey As String = Nothing

        For count As Integer = 0 To table.Rows.Count - 1

            Dim fieldText As String = String.Empty
            newKey = keyField & "#" & count

            ' ToString turns DBNull into an empty string, so a missing value counts as empty text
            ' instead of throwing.
            fieldText = table.Rows(count).Item(columnName).ToString()

            fieldText = Trim(fieldText)

            If isMandatory AndAlso fieldText.Length = 0 Then
                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrigDet, enumErrorType.Validate)
                Me.SetArgs(iError, keyField, enumArgType.Translatable)
                Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)

                bHasError = True
            ElseIf isMandatory AndAlso fieldText = "-2" Then
                Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrCampoObrigDet, enumErrorType.Validate)
                Me.SetArgs(iError, keyField, enumArgType.Translatable)
                Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)

                bHasError = True

            Else
                ' Tamanho abs
                If min = max AndAlso min > -1 AndAlso max > -1 Then
                    If (fieldText.Length <> min) Then
                        Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamAbsDet, enumErrorType.Validate)
                        Me.SetArgs(iError, keyField, enumArgType.Translatable)
                        Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                        Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                        bHasError = True
                    End If
                ElseIf min = -1 AndAlso max > -1 Then
                    ' Tamanho máximo
                    If fieldText.Length > max Then
                        Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamMaxDet, enumErrorType.Validate)
                        Me.SetArgs(iError, keyField, enumArgType.Translatable)
                        Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                        Me.SetArgs(iError, CType(max, String), enumArgType.Value)

                        bHasError = True
                    End If
                ElseIf max = -1 AndAlso min > -1 Then
                    ' Tamanho Minimo
                    If fieldText.Length < min Then
                        Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamMinDet, enumErrorType.Validate)
                        Me.SetArgs(iError, keyField, enumArgType.Translatable)
                        Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                        Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                        bHasError = True
                    End If
                ElseIf warning AndAlso fieldText.Length = 0 Then
                    ' Unlike ValidaTamText, the empty-value warning here also makes the method
                    ' return True.
                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrNoFillDet, enumErrorType.Warning)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)

                    bHasError = True
                ElseIf min > 0 Then
                    ' Tamanho minimono e máximo
                    If fieldText.Length < min OrElse Trim(fieldText).Length > max Then
                        Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamTextDet, enumErrorType.Validate)
                        Me.SetArgs(iError, keyField, enumArgType.Translatable)
                        Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                        Me.SetArgs(iError, fieldText.Length.ToString, enumArgType.Value)
                        Me.SetArgs(iError, CType(min, String), enumArgType.Value)
                        Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                        bHasError = True
                    End If
                ElseIf fieldText.Length > max AndAlso max > -1 Then
                    ' Tamanho max.
                    Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrTamMaxDet, enumErrorType.Validate)
                    Me.SetArgs(iError, keyField, enumArgType.Translatable)
                    Me.SetArgs(iError, CType(count + 1, String), enumArgType.Value)
                    Me.SetArgs(iError, CType(max, String), enumArgType.Value)
                    bHasError = True
                End If
            End If
        Next
        Return bHasError
    End Function


    ''' <summary>
    ''' Always records an error and returns True. An empty trimmed value gives ErrDuplicatedField
    ''' with the key only; otherwise ErrDuplicatedField2 carries the key and the value. The caller's
    ''' variable is rewritten trimmed.
    ''' </summary>
    Public Function ValidaDuplicateField(ByVal keyField As String, ByRef field As String, Optional ByVal warning As Boolean = False) As Boolean
        field = Trim(field)

        If field.Length = 0 Then
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrDuplicatedField, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
            Return True
        Else
            Dim iError As Integer = Me.SetError(My.Resources.Errors.ErrDuplicatedField2, enumErrorType.Validate)
            Me.SetArgs(iError, keyField, enumArgType.Translatable)
            Me.SetArgs(iError, field, enumArgType.Value)
            Return True
        End If

    End Function

#End Region

    Function VerificaSeRegistoFoiAlterado(ByVal registoBaseDeDados As DataRow, ByVal registoAtual As IChangeTracker)

        ' Compares the DataAlt stored in the database row with the one the caller loaded. Any
        ' difference means the record was changed in between, and a Validate error with fixed text
        ' is recorded.
        If BUtils.ACDate(registoBaseDeDados.Item("DataAlt")) <> registoAtual.DataAlt Then
            Me.SetError("Registo já alterado por outro utilizador.", enumErrorType.Validate)
            Return True
        End If

        Return False

    End Function

#End Region

    Public Shared ReadOnly Property BResourceManager As System.Resources.ResourceManager
        Get
            ' Resolves keys from the Errors resources, such as "ErrInterno" in
            ' GetErrorsAsStructure.
            Return My.Resources.Errors.ResourceManager

        End Get
    End Property


#Region "dispose"
    Private disposedValue As Boolean = False
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag stops a second call from disposing the dataset again; the disposing argument is
        ' not consulted.
        If disposedValue = False Then
            myDataSet.Dispose()
        End If
        disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub
#End Region


#Region "Inner classes"

    ''' <summary>
    ''' Flat result for responses: texts per category joined by CRLF, record IDs joined by commas,
    ''' and Data filled only by the generic subclass.
    ''' </summary>
    Public Class ErrorMessage
        Public Property HasErrors As Boolean
        Public Property Errors As String
        Public Property Warnings As String
        Public Property Successes As String
        Public Property Id As String
        Public Property Data As Object

        ''' <summary>
        ''' Response shape for one affected record, built either from a RegistoAlterados or from
        ''' three strings.
        ''' </summary>
        Public Class Registo
            Sub New(registo As RegistoAlterados)
                Me.ID = registo.ID
                Me.Name = registo.Descricao
                Me.Status = MapeiaOperacao(registo.Operacao)
            End Sub
            Sub New(id As String, descricao As String, operacao As String)
                Me.ID = id
                Me.Name = descricao
                Me.Status = operacao
            End Sub
            Property ID As String
            Property Name As String
            Property Status As String
            ''' <summary>
            ''' Maps the enum to the same texts SetID writes to Metadata. Nothing or any other value
            ''' gives an empty string.
            ''' </summary>
            Private Function MapeiaOperacao(operacao As Nullable(Of enumOperSuccess)) As String
                Dim stringOperacao As String = String.Empty
                Select Case operacao
                    Case enumOperSuccess.CreatedRecord
                        stringOperacao = "Created"
                    Case enumOperSuccess.EditedRecord
                        stringOperacao = "Updated"
                    Case enumOperSuccess.DeletedRecord
                        stringOperacao = "Deleted"
                End Select
                Return stringOperacao
            End Function
            ''' <summary>
            ''' Reverse of MapeiaOperacao: any text other than the three known ones, Nothing
            ''' included, yields Nothing.
            ''' </summary>
            Shared Function MapeiaOperacaoBD(operacao As String) As Nullable(Of enumOperSuccess)
                Dim intOperacao As Nullable(Of enumOperSuccess) = Nothing
                Select Case operacao
                    Case "Created"
                        intOperacao = enumOperSuccess.CreatedRecord
                    Case "Updated"
                        intOperacao = enumOperSuccess.EditedRecord
                    Case "Deleted"
                        intOperacao = enumOperSuccess.DeletedRecord
                End Select
                Return intOperacao
            End Function
        End Class
    End Class

    ''' <summary>
    ''' Plain holder for one Metadata row, built by GetRegistosAlterados and accepted by
    ''' ErrorMessage.Registo.
    ''' </summary>
    Public Class RegistoAlterados
        Sub New(ID As String, descricao As String, operacao As Nullable(Of enumOperSuccess), idModulo As Nullable(Of Integer), parEntrada As String)
            Me.ID = ID
            Me.Descricao = descricao
            Me.Operacao = operacao
            Me.IDModulo = idModulo
            Me.ParEntrada = parEntrada
        End Sub

        Public Property ID As String
        Public Property Descricao As String
        Public Property Operacao As Nullable(Of enumOperSuccess)
        Public Property IDModulo As Nullable(Of Integer)
        Public Property ParEntrada As String

    End Class

#End Region

End Class
