Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Lanletia.Shared.Libraries.LayoutManager
Imports RalraVan.CommonInterfaces
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class MyDXGrid
    Inherits DevExpress.XtraGrid.GridControl
    Implements IAControl

#Region "DoClick"

#Region " LayoutManager "
#End Region

    ''' <summary>
    ''' Exports the selected rows of the first grid view, together with the rows of detail views
    ''' tied to those rows, to an .xlsx workbook the user picks. With nothing selected, it only
    ''' shows a message.
    ''' </summary>
    Public Sub ExportaAvancado()

        ' The first GridView among the control's views is treated as the master view. Detail views
        ' are reached through ViewCollection in TrataDataSetParaExportar.
        Dim primeiroView As GridView = MyBase.Views.OfType(Of GridView).FirstOrDefault()

        If primeiroView IsNot Nothing AndAlso primeiroView.SelectedRowsCount > 0 Then

            ' The selected master rows are expanded before the DataSet is built, because the
            ' exported detail rows are read from views matched to the selected rows by
            ' SourceRowHandle.
            Me.ExpandirColapsarLinhasSelecionadas(True)

            Dim saveFiledialog As New SaveFileDialog() With {
                .Filter = $"{DictionaryController.Instance.GetDictionaryValue("Ficheiros Excel")} (*.xlsx)|*.xlsx"
            }

            If saveFiledialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                Dim Ds As DataSet = Me.TrataDataSetParaExportar

                Try
                    WaitFormController.Instance.ShowWaitForm()

                    Using xlSistema As DevExpress.Spreadsheet.Workbook = New DevExpress.Spreadsheet.Workbook()
                        ' One built-in table style is fetched once and reused for the table on
                        ' every sheet.
                        Dim xlEstilo As TableStyle = xlSistema.TableStyles.Item(BuiltInTableStyleId.TableStyleMedium8)

                        For i As Integer = 0 To Ds.Tables.Count - 1
                            ' Empty DataTables are skipped, so a detail level with no exported
                            ' rows gets no sheet.
                            If Ds.Tables(i).Rows.Count > 0 Then
                                Dim currSheet As Worksheet

                                ' A new workbook already holds one sheet, so table 0 reuses it and
                                ' each later table adds a worksheet.
                                If i = 0 Then
                                    currSheet = CType(xlSistema.Sheets.Item(i), Worksheet)
                                Else
                                    currSheet = xlSistema.Worksheets.Add()
                                End If

                                If i <= CType(xlSistema.Sheets, ICollection).Count Then
                                    currSheet.Name = Ds.Tables(i).TableName
                                    ' Import writes the DataTable with its column names as a
                                    ' header row, starting at cell A1 (row 0, column 0).
                                    WorksheetExtensions.Import(currSheet, Ds.Tables(i), True, 0, 0)

                                    ' The used range is exactly the imported block, so the table
                                    ' covers the header and the data. True marks the first row as
                                    ' headers.
                                    Dim currTable As Table = currSheet.Tables.Add(currSheet.GetUsedRange, True)

                                    ' Table names are the sheet name with a "tbl" prefix, e.g. a
                                    ' sheet "gridView1" gives the table "tblgridView1".
                                    currTable.Name = "tbl" & currSheet.Name()
                                    currTable.Style = xlEstilo
                                End If
                            End If
                        Next
                        ' The workbook is saved only after all tables are written, so a failure
                        ' partway through leaves no file from this run.
                        xlSistema.SaveDocument(saveFiledialog.FileName, DocumentFormat.Xlsx)
                    End Using
                    MessageController.Instance.ShowMessage("Ficheiro exportado com sucesso.", MessageController.enumIcon.Success)
                Catch ex As Exception
                    Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(ex)
                    MessageController.Instance.ShowMessage(ex.Message, MessageController.enumIcon.Information)
                Finally
                    WaitFormController.Instance.CloseWaitForm
                End Try
            End If
        Else
            MessageController.Instance.ShowMessage("Não foi selecionada nenhuma linha para exportar.", MessageController.enumIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Builds a DataSet of String columns holding display text. Table 0 has the selected rows of
    ''' the first GridView over its visible columns, and each later table gathers the rows of the
    ''' detail views whose source row is selected, one table per view name.
    ''' </summary>
    Public Function TrataDataSetParaExportar() As DataSet
        Dim rv As New DataSet
        Dim xGrid = MyBase.Views.OfType(Of GridView).FirstOrDefault

        ' FK_Header stays empty when no master column has FK_FieldName. In that case no key column
        ' is added anywhere and the reordering at the end is skipped.
        Dim FK_Header As String = String.Empty
        Dim vColumn As GridColumn = xGrid.Columns.FirstOrDefault(Function(x) x.FieldName = FK_FieldName)

        If vColumn IsNot Nothing Then FK_Header = vColumn.Caption

        ' Table 0 is named after the master view.
        rv.Tables.Add()
        rv.Tables(0).TableName = xGrid.Name
        'Criação das colunas da tabela de exportação
        For i As Integer = 0 To xGrid.VisibleColumns.Count - 1
            ' Columns are named by caption and typed as String because cells receive display text,
            ' not raw values.
            rv.Tables(0).Columns.AddRange(New DataColumn() {New DataColumn(xGrid.VisibleColumns.ElementAt(i).Caption, GetType(String))})
        Next
        'Carregar Linhas selecionadas
        Dim selectedRowsIndexes() As Integer = xGrid.GetSelectedRows

        ' Row j of table 0 matches the j-th selected handle, so Rows(j) is the row just added.
        For j As Integer = 0 To selectedRowsIndexes.Length - 1
            rv.Tables(0).Rows.Add()
            For k As Integer = 0 To xGrid.VisibleColumns.Count - 1
                rv.Tables(0).Rows(j).Item(k) = xGrid.GetRowCellDisplayText(selectedRowsIndexes(j), xGrid.VisibleColumns.Item(k).FieldName)
            Next

            ' When the key column exists but is hidden, it is added once as an extra column after
            ' the visible ones, at index VisibleColumns.Count. For example, with 3 visible columns
            ' the key goes to index 3 and is moved to the front at the end.
            If Not String.IsNullOrEmpty(FK_Header) AndAlso Not xGrid.VisibleColumns.Where(Function(x) x.FieldName.Equals(FK_FieldName)).Any Then
                If Not rv.Tables(0).Columns.Contains(FK_Header) Then
                    rv.Tables(0).Columns.AddRange(New DataColumn() {New DataColumn(FK_Header, GetType(String))})
                End If
                rv.Tables(0).Rows(j).Item(xGrid.VisibleColumns.Count) = xGrid.GetRowCellDisplayText(selectedRowsIndexes(j), FK_FieldName)
            End If
        Next

        ' Agrupar as tabelas pelo nome
        Dim groupedTables = Me.ViewCollection.Where(Function(x) Not TypeOf x Is GridView OrElse DirectCast(x, GridView).IsMasterTabEnabled).ToList().GroupBy(Function(x) x.Name)

        ' groupedTables holds the views that are not GridViews or have master tabs enabled,
        ' grouped by name. Group t fills DataSet table t + 1.
        For t As Integer = 0 To groupedTables.Count - 1
            rv.Tables.Add()
            ' All views with this name are gathered; each stands for the same detail level under a
            ' different master row.
            Dim currentTables = Me.ViewCollection.Where(Function(x) x.Name = groupedTables(t).Key).ToList()
            ' rowsCount is the running row index across every view in the group, e.g. 4 rows from
            ' one view and 2 from the next fill rows 0 to 5.
            Dim rowsCount As Integer = 0
            Dim hasSelectedRows As Boolean = False
            For Each table As GridView In currentTables
                ' Only views whose SourceRowHandle is one of the selected master rows add rows.
                If selectedRowsIndexes.Contains(table.SourceRowHandle) Then
                    ' The name and columns come from the first matching view; later views with the
                    ' same name add rows under those columns.
                    If Not hasSelectedRows Then
                        ' If no view in a group matches a selected row, the table keeps no columns
                        ' or rows, so ExportaAvancado skips it as empty.
                        rv.Tables(t + 1).TableName = table.Name
                        'Criação das colunas da tabela de exportação
                        For i As Integer = 0 To table.VisibleColumns.Count - 1
                            rv.Tables(t + 1).Columns.AddRange(New DataColumn() {New DataColumn(table.VisibleColumns.ElementAt(i).Caption, GetType(String))})
                        Next
                    End If
                    hasSelectedRows = True
                    'Carregar Linhas selecionadas
                    For j As Integer = 0 To table.RowCount - 1
                        rv.Tables(t + 1).Rows.Add()
                        For k As Integer = 0 To table.VisibleColumns.Count - 1
                            rv.Tables(t + 1).Rows(rowsCount).Item(k) = table.GetRowCellDisplayText(j, table.VisibleColumns.Item(k).FieldName)
                        Next

                        If Not String.IsNullOrEmpty(FK_Header) AndAlso Not table.VisibleColumns.Where(Function(x) x.FieldName.Equals(FK_FieldName)).Any Then
                            If Not rv.Tables(t + 1).Columns.Contains(FK_Header) Then
                                rv.Tables(t + 1).Columns.AddRange(New DataColumn() {New DataColumn(FK_Header, GetType(String))})
                            End If
                            rv.Tables(t + 1).Rows(rowsCount).Item(table.VisibleColumns.Count) = table.GetRowCellDisplayText(j, FK_FieldName)
                        End If

                        rowsCount += 1
                    Next
                End If
            Next
        Next

        ' In every table that received the key column, the column moves to position 0 and becomes
        ' the first column of its sheet.
        If Not String.IsNullOrEmpty(FK_FieldName) AndAlso Not String.IsNullOrEmpty(FK_Header) Then
            For Each dt As DataTable In rv.Tables
                If dt.Columns.Contains(FK_Header) Then
                    dt.Columns(FK_Header).SetOrdinal(0)
                End If
            Next
        End If
        Return rv
    End Function

    ''' <summary>
    ''' Expands or collapses each selected master row at every relation index from 0 up to the
    ''' number of distinct view names minus 1, showing per-row progress in a wait form.
    ''' </summary>
    Private Sub ExpandirColapsarLinhasSelecionadas(expande As Boolean)
        ' msg is used only in the confirmation text below.
        Dim msg As String = CType(IIf(expande, "expandir", "colapsar"), String)
        Dim xGrid = MyBase.Views.OfType(Of GridView).FirstOrDefault
        Dim selectedRowsIndexes() As Integer = xGrid.GetSelectedRows

        ' With 1000 or more selected rows the user is asked first. Answering No returns before any
        ' row is changed or any wait form is shown.
        If selectedRowsIndexes.Length >= 1000 AndAlso MessageController.Instance.ShowMessage($"A operação de {msg} mais de 1000 linhas pode ser muito demorada e ter impacto sobre a velocidade geral do sistema. Tem a certeza que deseja continuar?", MessageController.enumIcon.Question, MessageController.enumButtons.YesNo) = System.Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        Dim tempoMensagem As String = CStr(IIf(expande, DictionaryController.Instance.GetDictionaryValue("A expandir linhas"), DictionaryController.Instance.GetDictionaryValue("A colapsar linhas")))

        For j As Integer = 0 To selectedRowsIndexes.Length - 1
            ' The wait form caption is refreshed for each row, e.g. "[ 3 / 10 ]" while the third
            ' of ten rows is handled.
            WaitFormController.Instance.ShowWaitForm($" [ {j + 1} / {selectedRowsIndexes.Length} ] ", tempoMensagem, False)

            ' Agrupar as tabelas pelo nome
            Dim groupedTables = Me.ViewCollection.ToList().GroupBy(Function(x) x.Name)

            ' The count of distinct view names is used as the number of relation indexes, so
            ' relations 0 to count - 1 are set for the row.
            For t As Integer = 0 To groupedTables.Count - 1
                xGrid.SetMasterRowExpandedEx(selectedRowsIndexes(j), t, expande)
            Next
        Next
        WaitFormController.Instance.CloseWaitForm
    End Sub
#End Region

#Region " LayoutManager "

    ''' <summary>
    ''' Builds the menu key from idModulo, adding "_" and parEntrada when parEntrada is given, e.g.
    ''' "12" and "A" give "12_A", and passes it to the private overload.
    ''' </summary>
    Public Sub AtivaConfiguracaoLayouts(conexao As String, idModulo As String, parEntrada As String, idUtilizador As Integer)
        If String.IsNullOrEmpty(parEntrada) Then
            AtivaConfiguracaoLayouts(conexao, If(Not String.IsNullOrEmpty(parEntrada), $"{idModulo}", idModulo.ToString), idUtilizador)
        Else
            AtivaConfiguracaoLayouts(conexao, If(Not String.IsNullOrEmpty(parEntrada), $"{idModulo}_{parEntrada}", idModulo.ToString), idUtilizador)
        End If
    End Sub

    ''' <summary>
    ''' Stores the connection, key and user, loads the layouts for the key, applies the default
    ''' layout if one exists, loads save permissions, then hooks column changes on the bound table.
    ''' </summary>
    Private Sub AtivaConfiguracaoLayouts(conexao As String, chaveMenu As String, idUtilizador As Integer)
        StConnection = conexao
        EntradaId = chaveMenu
        UtilizadorId = idUtilizador

        ' Loading must come first, because GetDefaultFromCurrentLayouts filters the shared Layouts
        ' list.
        Me.LoadLayouts()
        Dim Layout As Layout = Me.GetDefaultFromCurrentLayouts()

        If Layout IsNot Nothing Then AplicarPesquisa(Layout)
        CarregaPermissoesGravarLayout()
        _MenuLayoutManager = True
        ' Only a DataSet source with a DataMember is hooked. The table named by DataMember is used
        ' when present; otherwise the first table is used.
        If Me.DataSource IsNot Nothing AndAlso TypeOf (Me.DataSource) Is DataSet AndAlso Not String.IsNullOrEmpty(Me.DataMember) Then
            If CType(Me.DataSource, DataSet).Tables.Contains(Me.DataMember) Then
                AddHandler CType(Me.DataSource, DataSet).Tables.Item(Me.DataMember).ColumnChanged, AddressOf DataSet_ColumnChanged
            Else
                AddHandler CType(Me.DataSource, DataSet).Tables.Item(0).ColumnChanged, AddressOf DataSet_ColumnChanged
            End If
        End If

    End Sub

    ''' <summary>
    ''' Debounces ColumnChanged: each change restarts a 500 ms timer, so a burst of edits triggers
    ''' one reload of the automatic SQL columns after 500 ms without changes. The timer is created
    ''' on first use.
    ''' </summary>
    Private Sub DataSet_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        If debounceTimer Is Nothing Then
            debounceTimer = New System.Windows.Forms.Timer()
            AddHandler debounceTimer.Tick, AddressOf OnDebounceTimerTick
            debounceTimer.Interval = 500
        End If

        debounceTimer.Stop()
        debounceTimer.Start()

    End Sub
    ''' <summary>
    ''' The timer is stopped before the reload so it fires once per burst. After a reload on a
    ''' GridView main view the timer is dropped, and the next change creates a new one.
    ''' </summary>
    Private Sub OnDebounceTimerTick(sender As Object, e As EventArgs)
        debounceTimer.Stop()
        If TypeOf Me.MainView Is GridView Then
            Me.RecarregarColunasSQLAutomaticas(CType(Me.MainView, GridView))
            debounceTimer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Current layouts are those in the shared list whose module matches this menu key and whose
    ''' Property matches this grid's LayoutName.
    ''' </summary>
    Private Function GetCurrentLayouts() As List(Of Layout)
        Return Layouts.Where(Function(m) m.ModuleName = EntradaId AndAlso m.Property = LayoutName).ToList
    End Function

    Private Function GetDefaultFromCurrentLayouts() As Layout
        Dim currentLayouts As List(Of Layout) = GetCurrentLayouts()
        If currentLayouts Is Nothing Then Return Nothing

        ' A layout counts as the default when it is marked default and is visible to all or owned
        ' by the user, or when this user's own entry on it is marked default.
        Dim defaultLayouts = currentLayouts.Where(Function(l) ((l.VisibleForAll OrElse l.UserId = UtilizadorId) AndAlso l.IsDefault = True) OrElse l.Users.Any(Function(lu) lu.UserId = UtilizadorId AndAlso lu.IsDefault = True))
        If defaultLayouts Is Nothing Then Return Nothing

        ' When several layouts qualify, the highest Id wins, e.g. ids 4 and 9 give 9.
        Return defaultLayouts.OrderByDescending(Function(l) l.Id).FirstOrDefault
    End Function

    Private Sub LoadLayouts()
        ' ModuleSearchHistory records keys already fetched, so the layouts for a key are read
        ' through the connection only once until ForceRefreshLayouts clears the mark.
        If Not ModuleSearchHistory.Any(Function(modulo) modulo = EntradaId) Then
            Layouts.AddRange(Lanletia.Shared.Libraries.LayoutManager.GetLayouts(StConnection, UtilizadorId, New Layout.Filter() With {.ModuleName = EntradaId}))
            ModuleSearchHistory.Add(EntradaId)
        End If
    End Sub

    ''' <summary>
    ''' Clearing the history mark and removing the key's layouts before LoadLayouts prevents
    ''' duplicate entries in Layouts when they are fetched again.
    ''' </summary>
    Private Sub ForceRefreshLayouts()
        ModuleSearchHistory.Remove(EntradaId)
        CarregaPermissoesGravarLayout
        Layouts.RemoveAll(Function(l) String.Equals(l.ModuleName, EntradaId))
        Me.LoadLayouts()
    End Sub

    Private _StConnection As String
    Private _ChaveMenu As String
    Private _UtilizadorId As Integer
    Private _CurretLayoutId As Integer

    Public Property StConnection As String
        Get
            Return _StConnection
        End Get
        Set(value As String)
            _StConnection = value
        End Set
    End Property

    Public Property EntradaId As String
        Get
            Return _ChaveMenu
        End Get
        Set(value As String)
            _ChaveMenu = value
        End Set
    End Property

    Public Property UtilizadorId As Integer
        Get
            Return _UtilizadorId
        End Get
        Set(value As Integer)
            _UtilizadorId = value
        End Set
    End Property

    Private Property CurretLayoutId As Integer
        Get
            Return _CurretLayoutId
        End Get
        Set(value As Integer)
            _CurretLayoutId = value
        End Set
    End Property

    ''' <summary>
    ''' Restores a saved layout. BinaryValue is read as UTF-8 XML holding a list of per-view
    ''' entries, each restored into the GridView of the same name. If that throws, the bytes are
    ''' restored as a plain layout stream into the first GridView.
    ''' </summary>
    Private Sub AplicarPesquisa(Layout As Layout)
        If Not Me.ViewCollection.OfType(Of GridView).Any Then Exit Sub
        Try
            Dim LayoutComClasse As New List(Of myGridLayout)
            Dim opcoesImpressaoGravadas As New PrintingSystemXml
            Dim serializer As New XmlSerializer(LayoutComClasse.GetType)
            ' throwOnInvalidBytes is True, so bytes that are not valid UTF-8 throw and send
            ' control to the fallback in Catch.
            Using text As TextReader = New StringReader(New UTF8Encoding(False, True).GetString(Layout.BinaryValue))
                LayoutComClasse = CType(serializer.Deserialize(text), List(Of myGridLayout))
            End Using

            If LayoutComClasse.Any Then
                LayoutComClasse.ForEach(Sub(g)
                                            ' Each entry's key selects a view by name; entries
                                            ' with no matching view are skipped.
                                            Dim objPrimaryView As GridView = Me.ViewCollection.OfType(Of GridView).FirstOrDefault(Function(x) x Is Nothing OrElse x.Name = g.key)

                                            If objPrimaryView IsNot Nothing Then
                                                ' Captions are captured before the restore, keyed by
                                                ' field name, so they can be copied into editor tags
                                                ' afterwards.
                                                Dim ColumnsFieldDic As New Dictionary(Of String, String)
                                                If objPrimaryView.Columns IsNot Nothing AndAlso objPrimaryView.Columns.Any Then
                                                    ColumnsFieldDic = objPrimaryView.Columns.ToDictionary(Function(c) c.FieldName, Function(c) c.Caption)
                                                End If

                                                ' These options restore everything stored, add
                                                ' columns that are new in the view, and keep
                                                ' existing columns that the saved layout lacks.
                                                Dim ops As DevExpress.Utils.OptionsLayoutGrid = New DevExpress.Utils.OptionsLayoutGrid()
                                                ops.StoreAllOptions = True
                                                ops.Columns.StoreAllOptions = True
                                                ops.Columns.AddNewColumns = True
                                                ops.Columns.RemoveOldColumns = False
                                                ops.StoreAppearance = True
                                                ops.StoreFormatRules = True
                                                ops.StoreVisualOptions = True
                                                objPrimaryView.RestoreLayoutFromStream(New MemoryStream(g.data), ops)

                                                If ColumnsFieldDic.Any Then
                                                    ' Each editor that carries a non-empty tag gets that
                                                    ' tag set to its column's caption from before the
                                                    ' restore.
                                                    objPrimaryView.Columns.AsEnumerable.ToList.ForEach(Sub(c)
                                                                                                           If Not String.IsNullOrEmpty(c.ColumnEdit?.Tag) Then
                                                                                                               c.ColumnEdit.Tag = ColumnsFieldDic.Item(c.FieldName)
                                                                                                           End If
                                                                                                       End Sub)
                                                End If
                                            End If
                                        End Sub)
                ' CurretLayoutId changes only when the deserialized list held at least one entry.
                CurretLayoutId = Layout.Id
            End If

            ' Print options change only when saved bytes exist and deserialize to an object;
            ' otherwise the current opcoesImpressao stays.
            If Layout.ValorBinarioOpcoesImpressao IsNot Nothing AndAlso Layout.ValorBinarioOpcoesImpressao.Length > 0 Then
                ' The stored bytes are the JSON text that SaveLayout writes, read as PrintPreview
                ' reads them, so only a PrintingSystemXml is ever built.
                opcoesImpressaoGravadas = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PrintingSystemXml)(Encoding.UTF8.GetString(Layout.ValorBinarioOpcoesImpressao), New Newtonsoft.Json.JsonSerializerSettings With {.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.None})

                If opcoesImpressaoGravadas IsNot Nothing Then
                    Me.opcoesImpressao = opcoesImpressaoGravadas
                End If

            End If

        Catch ex As Exception
            ' This handles layouts stored as a single view layout stream instead of the XML list.
            ' If it fails as well, the error is logged and the grid keeps its current layout.
            Try
                Me.ViewCollection.OfType(Of GridView)().First.RestoreLayoutFromStream(New System.IO.MemoryStream(Layout.BinaryValue), DevExpress.Utils.OptionsLayoutBase.FullLayout)
                CurretLayoutId = Layout.Id
            Catch ex2 As Exception
                Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(ex2)
            End Try
        End Try
    End Sub
#End Region

End Class
