Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns

Partial Public Class MyDXGrid
    Inherits DevExpress.XtraGrid.GridControl

    Partial Private Class ControladorDisposicaoGrelha

        <Serializable()>
        Public Structure InfoLinha
            Public id As Object
            Public nivel As Integer
        End Structure

        'The grid the class will be applied
        'The column used to identify each grid line
        'The top visible line on the grid

        Private Sub ExpandeLinha(ByVal informacaoLinha As InfoLinha)
            ' LocateByValue gives Integer.MinValue when no row has this key, so groups whose
            ' rows are gone stay collapsed.
            Dim linha As Integer = Me.grelha.LocateByValue(0, Me.grelha.Columns(Me.campoChave), informacaoLinha.id)
            If linha <> Integer.MinValue Then
                Dim linhaPai As Integer = (EncontraLinhaPai(informacaoLinha, linha))
                Me.grelha.SetRowExpanded(linhaPai, True)
            End If
        End Sub

        ''' <summary>
        ''' Returns the row handle to select or focus, or Integer.MinValue when the key is not
        ''' found.
        ''' </summary>
        Private Function CarregaLinhaASelecionar(ByVal informacaoLinha As InfoLinha) As Integer
            Dim linha As Integer = grelha.LocateByValue(0, grelha.Columns(Me.campoChave), informacaoLinha.id)
            'Line not found or not a grouped line no need for special treatment
            Dim linhaRetorno As Integer
            If linha <> Integer.MinValue Then
                ' A level that differs from the saved one means the entry was taken from a
                ' group row, not from this data row.
                If grelha.GetRowLevel(linha) <> informacaoLinha.nivel Then
                    linhaRetorno = EncontraLinhaPai(informacaoLinha, linha)
                Else
                    linhaRetorno = linha
                End If
            Else
                'Row Not Found
                linhaRetorno = linha
            End If

            'Return the line data
            Return linhaRetorno
        End Function

        Private Sub SelecionaLinha(ByVal informacaoLinha As InfoLinha, ByVal linhaFocada As Boolean)
            Dim linhaASelecionar As Integer = (CarregaLinhaASelecionar(informacaoLinha))

            'Focus the row
            If linhaFocada Then
                Me.grelha.FocusedRowHandle = linhaASelecionar
                'Select the row
            Else
                Me.grelha.SelectRow(linhaASelecionar)
            End If
        End Sub

        'Keeps the selection info (ID+level) in the given list 
        Private Sub GuardaInformacaoSelecao(ByVal lista As ArrayList)
            Dim i As Integer
            Dim campoChaveGrelha As GridColumn = Me.grelha.Columns(Me.campoChave)
            Dim selecao As Integer() = Me.grelha.GetSelectedRows()
            ' InfoLinha is a structure, so each Add stores a boxed copy and reusing this
            ' variable does not change earlier entries.
            Dim informacaoLinha As InfoLinha = New InfoLinha()

            'Reset the list
            lista.Clear()
            If selecao IsNot Nothing Then
                For i = 0 To selecao.Length - 1
                    Dim linha As Integer = selecao(i)
                    informacaoLinha.nivel = Me.grelha.GetRowLevel(selecao(i))
                    ' A negative handle is a group row, so the key comes from one of its data
                    ' rows and nivel still records the group level. This lets the restore tell
                    ' it apart from a plain data row.
                    If linha < 0 Then
                        linha = Me.grelha.GetDataRowHandleByGroupRowHandle(linha)
                    End If
                    informacaoLinha.id = Me.grelha.GetRowCellValue(linha, campoChaveGrelha)
                    lista.Add(informacaoLinha)
                Next
            End If
            'Add focused row
            informacaoLinha.id = Me.grelha.GetRowCellValue(Me.grelha.FocusedRowHandle, campoChaveGrelha)
            informacaoLinha.nivel = Me.grelha.GetRowLevel(Me.grelha.FocusedRowHandle)
            lista.Add(informacaoLinha)
        End Sub

        'Keeps the grouped rows info (ID+level) in the given list 
        Private Sub GuardaInformacaoLinhasExpandidas(ByVal lista As ArrayList)
            Dim i As Integer
            Dim linhaDados As Integer
            Dim linhaInfo As InfoLinha = New InfoLinha()

            'Reset the list
            lista.Clear()
            'Is it a grouped grid ?
            If Me.grelha.GroupedColumns.Count = 0 Then
                Return
            End If
            'Get key column
            Dim campoChaveGrelha As GridColumn = Me.grelha.Columns(Me.campoChave)

            ' Group row handles are negative, starting at -1 and counting down, so this walks
            ' every group row until the first handle that is not valid.
            i = -1
            While Me.grelha.IsValidRowHandle(i)
                If Me.grelha.GetRowExpanded(i) Then
                    ' A group row has no cell values of its own, so the key is read from a
                    ' data row inside the group, while nivel keeps the group's level.
                    linhaDados = Me.grelha.GetDataRowHandleByGroupRowHandle(i)
                    linhaInfo.id = Me.grelha.GetRowCellValue(linhaDados, campoChaveGrelha)
                    linhaInfo.nivel = Me.grelha.GetRowLevel(i)
                    lista.Add(linhaInfo)
                End If
                i -= 1
            End While
        End Sub

        'Keeps the master/details rows info (ID+level) in the given list 
        Private Sub GuardaInformacaoLinhasPaiExpandidas(ByVal lista As ArrayList)
            Dim i As Integer

            'Reset the list
            lista.Clear()
            'Has more than one view (View 0 is the master one)
            If Me.grelha.GridControl.Views.Count = 1 Then
                Return
            End If
            Dim campoChaveGrelha As GridColumn = grelha.Columns(Me.campoChave)
            ' Data row handles run from 0 to DataRowCount - 1.
            For i = 0 To Me.grelha.DataRowCount - 1
                If grelha.GetMasterRowExpanded(i) Then
                    ' Only the raw key is stored here, not an InfoLinha, and
                    ' CarregaInformacaoLinhasPai looks it up directly.
                    lista.Add(grelha.GetRowCellValue(i, campoChaveGrelha))
                End If
            Next
        End Sub

        'Keeps the top visible grid line
        Private Sub GuardaLinhaVisivel()
            Me.linhaVisivel = Me.grelha.TopRowIndex
        End Sub

        'Carrega a informação da linha do topo
        Private Sub CarregaLinhaVisivel()
            ' A negative index is never applied.
            If Me.linhaVisivel < 0 Then
                Return
            End If
            Me.grelha.TopRowIndex = Me.linhaVisivel
        End Sub

        Private Sub CarregaInformacaoSelecao(ByVal list As ArrayList)
            ' Batches the changes so selection events fire once, and the Finally always ends
            ' the batch even if a lookup throws.
            Me.grelha.BeginSelection()
            Try
                Me.grelha.ClearSelection()

                For i As Integer = 0 To list.Count - 1
                    Dim linha As InfoLinha = CType(list(i), InfoLinha)
                    ' Only the last entry gets focus; every earlier entry is added to the
                    ' selection.
                    SelecionaLinha(linha, i = list.Count - 1)
                Next
            Finally
                Me.grelha.EndSelection()
            End Try
        End Sub

        Private Sub CarregaInformacaoLinhasExpandidas(ByVal lista As ArrayList)
            Dim linha As InfoLinha

            'Is it a grouped grid ?
            If Me.grelha.GroupedColumns.Count = 0 Then
                Return
            End If
            Me.grelha.BeginUpdate()
            Try
                ' Collapsing first leaves only the saved groups expanded.
                Me.grelha.CollapseAllGroups()
                For Each linha In lista
                    ExpandeLinha(linha)
                Next
            Finally
                Me.grelha.EndUpdate()
            End Try
        End Sub

        Private Sub CarregaInformacaoLinhasPai(ByVal lista As ArrayList)
            Me.grelha.BeginUpdate()
            Try
                Me.grelha.CollapseAllDetails()

                'Get key column
                Dim campoChaveGrelha As GridColumn = grelha.Columns(Me.campoChave)
                Dim linha As Integer
                For i As Integer = 0 To lista.Count - 1
                    linha = grelha.LocateByValue(0, campoChaveGrelha, lista(i))
                    Me.grelha.SetMasterRowExpanded(linha, True)
                Next
            Finally
                Me.grelha.EndUpdate()
            End Try
        End Sub

        Public Sub GuardaInformacao()
            'The order of the calls should be kept
            GuardaInformacaoLinhasPaiExpandidas(ListaLinhasPais)
            GuardaInformacaoLinhasExpandidas(ListaExpandida)
            GuardaInformacaoSelecao(SelecaoLista)
            GuardaLinhaVisivel()
        End Sub

        Public Sub CarregaInformacao()
            'The order of the calls should be kept
            CarregaInformacaoLinhasPai(ListaLinhasPais)
            CarregaInformacaoLinhasExpandidas(ListaExpandida)
            CarregaInformacaoSelecao(SelecaoLista)
            ' TopRowIndex is a visible index, so it is applied after the expansions that
            ' change which rows are visible.
            CarregaLinhaVisivel()
        End Sub
    End Class

End Class
