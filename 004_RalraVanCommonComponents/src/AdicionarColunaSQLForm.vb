' Lets a user define a column whose value comes from a SQL query, give it a name and choose
' whether it reloads automatically. A grid lists the available fields, and double-clicking one
' inserts it into the query editor as an "@" parameter at the cursor. On save, the query is
' validated in two steps. First, every "@" parameter must come from the field list. Then the query
' is run against the connection, and it fails if the result has more than one row or more than one
' column. Only a query that passes updates the public properties and sets the dialog result to OK,
' so callers should read those properties afterwards.
Imports System.Text.RegularExpressions
Imports Lanletia.Shared.Libraries.Helpers
Imports Lanletia.GalveTor.Shared.Libraries
Imports RalraVan.CommonComponents.Extensions

Public Class AdicionarColunaSQLForm
    ''' <summary>
    ''' Serves both as the grid's data source and as the list of parameter names that ValidarQuery
    ''' accepts.
    ''' </summary>
    Private Property Campos As List(Of StringHelper)
    Public Property Query As String
    Public Property NomeColuna As String
    Public Property RecarregarAutomaticamente As Boolean
    Public Property Conexao As String

    ''' <summary>
    ''' Used for a new column. Query and NomeColuna stay empty, so the editors keep their designer
    ''' values.
    ''' </summary>
    Public Sub New(conexao As String, campos As List(Of StringHelper))
        Me.Campos = campos
        Me.Conexao = conexao
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Used to edit an existing column. The values are stored before InitializeComponent so that
    ''' the Load handler can copy them into the editors.
    ''' </summary>
    Public Sub New(conexao As String, campos As List(Of StringHelper), query As String,
                   nomeColuna As String, recarregarAutomaticamente As Boolean)
        Me.Campos = campos
        Me.Conexao = conexao
        Me.Query = query
        Me.RecarregarAutomaticamente = recarregarAutomaticamente
        Me.NomeColuna = nomeColuna
        Me.InitializeComponent()
    End Sub

    Private Sub AdicionarColunaSQLForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.grdCampos.SetBaseConfiguration()

        Me.grdCamposView.AddColumn(New Extensions.Extensions.Column() With {.Caption = "Campo", .FieldName = "Description", .Visible = True})
        Me.grdCamposView.AddColumn(New Extensions.Extensions.Column() With {.Caption = "Nome parâmetro", .FieldName = "Identifier", .Visible = False})

        For Each col As DevExpress.XtraGrid.Columns.GridColumn In Me.grdCamposView.Columns
            col.OptionsColumn.AllowEdit = False
        Next

        Me.grdCampos.AllowDelete = False
        Me.grdCampos.AllowNew = False
        Me.grdCampos.AllowUpdate = False

        Me.grdCamposView.BestFitColumns()
        Me.grdCamposView.OptionsView.ShowAutoFilterRow = False
        Me.grdCamposView.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Default
        Me.grdCamposView.OptionsView.ShowGroupPanel = False
        Me.grdCampos.ShowFindPanel = False
        Me.grdCamposView.OptionsView.ShowFooter = False

        ' The stored values are shown only when both the query and the column name are non-empty.
        ' Otherwise none of the three editors is filled, including the reload checkbox.
        If Not String.IsNullOrEmpty(Me.Query) AndAlso Not String.IsNullOrEmpty(Me.NomeColuna) Then
            Me.editSqlQuery.EditValue = Me.Query
            Me.editNomeColuna.EditValue = Me.NomeColuna
            Me.editRecarregarAutomaticamente.EditValue = Me.RecarregarAutomaticamente
        End If

        Me.grdCampos.DataSource = Campos
        Me.grdCampos.RefreshDataSource()
    End Sub

    Private Sub grdCamposView_DoubleClick(sender As Object, e As EventArgs) Handles grdCamposView.DoubleClick
        Dim selectedRow As StringHelper = CType(Me.grdCamposView.GetFocusedRow(), StringHelper)

        If (selectedRow IsNot Nothing) Then
            Dim cursorPosition = Me.editSqlQuery.SelectionStart
            ' Inserts "@" plus the field's Identifier at the cursor. For example, with the cursor
            ' at 10 and Identifier "Id", the text "@Id" is inserted and the cursor moves to 13,
            ' which is 10 + 2 + 1.
            Me.editSqlQuery.Text = Me.editSqlQuery.Text.Insert(cursorPosition, $"@{selectedRow.Identifier}")
            Me.editSqlQuery.SelectionStart = cursorPosition + selectedRow.Identifier.Length + 1
        End If
    End Sub

    Private Sub OkCancelOperation1_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles OkCancelOperation1.SaveEvent
        If String.IsNullOrEmpty(BUtils.ACStr(Me.editSqlQuery.EditValue)) Then
            MessageController.Instance.ShowMessage("O nome da coluna é obrigatório", MessageController.enumIcon.Information)
            e.Cancel = True
            Exit Sub
        End If

        ' ValidarQuery actually executes the query, so saving makes a database round trip.
        Dim err As BError = Me.ValidarQuery(BUtils.ACStr(Me.editSqlQuery.EditValue))

        If err.HasNoErrors Then
            Me.Query = CStr(Me.editSqlQuery.EditValue)
            Me.NomeColuna = CStr(Me.editNomeColuna.EditValue)
            Me.RecarregarAutomaticamente = BUtils.ACBool(Me.editRecarregarAutomaticamente.EditValue)
            ' Setting DialogResult on a modal form closes it.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            MessageController.Instance.ShowMessage("Erros ao validar a query!", MessageController.enumIcon.[Error])
            MessageController.Instance.ShowMessage(err)
            e.Cancel = True
        End If
    End Sub

    Private Function ValidarQuery(query As String) As BError
        Dim err As New BError()

        Try
            ' Matches "@" followed by letters, digits, '.', '#' or '-'. In "where id =
            ' @Cliente.Id", it matches "@Cliente.Id".
            Dim pattern As String = "@[a-zA-Z0-9.#-]+"
            Dim paramRegex As Regex = New Regex(pattern, RegexOptions.None, TimeSpan.FromSeconds(5))

            Dim words = paramRegex.Matches(query)

            For Each w As Match In words
                ' The comparison is case-sensitive. The first unknown parameter returns at once,
                ' so the database is never queried.
                If (Not Me.Campos.Select(Function(c) $"@{c.Identifier}").Contains(w.Value)) Then
                    err.SetError("Um dos parâmetros inseridos na query não pertence à lista de campos. Por favor utilize a grelha para selecionar parâmetros.", BError.enumErrorType.Validate)
                    Return err
                End If
            Next

            Dim parameters As Object() = ExtensibilitySQL.GetParametrosSql(query, True)
            Dim ds As New DataSet()

            ' Runs the query with the parameters built from its own text and puts the result in a
            ' table named "TabelaTeste".
            DBHelper.FillDataSet(Me.Conexao, query, parameters, ds, "TabelaTeste")

            If (ds.Tables("TabelaTeste").Rows.Count > 1 OrElse ds.Tables("TabelaTeste").Columns.Count > 1) Then
                err.SetError("A query só pode devolver 1 coluna com 1 linha. Por favor verifique a query", BError.enumErrorType.Validate)
            End If
        Catch ex As Exception
            err.SetError(ex.Message, BError.enumErrorType.Validate)
            BError.LogSystemError(ex)
        End Try

        Return err
    End Function
End Class
