' Provides a dialog for editing a table-valued attribute as rows in a grid and returns the edited
' rows as XML. The constructor stores the inputs, and Load builds one column per attribute of the
' same group, plus a hidden Sequencia column, then loads the rows from XMLInicial through
' ObterDados. Sequencia sets the row order: new rows get the next number, drag and drop renumbers
' every row, and editing it re-sorts the table. Save checks the attribute's row limit and writes
' XMLFinal with ExportarDadosParaXml, which produces the same DocumentElement/Table shape that
' ObterDados parses.
Imports System.IO
Imports System.Xml
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports RalraVan.CommonComponents.Extensions
Imports RalraVan.CommonComponents.Extensions.Extensions
Imports RalraVan.CommonComponents.Extensions.GridView
Imports DevExpress.Utils
Imports DevExpress.Utils.DragDrop
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid

Public Class AtributoValorTabelaDadosForm

    ''' <summary>
    ''' Input rows as XML. An empty or null value gives an empty grid that still has all its
    ''' columns.
    ''' </summary>
    Public Property XMLInicial As String
    Public Property Conexao As String
    Public Property UtilizadorID As Integer
    Public Property NomeModulo As String
    Public Property ModoReadOnly As Boolean
    Public Property Atributo As Lanletia.Shared.Libraries.Extensibility.Attribute
    ''' <summary>
    ''' Output of the dialog. It is set only by a successful save and is an empty string when the
    ''' grid has no rows.
    ''' </summary>
    Public Property XMLFinal As String

    Public Sub New(conexao As String, utilizadorId As Integer, [readOnly] As Boolean, nomeModulo As String, atributo As Lanletia.Shared.Libraries.Extensibility.Attribute, tabelaXml As String)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Only the values are stored here, because the grid is built in Load, which runs after
        ' construction.
        XMLInicial = tabelaXml
        Me.Atributo = atributo
        Me.Conexao = conexao
        Me.NomeModulo = nomeModulo
        Me.UtilizadorID = utilizadorId
        Me.ModoReadOnly = [readOnly]

        Traduzir = False
    End Sub

    Private Sub AtributoValorTabelaDadosForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        grdTabelaDados.SetBaseConfiguration()
        grdTabelaDados.AllowDelete = Not ModoReadOnly
        grdTabelaDados.AllowNew = Not ModoReadOnly
        grdTabelaDados.AllowUpdate = Not ModoReadOnly

        ' Each attribute in the same group as Atributo becomes one grid column, in the order the
        ' call returns them.
        Dim atributos = Lanletia.Shared.Libraries.Extensibility.GetAttributes(Conexao, New Lanletia.Shared.Libraries.Extensibility.Attribute.Filter() With {.GroupIDs = New List(Of Integer) From {Atributo.GrupoAtributosId}})

        Dim todasColunas = New List(Of String)

        For Each attr As Lanletia.Shared.Libraries.Extensibility.Attribute In atributos
            Dim coluna = New Extensions.Extensions.Column()
            ' The field name CA_ plus the attribute code must match the XML element names that
            ' ObterDados reads and WriteXml writes back.
            coluna.FieldName = String.Format("CA_{0}", attr.CodAtributo)
            coluna.Caption = attr.Descricao
            coluna.Visible = True
            ' The attribute type picks the editor: D date, H time, T text, B toggle, N nullable
            ' number, S or C lookup list. Any other type keeps whatever editor the column has by
            ' default.
            If attr.TipoAtributo = "D" Then
                'Data
                TrataColunaTipoData(attr, coluna)
            ElseIf attr.TipoAtributo = "H" Then
                TrataColunaTipoTempo(attr, coluna)
            ElseIf attr.TipoAtributo = "T" Then
                coluna.EditObj = New RepositoryItemTextEdit()
            ElseIf attr.TipoAtributo = "B" Then
                ' The toggle stores the strings True and False, because every data column except
                ' Sequencia is a string column.
                coluna.EditObj = New RepositoryItemToggleSwitch() With {.ValueOn = "True", .ValueOff = "False"}
            ElseIf attr.TipoAtributo = "N" Then
                Dim txtEdit = New RepositoryItemSpinEdit()
                txtEdit.AllowNullInput = DefaultBoolean.True
                coluna.EditObj = txtEdit
            ElseIf attr.TipoAtributo = "S" OrElse attr.TipoAtributo = "C" Then
                'Seleção
                TrataColunaTipoLista(attr, coluna)
            End If

            grdTabelaDadosView.AddColumn(coluna)

            todasColunas.Add(String.Format("CA_{0}", attr.CodAtributo))
        Next


        ' Sequencia is hidden but is still saved to the XML, so the row order is kept between
        ' edits.
        Dim colunaIndexacao = New Extensions.Extensions.Column()
        colunaIndexacao.FieldName = "Sequencia"
        colunaIndexacao.Caption = "Sequência"
        colunaIndexacao.Visible = False
        colunaIndexacao.EditObj = New RepositoryItemSpinEdit()
        grdTabelaDadosView.AddColumn(colunaIndexacao)
        todasColunas.Add("Sequencia")

        grdTabelaDadosView.OptionsView.ShowIndicator = True
        grdTabelaDadosView.OptionsView.ColumnAutoWidth = True
        grdTabelaDadosView.OptionsView.ShowGroupPanel = False
        grdTabelaDados.ShowFindPanel = False
        grdTabelaDadosView.OptionsSelection.MultiSelect = True
        grdTabelaDadosView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect

        ' These calls turn on the checks that run before rows are removed, and drag-and-drop row
        ' moves. FimDragDrop is then attached to renumber the rows after each drop.
        grdTabelaDadosView.ValidaRemocao()
        grdTabelaDadosView.AtivarDragAndDrop(grdTabelaDados, BehaviorManager1)
        AddHandler BehaviorManager1.GetBehavior(Of DevExpress.Utils.DragDrop.DragDropBehavior)(Me.grdTabelaDadosView).EndDragDrop, AddressOf FimDragDrop
        AddHandler grdTabelaDadosView.CellValueChanged, AddressOf grdTabelaDadosView_CellValueChanged

        AddHandler grdTabelaDadosView.InitNewRow,
        Sub(s2, e2)
            Dim source = CType(CType(s2, DevExpress.XtraGrid.Views.Grid.GridView).GetRow(e2.RowHandle), DataRowView)
            Dim gridViewAtual = CType(CType(s2, DevExpress.XtraGrid.Views.Grid.GridView).DataSource, DataView)

            If gridViewAtual.Count > 0 Then
                ' Table.Select() returns only rows already in the table, not the detached new row.
                ' With sequences 1, 2 and 5, for example, the new row gets 6.
                source.Row("Sequencia") = gridViewAtual.Table.Select().Max(Function(seq) seq("Sequencia")) + 1
            Else
                source.Row("Sequencia") = 1
            End If
        End Sub

        ' todasColunas lists the same field names, in the same order, as the grid columns added
        ' above, so the DataTable columns line up with the grid.
        grdTabelaDados.DataSource = ObterDados(XMLInicial, todasColunas)
        txtNrMaximo.EditValue = Atributo.NumeroMaximoLinhasTabela
        txtOkCancelOperation.HasSaveButton = Not ModoReadOnly
        txtOkCancelOperation.SaveText = DictionaryController.Instance.GetDictionaryValue(txtOkCancelOperation.SaveText)
        txtNrMaximo.Properties.AdvancedModeOptions.Label = DictionaryController.Instance.GetDictionaryValue(txtNrMaximo.Properties.AdvancedModeOptions.Label)
        If ModoReadOnly Then
            txtOkCancelOperation.CancelText = DictionaryController.Instance.GetDictionaryValue("Fechar")
        Else
            txtOkCancelOperation.CancelText = DictionaryController.Instance.GetDictionaryValue("Cancelar")

        End If

    End Sub

    ''' <summary>
    ''' Sets Sequencia to 1..n in the order of the underlying table's Rows collection, whatever the
    ''' earlier values were. For example, 3, 7, 7 become 1, 2, 3.
    ''' </summary>
    Private Sub FimDragDrop(sender As Object, e As EndDragDropEventArgs)

        Dim incremento = 1
        For Each r As DataRow In grdTabelaDados.DataSource.Rows
            r("Sequencia") = incremento
            incremento += 1
        Next

    End Sub


    Private Sub grdTabelaDadosView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        ' Quando a coluna de sequência é alterada, as linhas são reordenadas.
        If e.Column.FieldName = "Sequencia" Then
            ' Chama o método que fará a reordenação das linhas
            ReordenarLinhasPorSequencia()
        End If
    End Sub

    ''' <summary>
    ''' Re-sorts the rows after a Sequencia edit. The values themselves are not renumbered, so
    ''' duplicates or gaps stay until the next drag and drop.
    ''' </summary>
    Private Sub ReordenarLinhasPorSequencia()

        ' AcceptChanges commits pending edits and permanently drops rows marked as deleted before
        ' the copy is made.
        grdTabelaDados.DataSource.AcceptChanges()

        ' Aplica a ordenação na DataView
        Dim view As DataView = grdTabelaDados.DataSource.DefaultView
        ' With Sequencia values 1, 2, 3, setting the third row to 0 moves it to the top, giving
        ' the order 0, 1, 2.
        view.Sort = "Sequencia ASC"

        ' Agora recria o DataTable com a ordem desejada
        grdTabelaDados.DataSource = view.ToTable()

        ' Atualiza o grid para exibir as alterações
        grdTabelaDados.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Builds a searchable lookup over the attribute's Items table. It stores SQLValueMember, shows
    ''' SQLDisplayMember, and lists one popup column per Items column.
    ''' </summary>
    Private Sub TrataColunaTipoLista(atributo As Lanletia.Shared.Libraries.Extensibility.Attribute, coluna As Extensions.Extensions.Column)
        Dim metodoEditControl = New RepositoryItemSearchLookUpEdit()

        ' The 400 pixels of popup width are split evenly across the columns. Three columns give
        ' CInt(133.33), which is 133 each.
        metodoEditControl.SetBaseConfiguration(atributo.Items, atributo.SQLValueMember, atributo.SQLDisplayMember, (From s As DataColumn In atributo.Items.Columns Select New Extensions.Extensions.Column() With {.Caption = s.ColumnName, .FieldName = s.ColumnName, .ShowColumnHeaders = False, .ShowAutoFilterRow = True, .Width = CInt(400 / atributo.Items.Columns.Count)}).ToList, String.Empty, False, True, True)

        AddHandler metodoEditControl.EditValueChanged, Sub()
                                                           ' Posts the chosen value to the cell right away, so
                                                           ' the grid row gets it without waiting for focus to
                                                           ' leave the cell.
                                                           grdTabelaDadosView.GridControl.FocusedView.PostEditor()
                                                       End Sub

        AddHandler metodoEditControl.Popup, Sub(s2, e2)

                                                Dim searchView As DevExpress.XtraGrid.Views.Grid.GridView = CType(s2, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View

                                                ' A saved popup layout is looked up by connection,
                                                ' user, attribute and module. With none found, the
                                                ' popup keeps its default layout.
                                                Dim layout As Lanletia.Shared.Libraries.LayoutManager.Layout = Extensibility.Extensibility.GetLayout(Conexao, UtilizadorID, atributo, NomeModulo)
                                                If layout IsNot Nothing Then
                                                    Extensibility.Extensibility.AplicarLayoutColunaCombo(searchView, layout)
                                                End If
                                            End Sub

        AddHandler metodoEditControl.CloseUp, Sub(s2, e2)

                                                  Dim searchView As DevExpress.XtraGrid.Views.Grid.GridView = CType(s2, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View

                                                  Dim memoryStream = New MemoryStream()
                                                  ' The popup grid's layout is written to memory when
                                                  ' the popup closes and handed to SetLayout, so the
                                                  ' column setup can be stored for this attribute and
                                                  ' module.
                                                  searchView.SaveLayoutToStream(memoryStream)
                                                  Extensibility.Extensibility.SetLayout(atributo, NomeModulo, memoryStream)
                                              End Sub


        coluna.EditObj = metodoEditControl
    End Sub

    ''' <summary>
    ''' Builds the table that backs the grid. Sequencia is Integer and every other column is a
    ''' string. Child elements whose names do not match a column are ignored.
    ''' </summary>
    Private Function ObterDados(xml As String, colunas As List(Of String)) As DataTable
        ' The table name Table makes WriteXml, with no DataSet, use the DocumentElement root and
        ' Table row elements that the SelectNodes path below expects.
        Dim dataTable = New DataTable("Table")

        ' Adicionar colunas ao DataTable com base nas colunas do cabeçalho
        For Each coluna As String In colunas
            If coluna = "Sequencia" Then
                dataTable.Columns.Add(coluna, GetType(Integer))
            Else
                dataTable.Columns.Add(coluna)
            End If
        Next coluna

        If String.IsNullOrEmpty(xml) Then Return dataTable
        ' Parse as linhas e preencher o DataTable
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Dim nodes As XmlNodeList = doc.SelectNodes("/DocumentElement/Table")
        For Each node As XmlNode In nodes
            Dim row As DataRow = dataTable.NewRow()
            For Each col As DataColumn In dataTable.Columns
                Dim attr As XmlNode = node.SelectSingleNode(col.ColumnName)

                If attr IsNot Nothing Then
                    ' InnerText is stored as is. A date, time or number therefore stays text, and
                    ' the editors' parse and display handlers convert it.
                    row(col.ColumnName) = attr.InnerText
                ElseIf col.DataType Is GetType(Integer) Then
                    ' A row saved without Sequencia takes its position in the XML.
                    row(col.ColumnName) = dataTable.Rows.Count + 1
                Else
                    ' A value missing from the XML becomes an empty string, not DBNull.
                    row(col.ColumnName) = String.Empty
                End If
            Next col
            dataTable.Rows.Add(row)
        Next node

        Return dataTable
    End Function

    ''' <summary>
    ''' Builds the time editor. The attribute's result format becomes the mask unless it is empty or
    ''' contains the word time, in which case the short time pattern t is used.
    ''' </summary>
    Private Sub TrataColunaTipoTempo(atributo As Lanletia.Shared.Libraries.Extensibility.Attribute, ByRef coluna As Extensions.Extensions.Column)
        Dim timeEdit = New DevExpress.XtraEditors.Repository.RepositoryItemTimeEdit

        timeEdit.Mask.UseMaskAsDisplayFormat = True
        If Not String.IsNullOrEmpty(atributo.FormatoResultado) AndAlso Not atributo.FormatoResultado.Contains("time") Then
            timeEdit.Mask.EditMask = atributo.FormatoResultado
        Else
            timeEdit.Mask.EditMask = "t"
        End If
        timeEdit.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.DateTime

        'Seta as condicoes de conversao de valores DateTime para string
        AddHandler timeEdit.CustomDisplayText, Sub(s2, e2)
                                                   ' Values are shown using the edit mask only when
                                                   ' their string form parses as a date. Anything else
                                                   ' keeps the grid's default text.
                                                   If Not String.IsNullOrEmpty(BUtils.ACStr(e2.Value)) Then
                                                       Dim dt As Date = Nothing
                                                       If Date.TryParse(BUtils.ACStr(e2.Value), dt) Then e2.DisplayText = Date.Parse(dt).ToString(DirectCast(s2, DevExpress.XtraEditors.Repository.RepositoryItemTimeEdit).Mask.EditMask)
                                                   End If
                                               End Sub
        'Seta as condicoes de conversao de valores string para DateTime
        AddHandler timeEdit.ParseEditValue, Sub(s2, e2)
                                                If Not String.IsNullOrEmpty(BUtils.ACStr(e2.Value)) Then
                                                    Dim dt As Date = Nothing
                                                    ' Text that cannot be parsed is left unchanged, not
                                                    ' cleared.
                                                    If Date.TryParse(BUtils.ACStr(e2.Value), dt) Then e2.Value = dt
                                                End If
                                            End Sub

        coluna.EditObj = timeEdit

    End Sub
    ''' <summary>
    ''' Works the same way as the time editor, but for dates. A format containing date, or an empty
    ''' format, falls back to the short date pattern d.
    ''' </summary>
    Private Shared Sub TrataColunaTipoData(atributo As Lanletia.Shared.Libraries.Extensibility.Attribute, ByRef coluna As Extensions.Extensions.Column)
        Dim dateEdit = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
        dateEdit.Mask.UseMaskAsDisplayFormat = True
        If Not String.IsNullOrEmpty(atributo.FormatoResultado) AndAlso Not atributo.FormatoResultado.Contains("date") Then
            dateEdit.Mask.EditMask = atributo.FormatoResultado
        Else
            dateEdit.Mask.EditMask = "d"
        End If
        dateEdit.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.DateTime

        'Seta as condicoes de conversao de valores DateTime para string
        AddHandler dateEdit.CustomDisplayText, Sub(s2, e2)
                                                   If Not String.IsNullOrEmpty(BUtils.ACStr(e2.Value)) Then
                                                       Dim dt As Date = Nothing
                                                       If Date.TryParse(BUtils.ACStr(e2.Value), dt) Then e2.DisplayText = Date.Parse(dt).ToString(DirectCast(s2, DevExpress.XtraEditors.Repository.RepositoryItemDateEdit).Mask.EditMask)
                                                   End If
                                               End Sub
        'Seta as condicoes de conversao de valores string para DateTime
        AddHandler dateEdit.ParseEditValue, Sub(s2, e2)
                                                If Not String.IsNullOrEmpty(BUtils.ACStr(e2.Value)) Then
                                                    Dim dt As Date = Nothing
                                                    If Date.TryParse(BUtils.ACStr(e2.Value), dt) Then e2.Value = dt
                                                End If
                                            End Sub

        coluna.EditObj = dateEdit
    End Sub

    Private Sub AtributoValorTabelaDadosForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The window title comes from the attribute's description once the form is shown.
        Text = Atributo.Descricao
    End Sub

    Private Sub txtOkCancelOperation_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles txtOkCancelOperation.SaveEvent
        ' A limit applies only when NumeroMaximoLinhasTabela is set and greater than zero. With no
        ' limit or a limit of 0, any number of rows is accepted.
        Dim temNumeroLinhasMaximo As Boolean? = Atributo.NumeroMaximoLinhasTabela IsNot Nothing AndAlso Atributo.NumeroMaximoLinhasTabela > 0
        If temNumeroLinhasMaximo Is Nothing OrElse temNumeroLinhasMaximo Then
            ' With a limit of 5 and 6 rows, for example, the save is cancelled with a message and
            ' DialogResult is not set, so the dialog stays open.
            If grdTabelaDados.DataSource.Rows.Count > Atributo.NumeroMaximoLinhasTabela AndAlso temNumeroLinhasMaximo IsNot Nothing Then
                MessageController.Instance.ShowMessage("Excedeu o número máximo de linhas configurado no atributo", MessageController.enumIcon.Information)
                e.Cancel = True
                Return
            End If
        End If
        If grdTabelaDados.DataSource.Rows.Count > 0 Then
            XMLFinal = ExportarDadosParaXml(grdTabelaDados.DataSource)
        Else
            ' An empty grid is returned as an empty string, which ObterDados reads back as a table
            ' with no rows.
            XMLFinal = String.Empty
        End If
        ' Setting DialogResult on a modal form closes it and signals the caller to read XMLFinal.
        DialogResult = DialogResult.OK

    End Sub

    Private Function ExportarDadosParaXml(tabelaDados As DataTable) As String
        Using writer As New StringWriter()
            ' The schema is left out, so only the values are written, one element per column.
            ' Columns holding DBNull are omitted from the XML.
            tabelaDados.WriteXml(writer, XmlWriteMode.IgnoreSchema)
            Return writer.ToString()
        End Using
    End Function

End Class
