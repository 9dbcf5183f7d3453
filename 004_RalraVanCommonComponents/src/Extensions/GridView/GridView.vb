' Attaches behaviour to DevExpress grid views by adding event handlers. The handlers cover four
' areas: extensibility attribute default values edited and shown in a grid column, automatic
' renumbering of rows that implement ISequencia with move up and move down menu items,
' drag-and-drop reordering that rewrites the sequence from the visible order, and a confirmed
' delete on the Delete key. Handlers close over the arguments passed when they are registered, so
' attribute objects in the caller's list are changed in place as cells are drawn and edited. The
' module-wide hi property and the arrastoRecusado flag are the only state kept between events.
Imports System.Threading
Imports DevExpress.Data
Imports Lanletia.Shared.Libraries
Imports DevExpress.Utils
Imports DevExpress.Utils.Behaviors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils.DragDrop
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Lanletia.Shared.Libraries.Interfaces
Imports DevExpress.Utils.Menu
Imports Lanletia.Shared.Libraries.Extensibility
Imports RalraVan.CommonComponents.Interfaces
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Lanletia.GalveTor.Shared.Libraries

Namespace Extensions.GridView
Public Module GridView

    ''' <summary>
    ''' Written only by the MouseMove handler in AtivarDragAndDrop. Being module-wide, it holds the
    ''' hit info from whichever editable view the mouse last moved over.
    ''' </summary>
    Public Property hi As GridHitInfo
    Public Sub CarregaDataSource(Of T As IUpdatable)(ByVal grid As DevExpress.XtraGrid.Views.Grid.GridView, ByVal coluna As String, ByVal linhas As IEnumerable(Of T))
        ' DirectCast throws InvalidCastException if the column's editor is not a
        ' RepositoryItemSearchLookUpEdit.
        DirectCast(grid.Columns(coluna).ColumnEdit, RepositoryItemSearchLookUpEdit).DataSource = linhas
    End Sub

    ''' <summary>
    ''' The display-mode and edit-form events both route to DesenharCelulaValorDefeito, so a cell
    ''' gets the same editor whether edited in place or in the edit form. Display text and value
    ''' normalization get their own handlers.
    ''' </summary>
    Public Sub AtivaColunaValorDefault(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal conexao As String, ByVal utilizadorId As Integer, ByVal nomeModulo As String, atributos As List(Of Lanletia.Shared.Libraries.Extensibility.Attribute), ByVal documentHelper As IDocumentHelper, ByVal nomeColunaValorDefault As String, ByVal nomeColunaValorDefaultRtf As String)
        AddHandler view.CustomRowCellEditForEditing, Sub(s As Object, e As CustomRowCellEditEventArgs)
                                                         DesenharCelulaValorDefeito(view, conexao, utilizadorId, nomeModulo, atributos, documentHelper, nomeColunaValorDefault, nomeColunaValorDefaultRtf, e)
                                                     End Sub
        AddHandler view.CustomRowCellEdit, Sub(s As Object, e As CustomRowCellEditEventArgs)
                                               DesenharCelulaValorDefeito(view, conexao, utilizadorId, nomeModulo, atributos, documentHelper, nomeColunaValorDefault, nomeColunaValorDefaultRtf, e)
                                           End Sub
        AddHandler view.CustomColumnDisplayText, Sub(s As Object, e As CustomColumnDisplayTextEventArgs)
                                                     If e.Column.FieldName = nomeColunaValorDefault Then
                                                         ' This event supplies a data-source index rather
                                                         ' than a row handle, so it is converted before
                                                         ' GetRow. The row must implement ICampoAdicional, or
                                                         ' DirectCast throws.
                                                         Dim linha As ICampoAdicional = DirectCast(view.GetRow(view.GetRowHandle(e.ListSourceRowIndex)), ICampoAdicional)
                                                         If linha Is Nothing Then Return
                                                         ' Rows whose CodAtributo matches no attribute keep
                                                         ' the grid's default display text.
                                                         If Not atributos.Any(Function(c) c.CodAtributo = linha.CodAtributo) Then Return
                                                         RalraVan.CommonComponents.Extensibility.Extensibility.DrawCellTextValorDefeito(atributos.FirstOrDefault(Function(c) c.CodAtributo = linha.CodAtributo), view, e)
                                                     End If
                                                 End Sub
        AddHandler view.CellValueChanged, Sub(s As Object, e As CellValueChangedEventArgs)
                                              If e.Column.FieldName = nomeColunaValorDefault Then
                                                  Dim linha As ICampoAdicional = DirectCast(view.GetRow(e.RowHandle), ICampoAdicional)
                                                  If linha Is Nothing Then Return
                                                  ' Only rows tied to a Number-typed attribute are
                                                  ' normalized. Other types keep the text exactly as
                                                  ' entered.
                                                  If Not atributos.Any(Function(c) c.CodAtributo = linha.CodAtributo AndAlso c.Type = Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Number) Then Return
                                                  ' Every "." becomes the current culture's decimal
                                                  ' separator. For example, "3.5" becomes "3,5" under
                                                  ' a culture using ",", and stays "3.5" under one
                                                  ' using ".".
                                                  If linha.ValorDefault IsNot Nothing Then linha.ValorDefault = linha.ValorDefault.Replace(".", Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                                                  ' The normalized text is copied onto the attribute
                                                  ' so it matches the row. The Any check above
                                                  ' guarantees a matching attribute exists.
                                                  atributos.FirstOrDefault(Function(c) c.CodAtributo = linha.CodAtributo).ValorDefeito = linha.ValorDefault
                                              End If
                                          End Sub
    End Sub
    ''' <summary>
    ''' Before drawing, the row's current plain and RTF default values are copied onto the matching
    ''' attribute. This lets the editor start from this row's data and not from values left by a
    ''' previously drawn row that shares the attribute.
    ''' </summary>
    Private Sub DesenharCelulaValorDefeito(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal conexao As String, ByVal utilizadorId As Integer, ByVal nomeModulo As String, atributos As List(Of Lanletia.Shared.Libraries.Extensibility.Attribute), ByVal documentHelper As IDocumentHelper, ByVal nomeColunaValorDefault As String, nomeColunaValorDefaultRtf As String, ByVal e As CustomRowCellEditEventArgs)
        If e.Column.FieldName = nomeColunaValorDefault Then
            Dim linha As ICampoAdicional = DirectCast(view.GetRow(e.RowHandle), ICampoAdicional)
            If linha Is Nothing Then Return
            If Not atributos.Any(Function(c) c.CodAtributo = linha.CodAtributo) Then Return
            Dim atributo = atributos.FirstOrDefault(Function(c) c.CodAtributo = linha.CodAtributo)
            atributo.ValorDefeitoRtf = linha.ValorDefaultRtf
            atributo.ValorDefeito = linha.ValorDefault
            ' A fresh parameter list is built on every call, so it reflects the form's current
            ' values at the moment the editor is requested.
            RalraVan.CommonComponents.Extensibility.Extensibility.DrawCellValorDefeito(atributo, view, e, False, True, documentHelper, conexao, utilizadorId, nomeModulo, nomeColunaValorDefaultRtf, PreencheParametrosSql(view, utilizadorId))
        End If
    End Sub
    ''' <summary>
    ''' Builds the named SQL parameters passed to the default-value editor. UserId is always
    ''' present. Then, when the hosting form implements IFormGeral, ModuloId, ParEntrada and ColabId
    ''' are added, followed by the form's registry keys if it implements IKey. A name already in the
    ''' list is never added again, so earlier entries win.
    ''' </summary>
    Private Function PreencheParametrosSql(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, utilizadorId As Integer) As List(Of ItemFilter)
        Dim filtroDeBaseDados As New List(Of ItemFilter) From {
            New ItemFilter With {
                .Name = "UserId",
                .Value = utilizadorId,
                .Type = SqlDbType.Int
            }
        }
        Dim _f As Lanletia.Shared.Libraries.Interfaces.IFormGeral = TryCast(view.GridControl.FindForm(), Lanletia.Shared.Libraries.Interfaces.IFormGeral)
        If Not _f Is Nothing Then
            ' The Any checks keep names unique. This means a registry key further down can never
            ' replace these three values.
            If filtroDeBaseDados.Any(Function(p) p.Name = "ModuloId") = False Then filtroDeBaseDados.Add(New ItemFilter With {
                    .Name = "ModuloId",
                    .Value = _f.ModuloId,
                    .Type = SqlDbType.Int
                })
            If filtroDeBaseDados.Any(Function(p) p.Name = "ParEntrada") = False Then filtroDeBaseDados.Add(New ItemFilter With {
                    .Name = "ParEntrada",
                    .Value = _f.ParEntrada,
                    .Type = SqlDbType.VarChar
                })
            If filtroDeBaseDados.Any(Function(p) p.Name = "ColabId") = False Then filtroDeBaseDados.Add(New ItemFilter With {
                    .Name = "ColabId",
                    .Value = _f.ColaboradorId,
                    .Type = SqlDbType.Int
                })
        End If

        ' The same form may implement both interfaces. Registry keys whose name duplicates an
        ' existing entry, including an earlier key, are skipped.
        Dim comConnection As IKey = TryCast(view.GridControl.FindForm(), IKey)
        If Not comConnection Is Nothing Then
            comConnection.GetRegistryKeys.ForEach(Sub(chave)
                                                      If Not filtroDeBaseDados.Any(Function(p) p.Name = chave.Name) Then
                                                          ' TypeToSqlDbType converts the key's declared type
                                                          ' into the SqlDbType used by the parameter.
                                                          filtroDeBaseDados.Add(New ItemFilter With {
                                                              .Name = chave.Name,
                                                              .Value = chave.Value,
                                                              .Type = RalraVan.CommonComponents.Reporting.Utils.TypeToSqlDbType(chave.Type)
                                                          })
                                                      End If
                                                  End Sub)
        End If
        Return filtroDeBaseDados
    End Function

    Public Sub AtivaSequenciaAutomatica(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        AddHandler view.RowDeleted, Sub(s As Object, e As DevExpress.Data.RowDeletedEventArgs)
                                        If TypeOf e.Row Is ISequencia Then
                                            ' After a deletion, the remaining rows are renumbered
                                            ' from 1 in their current order, closing gaps. For
                                            ' example, 1, 2, 4 becomes 1, 2, 3. OrderBy is stable,
                                            ' so tied values keep their source order. DirectCast
                                            ' throws if the data source is not an IEnumerable(Of
                                            ' ISequencia).
                                            Dim sequencias = DirectCast(DirectCast(s, DevExpress.XtraGrid.Views.Grid.GridView).DataSource, IEnumerable(Of ISequencia))
                                            Dim sequenciaNextValue As Integer = 1
                                            sequencias.OrderBy(Function(seq) seq.Sequencia).ToList().ForEach(Sub(seq)
                                                                                                                 seq.Sequencia = sequenciaNextValue
                                                                                                                 sequenciaNextValue = sequenciaNextValue + 1
                                                                                                             End Sub)
                                        End If
                                    End Sub

        AddHandler view.PopupMenuShowing, Sub(s As Object, e As PopupMenuShowingEventArgs)
                                              ' The move items are added only when the menu opens
                                              ' over a row and the view is editable.
                                              Dim isInRowArea = view.CalcHitInfo(e.Point).InRow
                                              Dim isEditable = view.OptionsBehavior.Editable
                                              If isInRowArea AndAlso isEditable Then
                                                  Dim itemText = DictionaryController.Instance.GetDictionaryValue("Subir (Sequência)")
                                                  Dim menuItem As New DXMenuItem(itemText, Sub(s1 As Object, e1 As EventArgs)
                                                                                               SubirNaSequencia(view)
                                                                                           End Sub, Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("moveup", CType(5, DevExpress.Utils.Design.ImageType), CType(1, DevExpress.Utils.Design.ImageSize))) With {.BeginGroup = True}
                                                  e.Menu.Items.Add(menuItem)

                                                  Dim itemText2 = DictionaryController.Instance.GetDictionaryValue("Descer (Sequência)")
                                                  Dim menuItem2 As New DXMenuItem(itemText2, Sub(s1 As Object, e1 As EventArgs)
                                                                                                 DescerNaSequencia(view)
                                                                                             End Sub, Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("movedown", CType(5, DevExpress.Utils.Design.ImageType), CType(1, DevExpress.Utils.Design.ImageSize))) With {.BeginGroup = False}
                                                  e.Menu.Items.Add(menuItem2)
                                              End If
                                          End Sub
        ' Rows whose Sequencia is 0 are treated as new and numbered after the current maximum. For
        ' example, 1, 2, 0, 0 becomes 1, 2, 3, 4. If every row is 0, the maximum is 0, so
        ' numbering starts at 1. A data source that is not an ISequencia list is ignored.
        AddHandler view.RowCountChanged, Sub(s As Object, e As EventArgs)
                                             Dim sequencias = TryCast(DirectCast(s, DevExpress.XtraGrid.Views.Grid.GridView).DataSource, IEnumerable(Of ISequencia))
                                             If sequencias Is Nothing Then Return

                                             Dim nextSequencia = 1
                                             If sequencias.Any Then
                                                 nextSequencia = sequencias.Max(Function(seq) seq.Sequencia) + 1
                                             End If

                                             For Each sequencia In sequencias
                                                 If sequencia.Sequencia <> 0 Then Continue For
                                                 sequencia.Sequencia = nextSequencia
                                                 nextSequencia += 1
                                             Next
                                         End Sub
    End Sub
    ''' <summary>
    ''' Swaps each selected row with the nearest row of higher Sequencia. Selected rows are
    ''' processed from highest to lowest, so a block moves as a unit. With rows 1 to 4 and rows 3
    ''' and 4 selected, row 4 has no higher neighbour and row 3's neighbour is selected, so nothing
    ''' moves. With rows 2 and 3 selected, 3 swaps with 4 first, then 2 swaps with the new 3, giving
    ''' 3 and 4.
    ''' </summary>
    Public Sub DescerNaSequencia(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim sequencias = TryCast(view.DataSource, IEnumerable(Of ISequencia))
        If sequencias Is Nothing Then Return
        Dim sequenciasSelecionadas = view.GetSelectedRows.Select(Function(rowHandle As Integer) DirectCast(view.GetRow(rowHandle), ISequencia)).OrderByDescending(Function(p) p.Sequencia).ToList
        For Each sequenciaSelecionada In sequenciasSelecionadas
            Dim sequenciaMaisBaixa = sequencias.Where(Function(p) p.Sequencia > sequenciaSelecionada.Sequencia)?.OrderBy(Function(p) p.Sequencia)?.FirstOrDefault
            If sequenciaMaisBaixa Is Nothing Then Continue For
            ' The selected values are recomputed on every pass, so they reflect swaps already made
            ' in this loop. A selected neighbour is never swapped with, which keeps the relative
            ' order inside the selection.
            If Not sequenciasSelecionadas.Select(Function(p) p.Sequencia).Contains(sequenciaMaisBaixa.Sequencia) Then
                Dim sequenciaValor = sequenciaSelecionada.Sequencia
                sequenciaSelecionada.Sequencia = sequenciaMaisBaixa.Sequencia
                sequenciaMaisBaixa.Sequencia = sequenciaValor
            End If
        Next
        ' RefreshData makes the grid re-read the Sequencia values changed directly on the row
        ' objects.
        view.RefreshData()
    End Sub
    ''' <summary>
    ''' Mirrors DescerNaSequencia. Selected rows are processed from lowest to highest, and each one
    ''' swaps with the nearest unselected row of lower Sequencia.
    ''' </summary>
    Public Sub SubirNaSequencia(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim sequencias = TryCast(view.DataSource, IEnumerable(Of ISequencia))
        If sequencias Is Nothing Then Return
        Dim sequenciasSelecionadas = view.GetSelectedRows.Select(Function(rowHandle As Integer) DirectCast(view.GetRow(rowHandle), ISequencia)).OrderBy(Function(p) p.Sequencia).ToList
        For Each sequenciaSelecionada In sequenciasSelecionadas
            Dim sequenciaMaisAlta = sequencias.Where(Function(p) p.Sequencia < sequenciaSelecionada.Sequencia)?.OrderByDescending(Function(p) p.Sequencia)?.FirstOrDefault
            If sequenciaMaisAlta Is Nothing Then Continue For
            If Not sequenciasSelecionadas.Select(Function(p) p.Sequencia).Contains(sequenciaMaisAlta.Sequencia) Then
                Dim sequenciaValor = sequenciaSelecionada.Sequencia
                sequenciaSelecionada.Sequencia = sequenciaMaisAlta.Sequencia
                sequenciaMaisAlta.Sequencia = sequenciaValor
            End If
        Next
        view.RefreshData()
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Sub AtivarDragAndDrop(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal grid As GridControl, manager As BehaviorManager)
        ' Expects a DragDropBehavior already attached to the view through the given manager.
        Dim dragDropBehavior As DragDropBehavior = manager.GetBehavior(Of DragDropBehavior)(view)
        ' Captured by both the begin and end handlers. A drag cancelled at the start also skips
        ' the renumbering at the end.
        Dim arrastoRecusado = False
        AddHandler dragDropBehavior.EndDragDrop, Sub(sender As Object, e As EndDragDropEventArgs)
                                                     If arrastoRecusado Then Return
                                                     ' Once a drop completes, each data row gets its
                                                     ' visible position plus one as its Sequencia, so the
                                                     ' on-screen order becomes the numbering. Every row
                                                     ' must implement ISequencia, or DirectCast throws.
                                                     For i As Integer = 0 To view.DataRowCount - 1
                                                         Dim visibleIndex = view.GetVisibleIndex(i)
                                                         DirectCast(view.GetRow(i), ISequencia).Sequencia = visibleIndex + 1
                                                     Next
                                                     view.RefreshData()
                                                     Return
                                                 End Sub
        AddHandler dragDropBehavior.BeginDragDrop, Sub(sender As Object, e As BeginDragDropEventArgs)
                                                       ' A drag is refused while any column sorts the view,
                                                       ' because then the visible order follows the sort
                                                       ' and not a manual order. It is also refused when
                                                       ' the view is not editable.
                                                       If view.SortedColumns.Any() OrElse Not view.OptionsBehavior.Editable Then
                                                           arrastoRecusado = True
                                                           e.Cancel = True
                                                           Return
                                                       End If
                                                       arrastoRecusado = False
                                                   End Sub
        AddHandler dragDropBehavior.DragOver, Sub(sender As Object, e As DragOverEventArgs)
                                                  If Not view.OptionsBehavior.Editable Then Return

                                                  ' DragOverGridEventArgs works out the insert
                                                  ' position, indicator, action and cursor for the
                                                  ' grid. These are copied onto the generic event, and
                                                  ' marking it handled stops the default processing.
                                                  Dim drgevent As DragOverGridEventArgs = DragOverGridEventArgs.GetDragOverGridEventArgs(e)
                                                  e.InsertType = drgevent.InsertType
                                                  e.InsertIndicatorLocation = drgevent.InsertIndicatorLocation
                                                  e.Action = drgevent.Action
                                                  Cursor.Current = drgevent.Cursor
                                                  drgevent.Handled = True
                                              End Sub
        ' In an editable view, the hand cursor shows over data rows and the default cursor shows
        ' elsewhere. In a read-only view, the cursor is left untouched.
        AddHandler view.MouseMove, Sub(sender As Object, e As MouseEventArgs)
                                       If view.OptionsBehavior.Editable Then
                                           hi = view.CalcHitInfo(e.X, e.Y)
                                           If hi.InDataRow Then
                                               view.GridControl.Cursor = Cursors.Hand
                                           Else
                                               view.GridControl.Cursor = Cursors.Default
                                           End If
                                       End If
                                   End Sub
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Public Sub ValidaRemocao(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        ' Each call adds another handler to the view, so each call adds another confirmation and
        ' delete per key press.
        AddHandler view.KeyUp, AddressOf View_KeyUp
    End Sub

    Private Sub View_KeyUp(sender As Object, e As KeyEventArgs)
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        ' KeyData includes the modifier keys, so only a bare Delete is handled. Shift+Delete and
        ' Ctrl+Delete are not.
        If Not view.OptionsBehavior.Editable OrElse e.KeyData <> Keys.Delete Then Return
        If MessageController.Instance.ShowMessage(DictionaryController.Instance.GetDictionaryValue("Deseja remover as linhas selecionadas?"), MessageController.enumIcon.Question) <> DialogResult.Yes Then Return
        view.DeleteSelectedRows()
        ' The key is marked handled only after the rows are deleted. Declining the confirmation
        ' leaves the event unhandled.
        e.Handled = True
    End Sub
End Module
End Namespace
