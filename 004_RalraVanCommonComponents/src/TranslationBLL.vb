' Reads and writes the per-language texts of a record attribute stored in the AMS_Descricao_Lingua
' table, keyed by CodRegisto, Modulo, Atributo and CodLingua, and lists the languages from the
' configured language table. The shared NomeDsLanguages value picks both the language-list query
' and how GetTranslatedField looks up each language description. Constructing an instance with a
' table name changes that value for every later shared call. SetTranslateField and ApagaRegisto
' load the matching rows into a DataSet through DBHelper adapters, bind those adapters to one
' transaction and mark rows as added, modified or deleted. They then push only the changes with
' SqlDataAdapter.Update, asking the user through MessageController before any deletion.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Microsoft.Data.SqlClient

Public Class TranslationBLL

    ''' <summary>
    ''' Used both as the SQL table name and as the DataTable name inside each DataSet, so lookups by
    ''' this name find the filled rows.
    ''' </summary>
    Private Shared NomeDsTranslations As String = "AMS_Descricao_Lingua"
    ''' <summary>
    ''' Shared, so it holds for every caller in the process; only "WLanguages" and "AMS_Linguas"
    ''' have queries in GetLanguages and GetTranslatedField.
    ''' </summary>
    Private Shared NomeDsLanguages As String = "WLanguages"

    ''' <summary>
    ''' One record attribute identified by ID (CodRegisto), Modulo and Atributo; SetTranslateField
    ''' treats Translations as the complete desired set of languages for that attribute.
    ''' </summary>
    Public Class TranslateField
        Public Property ID As String
        Public Property Modulo As String
        Public Property Atributo As String
        Public Property Translations As New List(Of TranslatedValues)

    End Class

    ''' <summary>
    ''' LanguageCode is matched against the CodLingua column; LanguageDescr is filled only on reads
    ''' and is never written back.
    ''' </summary>
    Public Class TranslatedValues
        Public Property LanguageCode As String
        Public Property LanguageDescr As String
        Public Property Text As String
    End Class

    Public Class Language
        Public Property LanguageCode As String
        Public Property LanguageDescr As String
    End Class

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Overwrites the shared language table name for all callers, not just this instance.
    ''' </summary>
    Public Sub New(TableNameLinguagem As String)
        NomeDsLanguages = TableNameLinguagem
    End Sub

    ''' <summary>
    ''' Both queries alias their columns to ID, Descr and Code, so the same mapping below works with
    ''' either table.
    ''' </summary>
    Public Shared Function GetLanguages(ConnectionString As String) As List(Of Language)
        Dim ds_Linguagens As New DataSet
        Select Case NomeDsLanguages
            Case "WLanguages"
                DBHelper.FillDataSet(ConnectionString, String.Format("select ID, Descr, Code from WLanguages"), ds_Linguagens, NomeDsLanguages)
            Case "AMS_Linguas"
                DBHelper.FillDataSet(ConnectionString, String.Format("select CodLingua ID, Descricao Descr, Iniciais Code from AMS_Linguas"), ds_Linguagens, NomeDsLanguages)
        End Select

        ' Select() with no filter returns all rows, and each becomes a Language built from its
        ' Code and Descr columns.
        Return ds_Linguagens.Tables(NomeDsLanguages).Select().Select(Function(CurrentRow) New Language With {
            .LanguageCode = CurrentRow("Code"),
            .LanguageDescr = CurrentRow("Descr")
        }).ToList
    End Function

    ''' <summary>
    ''' Returns the attribute with every stored translation. If no rows match, the result is an
    ''' empty TranslateField with unset keys and no translations, not Nothing.
    ''' </summary>
    Public Shared Function GetTranslatedField(ConnectionString As String, CodRegisto As String, Modulo As String, Atributo As String) As TranslateField
        Dim ds As New DataSet
        Dim CurrentToGet As New TranslateField
        Dim Parameters As Object() = Nothing
        DBHelper.LimpaParametros(Parameters)
        DBHelper.AdicionaParametros(Parameters, "@CodRegisto", SqlDbType.VarChar, CodRegisto)
        DBHelper.AdicionaParametros(Parameters, "@Modulo", SqlDbType.VarChar, Modulo)
        DBHelper.AdicionaParametros(Parameters, "@Atributo", SqlDbType.VarChar, Atributo)

        Dim TranslateQueryExtract As String
        Select Case NomeDsLanguages
            ' The subquery matches CodLingua against either the language code or its ID, so rows
            ' stored with either form get a description; ISNULL turns an unmatched language into
            ' an empty string.
            Case "WLanguages"
                'criar coluna para o código com nome em inglês
                TranslateQueryExtract = "select *, ISNULL((Select Descr from WLanguages  W where (W.Code like CodLingua or W.ID like CodLingua)),'') LanguageDescr "
            Case "AMS_Linguas"
                'criar coluna para o código com nome em inglês
                TranslateQueryExtract = "select *, ISNULL((Select Descricao from ams_linguas W where (W.CodLingua like T.CodLingua or W.Iniciais like T.CodLingua)),'') LanguageDescr "
            ' With any other language table the LanguageDescr column still exists, so the row
            ' mapping below keeps working.
            Case Else
                TranslateQueryExtract = "select *, ''  LanguageDescr "
        End Select
        ' The T alias is the one the AMS_Linguas subquery refers to; the filter values go through
        ' the parameters built above.
        TranslateQueryExtract = TranslateQueryExtract & " from " & NomeDsTranslations & " T  where  CodRegisto=@CodRegisto  and Modulo=@Modulo  and Atributo=@Atributo"

        DBHelper.FillDataSet(ConnectionString, TranslateQueryExtract, Parameters, ds, NomeDsTranslations)

        ' All rows share the same key, so the first row supplies the header fields.
        If ds.Tables(NomeDsTranslations).Rows.Count > 0 Then
            Dim Row = ds.Tables(NomeDsTranslations).Rows(0)

            CurrentToGet = New TranslateField
            CurrentToGet.Atributo = Row("Atributo")
            CurrentToGet.ID = Row("CodRegisto")
            CurrentToGet.Modulo = Row("Modulo")
        End If

        'GetTranslations
        If CurrentToGet IsNot Nothing Then
            For Each Row In ds.Tables(NomeDsTranslations).Rows
                CurrentToGet.Translations.Add(New TranslatedValues With {.LanguageCode = Row("CodLingua"), .LanguageDescr = Row("LanguageDescr"), .Text = Row("DescricaoTxt")})
            Next
        End If

        Return CurrentToGet
    End Function

    ''' <summary>
    ''' Makes the stored translations of one attribute match CurrentLog: languages missing from it
    ''' are deleted, existing ones get the new text, and new ones are inserted when their text is
    ''' non-empty. Keys passed empty are taken from CurrentLog, and passing Nothing for CurrentLog
    ''' deletes all rows after confirmation.
    ''' </summary>
    Public Shared Function SetTranslateField(StConnection As String, CurrentLog As TranslateField, Optional CodRegisto As String = "", Optional Modulo_Tabela As String = "", Optional Atributo As String = "", Optional SQlTransaction As SqlTransaction = Nothing) As BError
        Dim Result As New BError
        Dim ds_translations As New DataSet()
        Dim Scsb As SqlConnectionStringBuilder = New SqlConnectionStringBuilder(StConnection) With {.PersistSecurityInfo = True}
        Dim SqlTran As SqlTransaction = Nothing
        Dim objConexao As SqlConnection = Nothing

        Try
            ' A caller transaction brings its own connection; otherwise a new connection and
            ' transaction are opened here.
            If SQlTransaction IsNot Nothing Then
                objConexao = SQlTransaction.Connection()
                SqlTran = SQlTransaction
            Else
                objConexao = New SqlConnection(Scsb.ConnectionString)
                objConexao.Open()
                SqlTran = objConexao.BeginTransaction
            End If

            ' Explicit arguments take priority; CurrentLog only fills the keys that were passed
            ' empty.
            If String.IsNullOrEmpty(CodRegisto) Then CodRegisto = CurrentLog?.ID
            If String.IsNullOrEmpty(Modulo_Tabela) Then Modulo_Tabela = CurrentLog?.Modulo
            If String.IsNullOrEmpty(Atributo) Then Atributo = CurrentLog?.Atributo

            'Preencher o DataSet
            Dim Parameters As Object() = Nothing
            DBHelper.LimpaParametros(Parameters)
            DBHelper.AdicionaParametros(Parameters, "@CodRegisto", SqlDbType.VarChar, CodRegisto)
            DBHelper.AdicionaParametros(Parameters, "@Modulo", SqlDbType.VarChar, Modulo_Tabela)
            DBHelper.AdicionaParametros(Parameters, "@Atributo", SqlDbType.VarChar, Atributo)

            Dim DataAdapterTranslations As New Dictionary(Of String, SqlDataAdapter)
            ' SetDataAdapter registers the adapters for the table in the dictionary; they are
            ' given SqlTran below so the later Update calls run inside the same transaction.
            DBHelper.SetDataAdapter(SqlTran.Connection.ConnectionString, DataAdapterTranslations, ds_translations, NomeDsTranslations)
            DBHelper.FillDataSet(SqlTran.Connection.ConnectionString, $"select *  from {NomeDsTranslations} where CodRegisto=@CodRegisto and Modulo=@Modulo and Atributo=@Atributo", Parameters, ds_translations, NomeDsTranslations)

            For Each SqlData As SqlDataAdapter In DataAdapterTranslations.Values
                DBHelper.SetDataAdapterTransaction(SqlData, SqlTran)
            Next

            If CurrentLog Is Nothing Then
                If MessageController.Instance.ShowMessage("Apagar traduções do registo?", MessageController.enumIcon.Question) = DialogResult.Yes Then
                    ' Delete (not RemoveAt, which only detaches the row) so the adapter deletes it; the dataset holds no
                    ' languages table.
                    For Each linha In ds_translations.Tables(NomeDsTranslations).Select()
                        linha.Delete()
                    Next
                End If
            Else
                ' An empty list means no translations are wanted; when rows exist the user
                ' confirms, and answering No returns with no error and nothing changed.
                If CurrentLog.Translations.Count = 0 Then
                    If ds_translations.Tables(NomeDsTranslations).Rows.Count > 0 Then
                        If MessageController.Instance.ShowMessage("Apagar traduções do registo?", MessageController.enumIcon.Question) = DialogResult.Yes Then
                            For Each linha In ds_translations.Tables(NomeDsTranslations).Select()
                                linha.Delete()
                            Next
                        Else
                            Return Result
                        End If
                    End If
                End If
            End If

            'tirar as que não existem no log
            If ds_translations IsNot Nothing AndAlso ds_translations.Tables(NomeDsTranslations).Rows.Count > 0 Then
                ' Walks backwards and skips rows already marked Deleted, because reading a field
                ' of a deleted row throws. Example: stored PT and EN, CurrentLog has only EN, so
                ' PT is marked for deletion here.
                For i = ds_translations.Tables(NomeDsTranslations).Rows.Count - 1 To 0 Step -1
                    Dim currentTranslation = ds_translations.Tables(NomeDsTranslations).Rows(i)
                    If currentTranslation.RowState <> DataRowState.Deleted Then
                        If CurrentLog IsNot Nothing AndAlso Not CurrentLog.Translations.Any(Function(t) t.LanguageCode = currentTranslation("CodLingua")) Then
                            currentTranslation.Delete()
                        End If
                    End If
                Next
            End If

            If CurrentLog IsNot Nothing AndAlso CurrentLog.Translations.Count > 0 Then
                For Each translation In CurrentLog.Translations
                    ' Select works on current rows, so rows deleted above are not counted.
                    ' Continuing the example: EN is found once and its text is overwritten, while
                    ' a new FR with empty text gets no row.
                    If ds_translations.Tables(NomeDsTranslations).Select("CodLingua='" & translation.LanguageCode & "'").Length = 0 Then
                        Dim newRow = ds_translations.Tables(NomeDsTranslations).NewRow
                        newRow("CodRegisto") = CodRegisto
                        newRow("Modulo") = Modulo_Tabela
                        newRow("CodLingua") = translation.LanguageCode
                        newRow("Atributo") = Atributo
                        newRow("DescricaoTxt") = translation.Text

                        ' Empty text never inserts a row, but an existing language whose new text
                        ' is empty is updated to that empty value rather than deleted.
                        If Not String.IsNullOrEmpty(translation.Text) Then
                            ds_translations.Tables(NomeDsTranslations).Rows.Add(newRow)
                        End If

                    ElseIf ds_translations.Tables(NomeDsTranslations).Select("CodLingua='" & translation.LanguageCode & "'").Length = 1 Then
                        ds_translations.Tables(NomeDsTranslations).Select("CodLingua='" & translation.LanguageCode & "'")(0)("DescricaoTxt") = translation.Text
                    End If
                Next
            End If

            ' GetChanges returns Nothing when no row was added, modified or deleted, so no Update
            ' is sent in that case.
            Dim _dsMudancas As DataSet = ds_translations.GetChanges()
            If _dsMudancas IsNot Nothing Then
                For Each SqlData As SqlDataAdapter In DataAdapterTranslations.Values
                    SqlData.Update(_dsMudancas)
                Next
            End If

            If Not Result.HasErrors Then
                SqlTran.Commit()
            Else
                SqlTran.Rollback()
            End If
        Catch ex As Exception
            ' Null-conditional because the exception can come before any transaction exists, for
            ' example when opening the connection fails.
            SqlTran?.Rollback()
            Result.SetError(ex)
        Finally
            objConexao.Close()
            SqlTran = Nothing

        End Try
        Return Result

    End Function

    ''' <summary>
    ''' Deletes every translation of a record in one module across all attributes, since the query
    ''' filters only by CodRegisto and Modulo. If nothing is stored or the user answers No, it
    ''' returns without changes.
    ''' </summary>
    Public Shared Function ApagaRegisto(StConnection As String, CodRegisto As String, Modulo As String, Optional SQlTransaction As SqlTransaction = Nothing) As BError
        Dim Result As New BError
        Dim ds_translations As New DataSet()
        Dim Scsb As SqlConnectionStringBuilder = New SqlConnectionStringBuilder(StConnection) With {.PersistSecurityInfo = True}
        Dim SqlTran As SqlTransaction = Nothing
        Dim objConexao As SqlConnection = Nothing

        Try
            If SQlTransaction IsNot Nothing Then
                objConexao = SQlTransaction.Connection()
                SqlTran = SQlTransaction
            Else
                objConexao = New SqlConnection(Scsb.ConnectionString)
                objConexao.Open()
                SqlTran = objConexao.BeginTransaction
            End If

            'Preencher o DataSet
            Dim Parameters As Object() = Nothing
            DBHelper.LimpaParametros(Parameters)
            DBHelper.AdicionaParametros(Parameters, "@CodRegisto", SqlDbType.VarChar, CodRegisto)
            DBHelper.AdicionaParametros(Parameters, "@Modulo", SqlDbType.VarChar, Modulo)

            Dim DataAdapterTranslations As New Dictionary(Of String, SqlDataAdapter)
            DBHelper.SetDataAdapter(SqlTran.Connection.ConnectionString, DataAdapterTranslations, ds_translations, NomeDsTranslations)
            DBHelper.FillDataSet(SqlTran.Connection.ConnectionString, $"select *  from {NomeDsTranslations} where CodRegisto=@CodRegisto and Modulo=@Modulo", Parameters, ds_translations, NomeDsTranslations)

            For Each SqlData As SqlDataAdapter In DataAdapterTranslations.Values
                DBHelper.SetDataAdapterTransaction(SqlData, SqlTran)
            Next

            ' AndAlso ensures the question is shown only when there are rows to delete.
            If ds_translations.Tables(NomeDsTranslations).Rows.Count > 0 AndAlso MessageController.Instance.ShowMessage($"Apagar traduções do registo '{CodRegisto}'?", MessageController.enumIcon.Question) = DialogResult.Yes Then
                ' Delete (not RemoveAt, which only detaches the row) so the adapter deletes it; the dataset holds no
                ' languages table.
                For Each linha In ds_translations.Tables(NomeDsTranslations).Select()
                    linha.Delete()
                Next
            Else
                Return Result
            End If

            ' Every loaded row was just deleted on this path, so GetChanges holds at least one row
            ' here.
            Dim _dsMudancas As DataSet = ds_translations.GetChanges()
            For Each SqlData As SqlDataAdapter In DataAdapterTranslations.Values
                SqlData.Update(_dsMudancas)
            Next

            ' With a caller transaction, committing, rolling back and closing the connection are
            ' left to the caller.
            If SQlTransaction Is Nothing Then
                If Not Result.HasErrors Then
                    SqlTran.Commit()
                Else
                    SqlTran.Rollback()
                End If
            End If
        Catch ex As Exception
            If SQlTransaction Is Nothing Then SqlTran?.Rollback()
            Result.SetError(ex)
        Finally
            If SQlTransaction Is Nothing Then
                objConexao.Close()
                SqlTran = Nothing
            End If
        End Try
        Return Result
    End Function


End Class
