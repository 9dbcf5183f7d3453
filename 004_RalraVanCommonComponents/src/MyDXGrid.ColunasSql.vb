' Lets a DevExpress grid carry extra columns whose field names start with "AmbSql" and whose Tag
' holds a JSON query definition. It also has helpers for building columns and lookup editors,
' pinning columns, shared layout lists and file export. Recomputing a SQL column starts from the
' edit dialog or a data source change and goes into RecarregarColunasSQL. That method collects the
' tags, and ObterTabelaGrelha copies the referenced cells of every data row into a DataTable,
' which is sent as XML in one batch where each query runs once per row. Results come back keyed by
' data-source row index and field name and are merged into ValoresColunasSQL before the grid
' refreshes. Field names containing '.' appear as '#' in queries and as '_x0023_' inside the XML.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Lanletia.[Shared].Libraries
Imports Lanletia.[Shared].Libraries.Helpers
Imports Lanletia.GalveTor.[Shared].Libraries
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports Newtonsoft.Json


Partial Public Class MyDXGrid
    Inherits GridControl
    Implements IAControl
#Region "Coluna Sql"

    ''' <summary>
    ''' Edits an existing SQL column of the focused view: the stored JSON tag supplies the current
    ''' query and reload flag to the dialog, and on OK the caption and a freshly serialized tag
    ''' replace the old ones. Values are recomputed at once only when the reload flag is set,
    ''' through RecarregarColunasSQL for this single field.
    ''' </summary>
    Private Sub AlterarColunaUnboundSQL(fieldName As String)

        Dim gv = TryCast(Me.FocusedView, GridView)

        If gv IsNot Nothing Then
            Dim campos As List(Of StringHelper) = ObterCamposView(gv)
            Dim caption As String = gv.Columns(fieldName).Caption

            Dim tag = JsonConvert.DeserializeObject(Of TagColunaSQL)(BUtils.ACStr(gv.Columns(fieldName).Tag))
            Dim queryColuna As String = tag.Query
            Dim recarregarSQLAuto As Boolean = tag.RecarregarDadosAutomatico

            ' The dialog gets the connection and the field list from ObterCamposView, so a query
            ' can name grid fields as parameters in their '#' form.
            Using adicionarColunaSQLForm As New AdicionarColunaSQLForm(Me.StConnection, campos, queryColuna, caption, recarregarSQLAuto)

                If adicionarColunaSQLForm.ShowDialog() = DialogResult.OK Then
                    gv.Columns(fieldName).Caption = adicionarColunaSQLForm.NomeColuna
                    gv.Columns(fieldName).Tag = JsonConvert.SerializeObject(New TagColunaSQL With {
                        .Query = adicionarColunaSQLForm.Query,
                        .RecarregarDadosAutomatico = adicionarColunaSQLForm.RecarregarAutomaticamente
                    })
                    If (adicionarColunaSQLForm.RecarregarAutomaticamente) Then
                        RecarregarColunasSQL(gv, New List(Of String) From {fieldName})
                    End If

                    Call MessageController.Instance.ShowMessage("Coluna validada e alterada com sucesso!", MessageController.enumIcon.Success)
                End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Removes the column only after the user answers Yes; entries already cached in
    ''' ValoresColunasSQL for that field are not touched here.
    ''' </summary>
    Private Sub EliminarColunaSQL(fieldName As String)
        Dim gv = TryCast(Me.FocusedView, GridView)

        If gv IsNot Nothing Then
            If MessageController.Instance.ShowMessage("De certeza que pretende eliminar esta coluna?", MessageController.enumIcon.Question, MessageController.enumButtons.YesNo) = DialogResult.Yes Then
                gv.Columns.Remove(gv.Columns(fieldName))
                Call MessageController.Instance.ShowMessage("Coluna removida com sucesso!", MessageController.enumIcon.Success)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Whenever a non-null data source is bound and the main view is a GridView, the view is handed
    ''' to RecarregarColunasSQLAutomaticas so SQL columns can be refilled for the new rows.
    ''' </summary>
    Private Sub MyDXGrid_DataSourceChanged(sender As Object, e As EventArgs) Handles Me.DataSourceChanged
        If (Me.DataSource IsNot Nothing) Then
            If (TypeOf CType(sender, GridControl).MainView Is GridView) Then
                RecarregarColunasSQLAutomaticas(CType(CType(sender, GridControl).MainView, GridView))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Recomputes the named SQL columns for the view's data rows in one database round trip.
    ''' Nothing happens unless at least one requested name starts with "AmbSql"; requested names
    ''' that are not SQL columns of the view are ignored, as are columns whose tag yields no
    ''' TagColunaSQL.
    ''' </summary>
    Private Sub RecarregarColunasSQL(ByRef view As GridView, colunasACarregar As List(Of String))
        If Not view Is Nothing Then
            If colunasACarregar.Any(Function(c) c.StartsWith("AmbSql")) Then
                ' The wait form is closed in Finally, so it also disappears when the query throws;
                ' the exception itself is only logged.
                WaitFormController.Instance.ShowWaitForm("A carregar colunas", String.Empty)
                Try

                    Dim tagsColunasASerRecarregadas = New Dictionary(Of String, TagColunaSQL)

                    For Each column As GridColumn In view.Columns
                        If (colunasACarregar.Contains(column.FieldName) AndAlso column.FieldName.StartsWith("AmbSql")) Then

                            Dim tag = JsonConvert.DeserializeObject(Of TagColunaSQL)(BUtils.ACStr(column.Tag))
                            If (tag IsNot Nothing) Then
                                tagsColunasASerRecarregadas.Add(column.FieldName, tag)
                                column.OptionsColumn.AllowEdit = True
                            End If
                        End If
                    Next

                    Dim valoresRefrescados = ObterValoresColunasSQL(view, tagsColunasASerRecarregadas)
                    ' Keys are (data-source row index, field name), so a refresh overwrites
                    ' existing entries for the same cell and adds new ones, while entries for rows
                    ' or columns not returned stay as they were.
                    For Each kvp In valoresRefrescados
                        If ValoresColunasSQL.ContainsKey(kvp.Key) Then
                            ValoresColunasSQL(kvp.Key) = kvp.Value
                        Else
                            ValoresColunasSQL.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    RefreshDataSource()
                    view.RefreshData()
                Catch ex As Exception
                    BError.LogSystemError(ex)
                Finally
                    WaitFormController.Instance.CloseWaitForm()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one batch that evaluates every given query for every grid row. The grid data goes as
    ''' a single XML parameter, and dynamic SQL turns each row element into a row of a CTE named
    ''' Grelha with one NVARCHAR(MAX) column per element. Each query becomes a scalar subquery
    ''' column aliased by its field name. An empty dictionary comes back when the grid has no data
    ''' rows.
    ''' </summary>
    Private Function ObterValoresColunasSQL(view As GridView, colunasSqlTags As Dictionary(Of String, TagColunaSQL)) As Dictionary(Of (Integer, String), String)
        Dim tabelaDados As DataTable = ObterTabelaGrelha(view, colunasSqlTags.Values.ToList)

        If (tabelaDados Is Nothing OrElse tabelaDados.Rows.Count = 0) Then
            Return New Dictionary(Of (Integer, String), String)
        Else
            Dim valoresRefrescados As New Dictionary(Of (Integer, String), String)
            Dim xmlGrelha As String = ExportarDadosParaXml(tabelaDados)
            Dim parametros() As Object = Nothing
            DBHelper.LimpaParametros(parametros)
            DBHelper.AdicionaParametros(parametros, "@xmlData", SqlDbType.Xml, xmlGrelha)
            Dim sql As New StringBuilder
            sql.AppendLine(" DECLARE @sql NVARCHAR(MAX) = '' ")
            sql.AppendLine(" DECLARE @cols TABLE (ColName NVARCHAR(100)) ")
            sql.AppendLine(" DECLARE @colName NVARCHAR(100) ")
            sql.AppendLine("  ")
            ' Column names are discovered from the XML itself, so only elements present in at
            ' least one row become Grelha columns; RowHandle is one of them.
            sql.AppendLine(" INSERT INTO @cols(ColName) ")
            sql.AppendLine(" SELECT DISTINCT x.value('local-name(.)', 'NVARCHAR(100)') ")
            sql.AppendLine(" FROM @xmlData.nodes('/DocumentElement/TabelaColunaSQL/*') AS T(x) ")
            sql.AppendLine("  ")
            sql.AppendLine(" SET @sql = 'WITH Grelha AS (SELECT ' ")
            sql.AppendLine(" SELECT @sql = @sql +  ")
            ' Each element becomes T.C.value('(Name)[1]','NVARCHAR(MAX)') AS [Name], ", so every
            ' parameter reaches the queries as text.
            sql.AppendLine("     'T.C.value(''(' + ColName + ')[1]'', ''NVARCHAR(MAX)'') AS [' + ColName + '], ' ")
            sql.AppendLine(" FROM @cols ")
            sql.AppendLine("  ")
            sql.AppendLine(" -- Trim trailing comma ")
            ' SQL Server's LEN ignores trailing spaces, so taking one character less than that
            ' length cuts off both the final comma and the space after it.
            sql.AppendLine(" SET @sql = LEFT(@sql, LEN(@sql) - 1) ")
            sql.AppendLine("  ")
            sql.AppendLine(" SET @sql = @sql + ' ")
            sql.AppendLine(" FROM @xmlData.nodes(''/DocumentElement/TabelaColunaSQL'') AS T(C) )  ")
            sql.AppendLine("  ")
            sql.AppendLine(" SELECT  RowHandle ")
            For Each colunaSql In colunasSqlTags
                ' Example: SELECT Nome FROM Cliente WHERE Id = @Cliente#Id becomes (SELECT Nome
                ' FROM Cliente WHERE Id = Grelha.Cliente_x0023_Id) [AmbSql1]. Every '@' turns into
                ' a Grelha column reference, quotes are doubled because the text sits inside the
                ' @sql literal, and '#' becomes _x0023_ because WriteXml encoded the element name
                ' that way.
                sql.AppendLine($" ,({colunaSql.Value.Query.Replace("@", "Grelha.").Replace("'", "''").Replace("#", "_x0023_")}) [{colunaSql.Key}] ")
            Next
            sql.AppendLine(" FROM Grelha' ")
            sql.AppendLine("  ")
            sql.AppendLine(" -- Execute dynamic SQL ")
            ' The XML is passed again into the dynamic statement, because a variable of the outer
            ' batch is not visible inside sp_executesql.
            sql.AppendLine(" EXEC sp_executesql @sql, N'@xmlData XML', @xmlData = @xmlData ")


            Dim result = DBHelper.ExecuteDataSet(StConnection, sql.ToString, parametros)

            ' Every column other than RowHandle is a query result; its value is stored as a string
            ' through BUtils.ACStr, keyed by the RowHandle the row came back with.
            If result.Tables(0) IsNot Nothing AndAlso result.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In result.Tables(0).Rows
                    For Each column As DataColumn In result.Tables(0).Columns
                        If (column.ColumnName <> "RowHandle") Then
                            valoresRefrescados.Add((BUtils.ACInt(row("RowHandle")), column.ColumnName), BUtils.ACStr(row(column.ColumnName)))
                        End If

                    Next
                Next
            End If

            Return valoresRefrescados
        End If
    End Function
    ''' <summary>
    ''' Builds the table that is sent as XML: a RowHandle column plus one string column for each
    ''' distinct parameter, across all given queries, that names a view column. It has one row per
    ''' data row of the view, so rows removed by a filter are not sent.
    ''' </summary>
    Private Function ObterTabelaGrelha(view As GridView, colunasSqlTags As List(Of TagColunaSQL)) As DataTable
        Dim tabelaGrelha As New DataTable("TabelaColunaSQL")
        tabelaGrelha.Columns.Add("RowHandle", GetType(Integer))
        For Each tag As TagColunaSQL In colunasSqlTags
            ' A parameter only becomes a table column when a view column's FieldName equals it
            ' exactly, or equals it once '#' is read as '.'.
            For Each param As Match In New Regex("@([\w.$#]+)", RegexOptions.None, TimeSpan.FromSeconds(5)).Matches(tag.Query)
                Dim lambdaParam As String = param.Value.Substring(1)
                If (view.Columns.Any(Function(c) c.FieldName.Equals(lambdaParam) OrElse c.FieldName.Equals(lambdaParam.Replace("#", ".")))) Then
                    ' A parameter used several times, in one query or in several, becomes a single
                    ' column; the name keeps its '#' form so the XML element matches what the
                    ' rewritten query reads.
                    If (Not tabelaGrelha.Columns.Contains(lambdaParam)) Then
                        tabelaGrelha.Columns.Add(lambdaParam, GetType(String))
                    End If
                    Continue For
                End If
            Next
        Next

        For i As Integer = 0 To view.DataRowCount - 1
            Dim newRow As DataRow = tabelaGrelha.NewRow
            ' RowHandle holds the row's data source index rather than its position in the view, so
            ' results stay tied to the same record after sorting or grouping.
            newRow("RowHandle") = view.GetDataSourceRowIndex(i)
            For Each column As DataColumn In tabelaGrelha.Columns
                If (column.ColumnName <> "RowHandle") Then
                    ' The '#' in the column name is mapped back to '.' to read the real field. A
                    ' null cell becomes DBNull, which WriteXml leaves out, so the query sees NULL
                    ' for it.
                    Dim cellValue = view.GetRowCellValue(i, column.ColumnName.Replace("#", "."))
                    If Not cellValue Is Nothing Then
                        newRow(column.ColumnName) = cellValue
                    Else
                        newRow(column.ColumnName) = DBNull.Value
                    End If
                End If

            Next
            tabelaGrelha.Rows.Add(newRow)
        Next


        Return tabelaGrelha
    End Function
    ''' <summary>
    ''' For a table outside a DataSet, WriteXml wraps the rows in DocumentElement and names each row
    ''' element after the table, giving the /DocumentElement/TabelaColunaSQL paths the batch
    ''' queries. IgnoreSchema leaves out the inline XSD.
    ''' </summary>
    Private Function ExportarDadosParaXml(tabelaDados As DataTable) As String
        Using stringWriter = New StringWriter()
            ' Write the DataTable as XML to the StringWriter
            tabelaDados.WriteXml(stringWriter, XmlWriteMode.IgnoreSchema)

            Return stringWriter.ToString()
        End Using
    End Function
    Private Function ObterParametrosColunaSql(query As String, row As Integer, view As GridView) As Object()
        Dim parametros() As Object = Nothing
        Dim parametrosColunaAdicionados As New List(Of String)
        DBHelper.LimpaParametros(parametros)

        For Each param As Match In New Regex("@([\w.$]+)", RegexOptions.None, TimeSpan.FromSeconds(5)).Matches(query)
            If DBHelper.VerificaVariavelDeclarada(query, param.Value) = False Then
                Dim lambdaParam As String = param.Value.Substring(1)
                If (Not parametrosColunaAdicionados.Any(Function(p) p.Equals(lambdaParam))) Then
                    If (view.Columns.Any(Function(c) c.FieldName.Equals(lambdaParam))) Then
                        parametrosColunaAdicionados.Add(lambdaParam)
                        Dim val = BUtils.ACStr(view.GetRowCellValue(row, lambdaParam))
                        DBHelper.AdicionaParametros(parametros, param.Value, DBHelper.TypeToSqlDbType(GetType(String)), val)
                        Continue For
                    ElseIf (view.Columns.Any(Function(c) c.FieldName.Equals(lambdaParam.Replace("#", ".")))) Then
                        lambdaParam = lambdaParam.Replace("#", ".")
                        parametrosColunaAdicionados.Add(lambdaParam)
                        Dim val = BUtils.ACStr(view.GetRowCellValue(row, lambdaParam))
                        DBHelper.AdicionaParametros(parametros, param.Value, DBHelper.TypeToSqlDbType(GetType(String)), val)
                        Continue For
                    End If


                End If
            End If


        Next
        Return parametros
    End Function
    ''' <summary>
    ''' Lists each column as field name and caption for the query dialog, with '.' written as '#'. A
    ''' dotted name such as Cliente.Nome would turn into the multi-part Grelha.Cliente.Nome once '@'
    ''' is rewritten, whereas Cliente#Nome stays a single column reference.
    ''' </summary>
    Private Function ObterCamposView(view As GridView) As List(Of StringHelper)
        Dim campos As New List(Of StringHelper)

        For Each coluna As GridColumn In view.Columns
            campos.Add(New StringHelper(coluna.FieldName.Replace(".", "#"), coluna.GetCaption))
        Next

        Return campos
    End Function

#End Region

    ''' <summary>
    ''' Pins a column of the focused view. Pinning turns off automatic column width and best-fits
    ''' the columns, so the view can scroll horizontally past the pinned ones; unpinning leaves
    ''' those settings as they are.
    ''' </summary>
    Private Sub FixarColuna(fieldName As String, tipoFixar As FixedStyle)
        Dim gv = TryCast(Me.FocusedView, GridView)

        If gv IsNot Nothing Then
            gv.Columns(fieldName).Fixed = tipoFixar

            If tipoFixar <> FixedStyle.None Then
                gv.OptionsView.ColumnAutoWidth = False
                gv.BestFitColumns()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds the field to the view if it is missing, as a visible or hidden column; for an existing
    ''' column Visible is ignored, and caption, width and editor are overwritten. When both EditObj
    ''' and EditMask are given, the masked text editor wins because it is assigned last.
    ''' </summary>
    Public Shared Sub MyDXGridAddGridColumn(ByVal GridView As GridView, ByVal FieldName As String, ByVal Caption As String, ByVal Width As Integer,
                                            Optional ByVal EditObj As Object = Nothing,
                                            Optional ByVal Visible As Boolean = True,
                                            Optional ByVal EditMask As String = Nothing,
                                            Optional ByVal MaskType As DevExpress.XtraEditors.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None)

        With GridView
            If .Columns(FieldName) Is Nothing Then
                If Visible Then
                    .Columns.AddVisible(FieldName)
                Else
                    .Columns.AddField(FieldName)
                End If
            End If
            .Columns(FieldName).Caption = Caption
            .Columns(FieldName).FieldName = FieldName
            .Columns(FieldName).Width = Width
            If Not EditObj Is Nothing Then
                .Columns(FieldName).ColumnEdit = EditObj
            End If
            If Not String.IsNullOrEmpty(EditMask) Then
                Dim rte As New RepositoryItemTextEdit
                rte.Mask.UseMaskAsDisplayFormat = True
                rte.Mask.EditMask = EditMask
                rte.Mask.MaskType = MaskType
                .Columns(FieldName).ColumnEdit = rte
            End If
        End With
    End Sub
    ''' <summary>
    ''' PopulateColumns creates one lookup column per source field, so ValueMember and DisplayMember
    ''' must be field names there for the width and caption lines to find their columns. Null input
    ''' is allowed and shows as empty text, and the KeyDown handler lets Delete clear the value.
    ''' </summary>
    Public Shared Function MyDXGridGetCombo(ByVal DataSource As Object, ByVal ValueMember As String, ByVal DisplayMember As String, ByVal CaptionValueMember As String, ByVal CaptionDisplayMember As String, Optional ByVal Width As Integer = 50) As RepositoryItemLookUpEdit
        Dim RIL As New RepositoryItemLookUpEdit

        With RIL
            .DataSource = Nothing
            .DataSource = DataSource
            .DisplayMember = DisplayMember
            .ValueMember = ValueMember
            .PopulateColumns()
            .Columns(ValueMember).Width = Width
            .Columns(ValueMember).Caption = CaptionValueMember
            .Columns(DisplayMember).Caption = CaptionDisplayMember
            .AllowNullInput = DefaultBoolean.True
            .NullText = String.Empty

            AddHandler RIL.KeyDown, AddressOf EditorKeyDown
        End With
        Return RIL
    End Function
    ''' <summary>
    ''' Each editor created from the repository item raises this event itself, which is why sender
    ''' is cast to LookUpEdit; setting EditValue to Nothing empties the selection.
    ''' </summary>
    Private Shared Sub EditorKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Delete Then CType(sender, DevExpress.XtraEditors.LookUpEdit).EditValue = Nothing
    End Sub

#Region " Bookmark Layouts "

    <Browsable(False)>
    <DefaultValue(False)>
    Public ReadOnly Property MenuLayoutManager As Boolean
        Get
            ' When the nullable backing field was never set, the result is False.
            Return _MenuLayoutManager.GetValueOrDefault()
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Shared fields: one layout list and one search history serve every grid instance in the
    ''' process, and the setters replace the list for all instances at once.
    ''' </summary>
    Private Shared _Layouts As New List(Of LayoutManager.Layout)
    Private Shared _ModuleSearchHistory As New List(Of String)

    Private Shared Property Layouts As List(Of LayoutManager.Layout)
        Get
            Return _Layouts
        End Get
        Set(value As List(Of LayoutManager.Layout))
            _Layouts = value
        End Set
    End Property
    Private Shared Property ModuleSearchHistory As List(Of String)
        Get
            Return _ModuleSearchHistory
        End Get
        Set(value As List(Of String))
            _ModuleSearchHistory = value
        End Set
    End Property

    <Browsable(False)>
    <DefaultValue(False)>
    Public ReadOnly Property HasLayouts As Boolean
        Get
            ' True only when GetCurrentLayouts returns a non-null list with at least one entry; it
            ' is called twice to check this.
            Return Me.GetCurrentLayouts IsNot Nothing AndAlso Me.GetCurrentLayouts.Count > 0
        End Get
    End Property
    ''' <summary>
    ''' DefaultValue only tells the designer which value need not be serialized; it does not
    ''' initialize the backing field.
    ''' </summary>
    <Browsable(False)>
    <DefaultValue(True)>
    Public Property MenuExportarExcel As Boolean
        Get
            Return _MenuExportarParaExcel
        End Get
        Set(value As Boolean)
            _MenuExportarParaExcel = value
        End Set
    End Property
    Public Property TipoExportacaoExcel As Boolean
        Get
            Return _TipoExportacaoExcel
        End Get
        Set(value As Boolean)
            _TipoExportacaoExcel = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the exporter from the lower-cased file extension. An unknown extension writes
    ''' nothing and raises no error, and so does an empty name, which includes Nothing because VB
    ''' compares it equal to an empty string.
    ''' </summary>
    Public Sub Export(FileName As String)
        If (FileName <> String.Empty) Then

            Select Case System.IO.Path.GetExtension(FileName).ToLower()
                Case ".xlsx"
                    Dim xlsxExportOptions = New XlsxExportOptions
                    ' TextExportMode.Text writes each cell as its displayed text rather than as
                    ' the raw typed value.
                    xlsxExportOptions.TextExportMode = TextExportMode.Text
                    Me.ExportToXlsx(FileName, xlsxExportOptions)
                Case ".xls"
                    Dim xlsxExportOptions = New XlsExportOptions
                    xlsxExportOptions.TextExportMode = TextExportMode.Text
                    Me.ExportToXls(FileName, xlsxExportOptions)
                Case ".csv"
                    Me.ExportToCsv(FileName)
                Case ".html"
                    Me.ExportToHtml(FileName)
                Case ".pdf"
                    Me.ExportToPdf(FileName)
                Case ".rtf"
                    Me.ExportToRtf(FileName)
                Case ".txt"
                    Me.ExportToText(FileName)
                Case ".mht"
                    Me.ExportToMht(FileName)

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a target file; when no extension is typed, the selected filter's
    ''' extension is appended, so the chosen entry decides the format in Export(FileName).
    ''' Cancelling exports nothing.
    ''' </summary>
    Public Sub Export()
        Dim sfd As New SaveFileDialog()
        sfd.Filter = "Excel Files (*.xlsx)|*.xlsx|Excel File Old (*.xls)|*.xls|CSV (*.csv)|*.csv|HTML (*.html)|*.html|Web MHT (*.mht)|*.mht|PDF (*.pdf)|*.pdf|RTF (*.rtf)|*.rtf|TXT (*.txt)|*.txt"
        If sfd.ShowDialog() = DialogResult.OK Then
            Export(sfd.FileName)
        End If
    End Sub

End Class
