' Provides a user control for writing an SQL query, choosing a connection, and picking a value
' column and a description column from the query's result columns. Initialize must run first: it
' stores the default connection string, creates the lazy connection list and binds the pickers,
' and ConnectionStrings throws a null reference before that. Setting SQL, or pressing the test
' button, loads the query's column names into both pickers through ConfiguraComboValorDescricao.
' The test button also runs the query, or just its selected text, and shows the rows in the grid.
' Query variables written as @name become SQL parameters through GetParametrosSql, which can
' prompt for their values.
Imports RalraVan.CommonComponents.ComponentesVisuais
Imports Lanletia.QuavaTia.Controls
Imports Lanletia.GalveTor.Shared.Libraries
Imports System.Text.RegularExpressions
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Extensibility
Imports Lanletia.Shared.Libraries.Helpers
Imports RalraVan.CommonComponents.Extensions

Public Class ExtensibilitySQL
    Private _ReadOnly As Boolean = False
    Private connectionString As String
    ''' <summary>
    ''' Created in Initialize; it is first evaluated when txtConnStr.Initialize receives
    ''' ConnectionStrings, so the connection list is loaded during Initialize.
    ''' </summary>
    Private _Connections As Lazy(Of List(Of Connection))

    Public Sub New()
        InitializeComponent()
        ' The grid only displays test results, so row editing is switched off.
        Me.grdResultados.AllowNew = False
        Me.grdResultados.AllowUpdate = False
        Me.grdResultados.AllowDelete = False
    End Sub

    Public Sub Initialize(ByVal connectionString As String)
        Me.connectionString = connectionString
        Me._Connections = New Lazy(Of List(Of Connection))(Function() GetConnections(connectionString))
        txtConnStr.Initialize(ConnectionStrings, "Identifier", "Description", New Extensions.Column() {
                              New Extensions.Column With {.FieldName = "Identifier", .Caption = "ID", .Width = 30},
                              New Extensions.Column With {.FieldName = "Description", .Caption = "Descrição", .Width = 100},
                              New Extensions.Column With {.FieldName = "ConnectionString", .Caption = "Conexão"}}.ToList(), False, True, 0)

        ' Both column pickers start with empty lists and are filled once a query's columns are
        ' known.
        cmbValor.Initialize(New List(Of StringHelper), "Identifier", "Identifier", Nothing, False, True, 0)
        cmbDescricao.Initialize(New List(Of StringHelper), "Identifier", "Identifier", Nothing, False, True, 0)
        Me.grdResultados.ShowFindPanel = False
    End Sub

    Public Sub ClearGrdResultados()
        Me.grdResultados.DataSource = Nothing
        Me.grdResultadosView.Columns.Clear()
    End Sub

    ''' <summary>
    ''' Reads the result column names of the query in txtSQL and binds them to both pickers,
    ''' returning any error collected by DBHelper instead of showing it.
    ''' </summary>
    Private Function ConfiguraComboValorDescricao(ByVal parametrosSql() As Object) As BError
        Dim _BError As New BError
        Dim lstColunas As ArrayList
        If Not String.IsNullOrEmpty(txtSQL.EditValue) Then
            WaitFormController.Instance.ShowWaitForm()
            lstColunas = ArrayList.Synchronized(New ArrayList)
            ' A non-zero selection in txtConnStr takes that connection. If the id is not in
            ' ConnectionStrings, lstColunas stays the empty list created above, so the pickers
            ' become empty.
            If txtConnStr.EditValue IsNot Nothing AndAlso txtConnStr.EditValue <> 0 Then
                Dim connection = ConnectionStrings.FirstOrDefault(Function(c) c.Identifier = CInt(txtConnStr.EditValue))
                If connection IsNot Nothing Then
                    lstColunas = DBHelper.GetListaColunasDeQuery(connection.ConnectionString, BUtils.ACStr(txtSQL.EditValue), parametrosSql, _BError)
                End If
            Else
                lstColunas = DBHelper.GetListaColunasDeQuery(Me.connectionString, BUtils.ACStr(txtSQL.EditValue), parametrosSql, _BError)
            End If

            ' When DBHelper returns Nothing, the pickers keep whatever list they had before.
            If lstColunas IsNot Nothing Then
                lstColunas.Sort()
                Dim lstItens As New List(Of StringHelper)
                For Each item In lstColunas
                    lstItens.Add(New StringHelper(CStr(item), CStr(item)))
                Next
                ' Both pickers share the same list instance.
                Me.cmbValor.Properties.DataSource = lstItens
                Me.cmbDescricao.Properties.DataSource = lstItens
                ' A query that returns only one column, such as "select nome from t", fills both
                ' pickers with that column.
                If lstItens.Count = 1 Then
                    Me.cmbValor.EditValue = lstItens.FirstOrDefault.Identifier
                    Me.cmbDescricao.EditValue = lstItens.FirstOrDefault.Identifier
                End If
            End If
            WaitFormController.Instance.CloseWaitForm()
        Else
            ' An empty query clears both pickers but leaves their current values.
            Me.cmbValor.Properties.DataSource = Nothing
            Me.cmbDescricao.Properties.DataSource = Nothing
        End If
        Return _BError
    End Function

    Private Sub btnTestar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestar.Click
        Me.grdResultadosView.Columns.Clear()
        If Not String.IsNullOrWhiteSpace(txtSQL.EditValue) Then

            Dim select_text As String
            ' Running only the selected text lets a part of a longer script be tested on its own.
            If Not String.IsNullOrWhiteSpace(txtSQL.SelectedText) Then
                select_text = txtSQL.SelectedText
            Else
                select_text = txtSQL.EditValue
            End If

            Dim ds As New DataSet
            ' Passing True may open the variable dialog, so values entered there are used when the
            ' query runs.
            Dim parametrosSql() As Object = GetParametrosSql(select_text, True)

            ' With no selection, the prompted parameters are reused for the column lookup. With a
            ' selection, the column lookup uses the full text, and its parameters are built
            ' without prompting and keep empty values.
            Dim _BError As BError = ConfiguraComboValorDescricao(If(String.IsNullOrWhiteSpace(txtSQL.SelectedText), parametrosSql, GetParametrosSql(ACStr(txtSQL.EditValue), False)))

            If _BError.HasNoErrors Then
                WaitFormController.Instance.ShowWaitForm()
                Try
                    ' Unlike the column lookup, an id that is not in ConnectionStrings here falls
                    ' back to the default connection string.
                    If txtConnStr.EditValue IsNot Nothing AndAlso txtConnStr.EditValue <> 0 AndAlso ConnectionStrings.Any(Function(c) c.Identifier = ConnStrID) Then
                        DBHelper.FillDataSet(ConnectionStrings.FirstOrDefault(Function(c) c.Identifier = ConnStrID).ConnectionString, select_text, parametrosSql, ds, "Table")
                    Else
                        DBHelper.FillDataSet(Me.connectionString, select_text, parametrosSql, ds, "Table")
                    End If
                Catch ex As Exception
                    ' Query failures are collected into the same BError, so one message shows
                    ' either column or execution errors.
                    _BError.SetError(ex.Message, BError.enumErrorType.SQLException)
                End Try
            End If
            If _BError.HasErrors Then
                MessageController.Instance.ShowMessage(_BError)
            End If
            WaitFormController.Instance.CloseWaitForm()

            ' If the fill did not create "Table", this binds Nothing and the grid is cleared.
            Me.grdResultados.DataSource = ds.Tables("Table")
        End If
    End Sub

    Public Property [ReadOnly] As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(value As Boolean)
            Me.txtConnStr.Properties.ReadOnly = value
            Me.txtSQL.Properties.ReadOnly = value
            Me.cmbValor.Properties.ReadOnly = value
            Me.cmbDescricao.Properties.ReadOnly = value
            Me.chkLimitaLista.Properties.ReadOnly = value
            _ReadOnly = value
            ' Switching the mode discards the last test results.
            Me.grdResultados.DataSource = Nothing
        End Set
    End Property

    Public ReadOnly Property ConnectionStrings() As List(Of Connection)
        Get
            Return _Connections.Value
        End Get
    End Property

    Public Property ConnStrID() As Integer?
        Get
            ' Returns Nothing when no connection is selected.
            Return BUtils.ACIntNullable(txtConnStr.Value)
        End Get
        Set(value As Integer?)
            Me.txtConnStr.Value = value
        End Set
    End Property

    Public Property SQL() As String
        Get
            Return BUtils.ACStr(txtSQL.EditValue)
        End Get
        Set(value As String)
            txtSQL.EditValue = BUtils.ACStr(value)
            ' A new query immediately refreshes the column pickers without prompting for
            ' variables. Set SQL before ColunaValor and ColunaDescricao so their values can be
            ' checked against the new list.
            Dim _ACError As BError = ConfiguraComboValorDescricao(GetParametrosSql(CStr(Me.txtSQL.EditValue), False))
            If _ACError.HasErrors Then
                MessageController.Instance.ShowMessage(_ACError)
            End If
        End Set
    End Property

    Public Property ColunaValor As String
        Get
            Return BUtils.ACStr(cmbValor.EditValue)
        End Get
        Set(value As String)
            ' The value is always stored. An unknown column only gets an error text with the
            ' rejected name, and no list means nothing to check against.
            If Me.cmbValor.Properties.DataSource IsNot Nothing Then
                If Not CType(cmbValor.Properties.DataSource, List(Of StringHelper)).Any(Function(v) v.Identifier = value) Then
                    Me.cmbValor.ErrorText = $"{DictionaryController.Instance.GetDictionaryValue("Valor inválido.")} ({value})"
                Else
                    Me.cmbValor.ErrorText = String.Empty
                End If
            Else
                Me.cmbValor.ErrorText = String.Empty
            End If
            Me.cmbValor.EditValue = BUtils.ACStr(value)
        End Set
    End Property

    Public Property ColunaDescricao As String
        Get
            Return BUtils.ACStr(cmbDescricao.EditValue)
        End Get
        Set(value As String)
            ' Follows the same rules as ColunaValor, applied to the description picker.
            If Me.cmbDescricao.Properties.DataSource IsNot Nothing Then
                If Not CType(cmbDescricao.Properties.DataSource, List(Of StringHelper)).Any(Function(v) v.Identifier = value) Then
                    Me.cmbDescricao.ErrorText = $"{DictionaryController.Instance.GetDictionaryValue("Valor inválido.")} ({value})"
                Else
                    Me.cmbDescricao.ErrorText = String.Empty
                End If
            Else
                Me.cmbDescricao.ErrorText = String.Empty
            End If
            Me.cmbDescricao.EditValue = BUtils.ACStr(value)
        End Set
    End Property

    Public Property SQLLimitaLista() As String
        Get
            If Not BUtils.ACBool(chkLimitaLista.EditValue) Then
                ' The checkbox is kept as an "S"/"N" flag.
                Return "N"
            Else
                Return "S"
            End If
        End Get
        Set(value As String)
            If Not String.IsNullOrEmpty(value) Then
                ' Only an exact, case-sensitive "S" checks the box. Any other text, such as "s",
                ' unchecks it.
                chkLimitaLista.EditValue = value.Equals("S")
            Else
                chkLimitaLista.EditValue = False
            End If
        End Set
    End Property

    Public Shared Function GetParametrosSql(ByVal query As String, ByVal validarTotalmenteQuery As Boolean) As Object()
        Dim _Key As List(Of Key) = ObtemVariaveisQuery(query, validarTotalmenteQuery)
        Dim aParameters() As Object = Nothing
        ' The array is reset before any keys are added.
        DBHelper.LimpaParametros(aParameters)

        If _Key IsNot Nothing AndAlso _Key.Any() Then
            ' Dots become underscores, so @cli.id is sent as parameter @cli_id. A key whose Value
            ' is Nothing is sent as DBNull.
            _Key.ForEach(Sub(key) DBHelper.AdicionaParametros(aParameters, $"@{key.Name.Replace(".", "_")}", DBHelper.TypeToSqlDbType(key.Type), IIf(key.Value IsNot Nothing, key.Value, DBNull.Value)))
        End If

        Return aParameters
    End Function

    Private Shared Function ObtemVariaveisQuery(ByVal query As String, ByVal validarTotalmenteQuery As Boolean) As List(Of Key)
        Dim listaKeys As New List(Of Key)

        ' Matches @ followed by word characters, dots, $ or #. For example, "where a = @Cod and b
        ' = @cod" yields two matches. The 100 ms limit makes a slow match throw
        ' RegexMatchTimeoutException.
        For Each Variable As Match In New Regex("@([\w.$#]+)", RegexOptions.None, TimeSpan.FromMilliseconds(100)).Matches(query)
            ' Variables accepted by DBHelper.VerificaVariavelDeclarada are skipped. Names are
            ' compared case-insensitively, so @Cod and @cod give one key that keeps the first
            ' spelling.
            If Not DBHelper.VerificaVariavelDeclarada(query, Variable.Value) AndAlso Not listaKeys.Any(Function(r) r.Name.ToLower = Variable.Value.Substring(1).ToLower) Then
                listaKeys.Add(New Key With {
                              .Name = Variable.Value.Substring(1),
                              .Value = String.Empty,
                              .Type = Variable.Value.GetType()})
            End If
        Next

        If validarTotalmenteQuery AndAlso listaKeys IsNot Nothing AndAlso listaKeys.Any() Then
            ' The dialog gets the same list instance that is returned below, and it opens only
            ' when validation is asked for and at least one variable was found.
            Using _listagem = New ListagemVariablesEditForm
                _listagem.Variables = listaKeys
                _listagem.ShowDialog()
            End Using
        End If

        Return listaKeys
    End Function


End Class
