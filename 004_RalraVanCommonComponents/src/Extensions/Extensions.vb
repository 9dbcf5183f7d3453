Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.QuavaTia
Imports RalraVan.CommonComponents.ComponentesVisuais
Imports DevExpress.Utils
Imports DevExpress.Utils.Filtering
Imports DevExpress.Utils.Win
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGantt
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports System.Windows.Forms

Namespace Extensions

    Public Module Extensions
        Public Property ConfigurationList As Lanletia.Shared.Libraries.Configurations.Configuration = Nothing

        ''' <summary>
        ''' Calls SetAdvancedFiltersColumn with no explicit mode on each column already in the view.
        ''' Columns added later are not covered here; _AddColumn handles those one at a time.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetAdvancedFilters(gridView As DevExpress.XtraGrid.Views.Grid.GridView)
            Dim col As GridColumn
            For Each col In gridView.Columns
                SetAdvancedFiltersColumn(col)
            Next
        End Sub

        ''' <summary>
        ''' Passing Nothing as the mode makes the popup mode depend on the column's UnboundType.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetAdvancedFiltersColumn(column As GridColumn)
            SetAdvancedFiltersColumn(column, Nothing)
        End Sub

        ''' <summary>
        ''' With a mode given, Default and Excel both map to the grid's Excel popup and DateAlt maps
        ''' to DateAlt. Without a mode, unbound DateTime columns get DateSmart and all other columns
        ''' get Excel. Example: an unbound DateTime column with Nothing gets DateSmart; the same
        ''' column with DateAlt gets DateAlt and also value filtering.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetAdvancedFiltersColumn(column As GridColumn, filterPopupType As Column.FilterPopupMode?)
            If filterPopupType.HasValue Then
                Select Case filterPopupType.Value
                    Case Extensions.Column.FilterPopupMode.[Default]
                        column.OptionsFilter.FilterPopupMode = DevExpress.XtraGrid.Columns.FilterPopupMode.Excel
                    Case Extensions.Column.FilterPopupMode.Excel
                        column.OptionsFilter.FilterPopupMode = DevExpress.XtraGrid.Columns.FilterPopupMode.Excel
                    Case Extensions.Column.FilterPopupMode.DateAlt
                        column.OptionsFilter.FilterPopupMode = DevExpress.XtraGrid.Columns.FilterPopupMode.DateAlt
                End Select
            Else
                ' Only UnboundType is checked here. A bound column keeps UnboundType Bound and so
                ' falls to Excel, whatever its data type.
                Select Case column.UnboundType
                    Case DevExpress.Data.UnboundColumnType.DateTime
                        column.OptionsFilter.FilterPopupMode = DevExpress.XtraGrid.Columns.FilterPopupMode.DateSmart
                    Case Else
                        column.OptionsFilter.FilterPopupMode = DevExpress.XtraGrid.Columns.FilterPopupMode.Excel
                End Select
            End If

            ' Only DateAlt switches filtering to raw values. Other modes keep the FilterMode the
            ' column already had, such as DisplayText set earlier by _AddColumn.
            If filterPopupType.HasValue AndAlso filterPopupType.Value = Extensions.Column.FilterPopupMode.DateAlt Then
                column.FilterMode = DevExpress.XtraGrid.ColumnFilterMode.Value
            End If

            ' Auto-filter row text matches anywhere in the cell, not just at the start, whatever
            ' the popup mode.
            column.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains
        End Sub


        ''' <summary>
        ''' Set on Column.TipoColuna to give a grid column header an icon. Every member has its own
        ''' case in ObterIconePorTipoColuna.
        ''' </summary>
        Public Enum TipoColuna
            Amostra = 0
            MetodoAnalise = 1
            Parametro = 2
            TipoAmostra = 3
            PontoAmostragem = 4
            ProdutoAmostra = 5
            Area = 6
            Telefone = 7
            Data = 8
            Pais = 9
            Cliente = 10
            Morada = 11
            Colaborador = 12
            Utilizador = 13
            Artigo = 14
            ConfParametro = 15
            Equipamento = 16
            Colheita = 17
            Especificacao = 18
            GrupoParametros = 19
            TipoColheita = 20
        End Enum

        ''' <summary>
        ''' Plain descriptor read by _AddColumn and AdicionaColunaGantt; nothing is applied until
        ''' one of them reads it. The editor is chosen by priority: EditObj first, then EditMask
        ''' with MaskType, then DataSource with both ValueMember and DisplayMember set. That last
        ''' case builds a nested search look-up using Columns, ShowColumnHeaders, ShowAutoFilterRow
        ''' and ColumnAutoWidth.
        ''' </summary>
        Public Class Column
            Public Property FieldName() As String = String.Empty
            Public Property Caption() As String = String.Empty
            ''' <summary>
            ''' Nothing leaves the grid column's own width unchanged; the default is 50.
            ''' </summary>
            Public Property Width() As Integer? = 50
            ''' <summary>
            ''' Assigned straight to ColumnEdit, so it must be a repository item the target column
            ''' accepts. When set, it wins over every other editor setting below.
            ''' </summary>
            Public Property EditObj() As Object = Nothing
            Public Property Visible As Boolean = True
            Public Property EditMask() As String = Nothing
            ''' <summary>
            ''' Nothing here means the enum's zero value. It is read together with EditMask, and a
            ''' Numeric value also makes _AddColumn filter on display text.
            ''' </summary>
            Public Property MaskType() As DevExpress.XtraEditors.Mask.MaskType = Nothing
            Public Property DataSource() As System.Collections.IList = Nothing
            Public Property ValueMember() As String = Nothing
            Public Property DisplayMember() As String = Nothing
            ''' <summary>
            ''' Popup columns for the nested look-up. If an empty list is given,
            ''' SetBaseConfiguration adds the value and display columns into this same list object,
            ''' so a descriptor used twice brings those two entries along.
            ''' </summary>
            Public Property Columns() As List(Of Column) = New List(Of Column)
            Public Property ShowColumnHeaders() As Boolean = False
            Public Property ShowAutoFilterRow() As Boolean = True
            Public Property ColumnAutoWidth() As Boolean = True
            ''' <summary>
            ''' Passed to SetAdvancedFiltersColumn only when the grid control is exactly MyDXGrid
            ''' with HasAdvancedFilters set.
            ''' </summary>
            Public Property FilterPopupType() As FilterPopupMode = FilterPopupMode.[Default]
            ''' <summary>
            ''' Copied to the grid column only when it is not Nothing.
            ''' </summary>
            Public Property UnboundDataType() As System.Type = Nothing
            ''' <summary>
            ''' Nothing means the header gets no icon.
            ''' </summary>
            Public Property TipoColuna() As TipoColuna?

            ''' <summary>
            ''' The values equal DevExpress's own FilterPopupMode values, yet
            ''' SetAdvancedFiltersColumn still translates them case by case rather than casting.
            ''' </summary>
            Public Enum FilterPopupMode
                [Default] = DevExpress.XtraGrid.Columns.FilterPopupMode.Default
                DateAlt = DevExpress.XtraGrid.Columns.FilterPopupMode.DateAlt
                Excel = DevExpress.XtraGrid.Columns.FilterPopupMode.Excel
            End Enum
        End Class

        ''' <summary>
        ''' Gantt counterpart of _AddColumn, with the same find-or-create step and the same editor
        ''' priority. Unlike _AddColumn, it reapplies Visible on every call. It never applies
        ''' advanced filters, type-based filter modes, unbound types or icons. It builds the look-up
        ''' editor directly rather than through AddComboColumn, so no PostEditor handler is
        ''' attached.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub AdicionaColunaGantt(ganttControl As GanttControl, coluna As Column)
            With ganttControl
                ' A column that already has this field name is reused and reconfigured. Only a
                ' missing column is created, as visible or hidden according to coluna.Visible.
                If .Columns(coluna.FieldName) Is Nothing Then
                    If coluna.Visible Then
                        .Columns.AddVisible(coluna.FieldName)
                    Else
                        .Columns.AddField(coluna.FieldName)
                    End If
                End If

                If Not String.IsNullOrEmpty(coluna.Caption) Then
                    .Columns(coluna.FieldName).Caption = coluna.Caption
                End If

                If coluna.Width IsNot Nothing Then
                    .Columns(coluna.FieldName).Width = coluna.Width.Value
                End If

                .Columns(coluna.FieldName).FieldName = coluna.FieldName
                ' Visibility is set again even for a column that already existed, which _AddColumn
                ' does not do.
                .Columns(coluna.FieldName).Visible = coluna.Visible
                .Columns(coluna.FieldName).OptionsFilter.AutoFilterCondition = DevExpress.XtraTreeList.Columns.AutoFilterCondition.Contains

                If coluna.EditObj IsNot Nothing Then
                    .Columns(coluna.FieldName).ColumnEdit = coluna.EditObj
                ElseIf Not String.IsNullOrEmpty(coluna.EditMask) Then
                    ' Each column gets its own masked editor. UseMaskAsDisplayFormat makes cells
                    ' that are not being edited show the masked text too.
                    Dim textEdit As New RepositoryItemTextEdit
                    textEdit.Mask.UseMaskAsDisplayFormat = True
                    textEdit.Mask.EditMask = coluna.EditMask
                    textEdit.Mask.MaskType = coluna.MaskType
                    .Columns(coluna.FieldName).ColumnEdit = textEdit

                    ' Numeric masks filter on display text, so the Contains auto-filter compares
                    ' the formatted strings.
                    If coluna.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric Then
                        .Columns(coluna.FieldName).FilterMode = ColumnFilterMode.DisplayText
                    End If
                ElseIf coluna.DataSource IsNot Nothing AndAlso Not String.IsNullOrEmpty(coluna.DisplayMember) AndAlso Not String.IsNullOrEmpty(coluna.ValueMember) Then
                    ' This branch needs DataSource and both members; if only one member is set,
                    ' the column keeps its default editor.
                    Dim searchEdit As New RepositoryItemSearchLookUpEdit
                    SetBaseConfiguration(searchEdit, coluna.DataSource, coluna.ValueMember, coluna.DisplayMember, coluna.Columns, showColumnHeaders:=coluna.ShowColumnHeaders, showAutoFilterRow:=coluna.ShowAutoFilterRow, columnAutoWidth:=coluna.ColumnAutoWidth)

                    ganttControl.Columns(coluna.FieldName).ColumnEdit = searchEdit
                    ganttControl.Columns(coluna.FieldName).FilterMode = ColumnFilterMode.DisplayText
                    .Columns(coluna.FieldName).FilterMode = ColumnFilterMode.DisplayText
                End If
            End With
        End Sub

        ''' <summary>
        ''' Public entry point that forwards to the private _AddColumn, which serves both grid views
        ''' and the inner views of search look-ups.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub AddColumn(gridView As DevExpress.XtraGrid.Views.Grid.GridView, column As Column)
            Call Global.RalraVan.CommonComponents.Extensions._AddColumn(gridView, column)
        End Sub

        ''' <summary>
        ''' Standard setup for a standalone search look-up control. It hides the find panel buttons,
        ''' lets the value be cleared to a blank display, and stops automatic column creation. It
        ''' then applies the grid view baseline to the popup view and turns single selection back
        ''' on.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetBaseConfiguration(searchLookUpEdit As DevExpress.XtraEditors.SearchLookUpEdit)
            With searchLookUpEdit
                .Properties.PopupFilterMode = PopupFilterMode.Default

                'Remove Find Button
                .Properties.View.OptionsFind.ShowFindButton = False
                'Remove Clear Button
                .Properties.View.OptionsFind.ShowClearButton = False

                'Alargar o popup das pesquisas
                .Properties.PopupFormMinSize = New Size(600, 300)

                ' Popup width follows the control's width at the time of this call; the minimum
                ' size set above still applies.
                .Properties.PopupFormSize = New Size(searchLookUpEdit.Width, 275)

                'Remove Find Button
                .Properties.View.OptionsFind.ShowFindButton = False
                'Remove Clear Button
                .Properties.View.OptionsFind.ShowClearButton = False

                ' Empty null text together with AllowNullInput lets the user clear the value and
                ' see a blank editor.
                .Properties.NullText = String.Empty
                .Properties.AllowNullInput = DefaultBoolean.True

                ' With auto-population off, columns must be added explicitly, for example through
                ' AddColumn, or the popup grid shows none.
                .Properties.View.OptionsBehavior.AutoPopulateColumns = False

                ' This must run before the next line. The grid baseline turns MultiSelect on, and
                ' the following line restores single selection for a look-up.
                searchLookUpEdit.Properties.View.SetBaseConfiguration()
                .Properties.View.OptionsSelection.MultiSelect = False
            End With
        End Sub

        ''' <summary>
        ''' Baseline for read-only grid views. It makes the view non-editable, uses cell-range
        ''' selection and even-row shading, and fixes rows at 26 pixels. It adds a footer and a
        ''' Count group summary, enables copying with headers, and attaches a SelectionChanged
        ''' handler that decides per selection whether headers are copied.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetBaseConfiguration(gridView As DevExpress.XtraGrid.Views.Grid.GridView)
            gridView.OptionsBehavior.Editable = False
            gridView.OptionsSelection.EnableAppearanceFocusedCell = False
            gridView.OptionsView.ShowIndicator = False
            gridView.OptionsView.ShowVerticalLines = DefaultBoolean.True
            gridView.OptionsClipboard.CopyColumnHeaders = DefaultBoolean.True
            gridView.OptionsClipboard.CopyColumnHeaders = DefaultBoolean.True

            gridView.OptionsDetail.SmartDetailExpandButtonMode = DetailExpandButtonMode.CheckAllDetails
            gridView.OptionsView.EnableAppearanceEvenRow = True

            gridView.RowHeight = 26
            gridView.ColumnPanelRowHeight = 26

            gridView.OptionsPrint.AutoWidth = False
            gridView.OptionsPrint.PrintDetails = True

            ' The type comparison is exact, so a control derived from MyDXGrid does not match and
            ' its columns get no advanced filters here.
            If GetType(MyDXGrid) Is gridView.GridControl.GetType AndAlso DirectCast(gridView.GridControl, MyDXGrid).HasAdvancedFilters Then
                gridView.SetAdvancedFilters()
            End If

            gridView.OptionsView.ShowFooter = True
            ' Checked first so that calling this method again on the same view does not add a
            ' second Count summary.
            If Not gridView.GroupSummary.Any(Function(g) g.SummaryType = DevExpress.Data.SummaryItemType.Count) Then
                gridView.GroupSummary.Add(DevExpress.Data.SummaryItemType.Count, String.Empty)
            End If

            gridView.FocusRectStyle = DrawFocusRectStyle.RowFocus
            ' Cell selection lets users select ranges of cells; _SetCopyBehaviour reads them back
            ' through GetSelectedCells.
            gridView.OptionsSelection.MultiSelect = True
            gridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
            gridView.OptionsSelection.EnableAppearanceFocusedRow = False

            gridView.OptionsClipboard.CopyColumnHeaders = DefaultBoolean.True
            gridView.OptionsClipboard.AllowCopy = DefaultBoolean.True

            gridView.OptionsFind.AllowFindInExpandedDetails = DefaultBoolean.True

            ' Each call adds one more subscription, so on a view configured twice the handler runs
            ' twice per selection change.
            AddHandler gridView.SelectionChanged, AddressOf _SetCopyBehaviour
        End Sub
        ''' <summary>
        ''' Calls on sender are late-bound, so this relies on Option Strict being off. With one or
        ''' no selected cell, header copying is turned off, so copying gives just the value. With
        ''' more than one cell, or in RowSelect mode, it is turned on. Example: selecting a 2 by 2
        ''' block (4 cells) copies with headers, while a single cell copies only its text.
        ''' </summary>
        Private Sub _SetCopyBehaviour(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
            Dim selectedCells As GridCell() = sender.GetSelectedCells()
            If selectedCells.Count() <= 1 Then
                sender.OptionsClipboard.CopyColumnHeaders = False
                sender.OptionsBehavior.CopyToClipboardWithColumnHeaders = False
            End If

            ' In RowSelect mode this check runs after the first one, so headers stay on even when
            ' only one cell is selected.
            If sender.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect Or selectedCells.Count() > 1 Then
                sender.OptionsClipboard.CopyColumnHeaders = True
                sender.OptionsBehavior.CopyToClipboardWithColumnHeaders = True
            End If
        End Sub

        ''' <summary>
        ''' Sets up a repository search look-up used as a cell editor. It binds the data source and
        ''' members, applies the grid baseline to the popup view and adds the popup columns. It also
        ''' maps a cleared value to clearValue and hooks the Enter-to-select and popup-sizing
        ''' handlers. Every call adds those handlers again, so it is meant to run once per
        ''' repository item.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetBaseConfiguration(repositoryItemSearchLookUpEdit As RepositoryItemSearchLookUpEdit, dataSource As Object, valueMember As String, displayMember As String, columns As List(Of Column), Optional clearValue As Object = Nothing, Optional showColumnHeaders As Boolean = False, Optional showAutoFilterRow As Boolean = True, Optional columnAutoWidth As Boolean = True)
            With repositoryItemSearchLookUpEdit
                'Fonte de dados
                .DataSource = Nothing
                ' DataSource is reset to Nothing first, so this assignment always changes the
                ' property, even when the same list object is passed again.
                .DataSource = dataSource
                .DisplayMember = displayMember
                .ValueMember = valueMember

                .PopupFilterMode = PopupFilterMode.Default

                'Remove Find Button
                .View.OptionsFind.ShowFindButton = False
                'Remove Clear Button
                .View.OptionsFind.ShowClearButton = False

                'Remove Find Button
                .View.OptionsFind.ShowFindButton = False
                'Remove Clear Button
                .View.OptionsFind.ShowClearButton = False

                .NullText = String.Empty
                .AllowNullInput = DefaultBoolean.True

                .View.OptionsBehavior.AutoPopulateColumns = False

                ' With AddNewColumns off, restoring a saved layout does not add columns that were
                ' not added here.
                .View.OptionsLayout.Columns.AddNewColumns = False

                'Configuração base
                repositoryItemSearchLookUpEdit.View.SetBaseConfiguration()

                ' These popup-specific settings come after the baseline so they override it:
                ' footer off, caller's auto-filter and auto-width choices, and single selection.
                .View.OptionsView.ShowAutoFilterRow = showAutoFilterRow
                .View.OptionsView.ShowFooter = False
                .View.OptionsView.ColumnAutoWidth = columnAutoWidth

                .View.OptionsSelection.MultiSelect = False

                ' The popup resizes to fit the best-fit column widths when it opens.
                .BestFitMode = DevExpress.XtraEditors.Controls.BestFitMode.BestFitResizePopup

                ' Without caller columns, a narrow value column (50) and a wide display column
                ' (400) are added, and headers follow showColumnHeaders. When columns are given,
                ' the header setting is left as the baseline set it.
                If columns Is Nothing OrElse columns.Count = 0 Then

                    If columns Is Nothing Then
                        columns = New List(Of Column)
                    End If

                    ' When an empty list was passed, these entries go into the caller's list,
                    ' which keeps them after the call.
                    columns.Add(New Column With {.FieldName = valueMember, .Caption = valueMember, .Width = 50})
                    columns.Add(New Column With {.FieldName = displayMember, .Caption = displayMember, .Width = 400})

                    repositoryItemSearchLookUpEdit.View.OptionsView.ShowColumnHeaders = showColumnHeaders
                End If

                ' Each descriptor goes through AddColumn into _AddColumn. A descriptor with its
                ' own data source therefore gets its own nested look-up.
                columns.ForEach(Sub(c) AddColumn(repositoryItemSearchLookUpEdit.View, c))

                ' Clearing the editor produces Nothing, which is replaced here by clearValue. With
                ' clearValue 0, a cleared cell stores 0; with the default Nothing it stays
                ' Nothing.
                AddHandler repositoryItemSearchLookUpEdit.EditValueChanging, Sub(s As Object, e As ChangingEventArgs)
                                                                                 If (e.NewValue Is Nothing) Then
                                                                                     e.NewValue = clearValue
                                                                                 End If
                                                                             End Sub

                ' SearchLookUpEdit_Popup wires Enter on the find box each time the popup opens.
                ' BeforePopup sizes the popup from the row count.
                AddHandler repositoryItemSearchLookUpEdit.Popup, AddressOf SearchLookUpEdit_Popup
                AddHandler repositoryItemSearchLookUpEdit.BeforePopup, AddressOf SearchLookUpEdit_BeforePopup
            End With
        End Sub

        ''' <summary>
        ''' Height grows with the row count: RowCount times RowHeight plus 220, capped at 500.
        ''' Example: at the baseline 26-pixel row height, 8 rows give 8*26+220 = 428, and 12 rows
        ''' give 532, which is capped to 500. A width of 0 leaves the form width to the minimum size
        ''' set below.
        ''' </summary>
        Friend Sub SearchLookUpEdit_BeforePopup(ss As Object, e As EventArgs)
            With DirectCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties
                'Ajuste do tamanho do popup para se adaptar ao conteudo
                Dim h As Integer = .View.RowCount * .View.RowHeight + 220
                If (h > 500) Then
                    h = 500
                End If
                .PopupFormSize = New Size(0, h)

                ' The minimum width is 1.2 times the editor's width when that fits on the primary
                ' screen, otherwise the editor's own width. Example: a 1000-pixel editor gives
                ' 1200 on a 1920-pixel screen, but only 1000 on a 1024-pixel screen.
                If DirectCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Width * 1.2 <= Screen.PrimaryScreen.Bounds.Width Then
                    .PopupFormMinSize = New Size(CInt(DirectCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Width * 1.2), 0)
                Else
                    .PopupFormMinSize = New Size(DirectCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Width, 0)
                End If

            End With
        End Sub

        ''' <summary>
        ''' Turns an existing grid column into a search look-up editor; the column named fieldName
        ''' must already exist, because it is indexed directly. Filtering uses display text, so
        ''' users filter by the shown member rather than the stored key. Here showAutoFilterRow
        ''' defaults to False, unlike SetBaseConfiguration.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub AddComboColumn(gridView As DevExpress.XtraGrid.Views.Grid.GridView, fieldName As String, dataSource As System.Collections.IList, valueMember As String, displayMember As String, columns As List(Of Column), Optional clearValue As Object = Nothing, Optional showColumnHeaders As Boolean = False, Optional showAutoFilterRow As Boolean = False, Optional columnAutoWidth As Boolean = True)
            Dim reposNested As New RepositoryItemSearchLookUpEdit()
            SetBaseConfiguration(reposNested, dataSource, valueMember, displayMember, columns, clearValue, showColumnHeaders, showAutoFilterRow, columnAutoWidth)

            ' PostEditor commits the picked value to the row straight away instead of waiting for
            ' the cell to lose focus. It posts through the grid control's currently focused view,
            ' not the captured gridView.
            AddHandler reposNested.EditValueChanged, Sub(s As Object, e As EventArgs)
                                                         gridView.GridControl.FocusedView.PostEditor()
                                                     End Sub

            gridView.Columns(fieldName).ColumnEdit = reposNested
            gridView.Columns(fieldName).FilterMode = ColumnFilterMode.DisplayText
        End Sub


        ''' <summary>
        ''' Auto-population is turned off before adding, so the popup grid shows only explicitly
        ''' added columns.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub AddColumn(searchLookUpEdit As DevExpress.XtraEditors.SearchLookUpEdit, column As Column)
            searchLookUpEdit.Properties.View.OptionsBehavior.AutoPopulateColumns = False
            Call Global.RalraVan.CommonComponents.Extensions._AddColumn(searchLookUpEdit.Properties.View, column)
        End Sub

        ''' <summary>
        ''' Overload for MySearchlookUpEdit, so extension calls on that type, such as those in
        ''' Initialize, resolve here; the body is the same as the SearchLookUpEdit overload.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub AddColumn(searchLookUpEdit As MySearchlookUpEdit, column As Column)
            searchLookUpEdit.Properties.View.OptionsBehavior.AutoPopulateColumns = False
            Call Global.RalraVan.CommonComponents.Extensions._AddColumn(searchLookUpEdit.Properties.View, column)
        End Sub

        ''' <summary>
        ''' Shared worker for the AddColumn overloads and SetBaseConfiguration. It finds or creates
        ''' the column by field name and applies caption and width when given. It then picks one
        ''' editor by priority and a matching filter mode, and finally applies advanced filters,
        ''' unbound type and header icon. Calling it again for the same field reconfigures the
        ''' existing column but leaves its visibility as it was.
        ''' </summary>
        Private Sub _AddColumn(gridView As DevExpress.XtraGrid.Views.Grid.GridView, column As Column)

            With gridView

                If .Columns(column.FieldName) Is Nothing Then
                    If column.Visible Then
                        .Columns.AddVisible(column.FieldName)
                    Else
                        .Columns.AddField(column.FieldName)
                    End If

                End If

                If Not String.IsNullOrEmpty(column.Caption) Then
                    .Columns(column.FieldName).Caption = column.Caption
                End If

                If column.Width IsNot Nothing Then
                    .Columns(column.FieldName).Width = column.Width.Value
                End If

                .Columns(column.FieldName).FieldName = column.FieldName

                .Columns(column.FieldName).OptionsFilter.AutoFilterCondition = AutoFilterCondition.Contains

                If column.EditObj IsNot Nothing Then
                    .Columns(column.FieldName).ColumnEdit = column.EditObj
                ElseIf Not String.IsNullOrEmpty(column.EditMask) Then
                    Dim textEdit As New RepositoryItemTextEdit
                    textEdit.Mask.UseMaskAsDisplayFormat = True
                    textEdit.Mask.EditMask = column.EditMask
                    textEdit.Mask.MaskType = column.MaskType
                    .Columns(column.FieldName).ColumnEdit = textEdit

                    If column.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric Then
                        .Columns(column.FieldName).FilterMode = ColumnFilterMode.DisplayText
                    End If
                ElseIf column.DataSource IsNot Nothing AndAlso Not String.IsNullOrEmpty(column.DisplayMember) AndAlso Not String.IsNullOrEmpty(column.ValueMember) Then
                    ' Hands off to AddComboColumn, which builds a new repository look-up from the
                    ' descriptor's own data source and popup columns.
                    gridView.AddComboColumn(column.FieldName, column.DataSource, column.ValueMember, column.DisplayMember, column.Columns, showColumnHeaders:=column.ShowColumnHeaders, showAutoFilterRow:=column.ShowAutoFilterRow, columnAutoWidth:=column.ColumnAutoWidth)
                    .Columns(column.FieldName).FilterMode = ColumnFilterMode.DisplayText
                ' Integer, Decimal and Double columns, or any column with a numeric mask, filter
                ' on display text. The Contains auto-filter can then match part of a number:
                ' typing 25 finds 1250.
                ElseIf .Columns(column.FieldName).ColumnType Is GetType(Integer) OrElse .Columns(column.FieldName).ColumnType Is GetType(Decimal) OrElse .Columns(column.FieldName).ColumnType Is GetType(Double) OrElse column.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric Then
                    .Columns(column.FieldName).FilterMode = ColumnFilterMode.DisplayText
                Else
                    ' Value filtering is the fallback for every other column without a look-up or
                    ' masked editor.
                    .Columns(column.FieldName).FilterMode = ColumnFilterMode.Value
                End If

                ' Advanced filters depend on the exact control type, as in the GridView baseline.
                If GetType(MyDXGrid) Is gridView.GridControl.GetType AndAlso DirectCast(gridView.GridControl, MyDXGrid).HasAdvancedFilters Then
                    .Columns(column.FieldName).SetAdvancedFiltersColumn(column.FilterPopupType)

                    ' For Integer columns with an Excel popup, EnableNonMaskedInput is called on
                    ' the from and to range editors when they are text editors. A new handler is
                    ' attached for each column added through here, so a view with five such
                    ' columns runs this check five times per popup.
                    AddHandler gridView.FilterPopupExcelCustomizeTemplate, Sub(sender As Object, e As FilterPopupExcelCustomizeTemplateEventArgs)
                                                                               If GetType(Integer) Is e.Column.ColumnType AndAlso DevExpress.XtraGrid.Columns.FilterPopupMode.Excel = e.Column.OptionsFilter.FilterPopupMode Then
                                                                                   Dim fromEditor = TryCast(e.GetFromValueEditor(), DevExpress.XtraEditors.TextEdit)
                                                                                   If fromEditor IsNot Nothing Then fromEditor.Properties.EnableNonMaskedInput()
                                                                                   Dim toEditor = TryCast(e.GetToValueEditor(), DevExpress.XtraEditors.TextEdit)
                                                                                   If toEditor IsNot Nothing Then toEditor.Properties.EnableNonMaskedInput()
                                                                               End If
                                                                           End Sub

                End If

                ' Applied after the editor is chosen, so the branches above still saw the column's
                ' earlier unbound type.
                If column.UnboundDataType IsNot Nothing Then
                    .Columns(column.FieldName).UnboundDataType = column.UnboundDataType
                End If

                ' The image is only set when the lookup returns one; Nothing leaves any existing
                ' header image in place.
                If column.TipoColuna IsNot Nothing Then
                    Dim imagem = ObterIconePorTipoColuna(column.TipoColuna.Value)
                    If imagem IsNot Nothing Then
                        .Columns(column.FieldName).Image = imagem
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Maps each TipoColuna to a header icon of Small16 size. Most icons come from
        ''' IconController by module id and four come from the DevExpress image gallery by name; the
        ''' ids and ImageType value are passed as they are. Any other value returns Nothing, which
        ''' _AddColumn treats as no icon.
        ''' </summary>
        Private Function ObterIconePorTipoColuna(tipo As TipoColuna) As Image
            Select Case tipo
                Case TipoColuna.Amostra
                    Return Imagens.IconController.Instance.GetIconByModuleId(30147, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Area
                    Return Imagens.IconController.Instance.GetIconByModuleId(30186, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.MetodoAnalise
                    Return Imagens.IconController.Instance.GetIconByModuleId(30194, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Parametro
                    Return Imagens.IconController.Instance.GetIconByModuleId(30190, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.TipoAmostra
                    Return Imagens.IconController.Instance.GetIconByModuleId(30188, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.PontoAmostragem
                    Return Imagens.IconController.Instance.GetIconByModuleId(30187, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.ProdutoAmostra
                    Return Imagens.IconController.Instance.GetIconByModuleId(20370, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Cliente
                    Return Imagens.IconController.Instance.GetIconByModuleId(20457, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Colaborador
                    Return Imagens.IconController.Instance.GetIconByModuleId(20002, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Artigo
                    Return Imagens.IconController.Instance.GetIconByModuleId(20093, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Utilizador
                    Return Imagens.IconController.Instance.GetIconByModuleId(20056, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.ConfParametro
                    Return Imagens.IconController.Instance.GetIconByModuleId(20603, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Equipamento
                    Return Imagens.IconController.Instance.GetIconByModuleId(20004, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Colheita
                    Return Imagens.IconController.Instance.GetIconByModuleId(30219, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Especificacao
                    Return Imagens.IconController.Instance.GetIconByModuleId(20617, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.GrupoParametros
                    Return Imagens.IconController.Instance.GetIconByModuleId(30191, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.TipoColheita
                    Return Imagens.IconController.Instance.GetIconByModuleId(30232, Imagens.IconController.enumIconSize.Small16)
                Case TipoColuna.Pais
                    Return Imagens.UtilidadesImagem.GetDevExpressIcone("business_world", CType(5, DevExpress.Utils.Design.ImageType), 1)
                Case TipoColuna.Data
                    Return Imagens.UtilidadesImagem.GetDevExpressIcone("actions_calendar", CType(5, DevExpress.Utils.Design.ImageType), 1)
                Case TipoColuna.Telefone
                    Return Imagens.UtilidadesImagem.GetDevExpressIcone("bo_phone", CType(5, DevExpress.Utils.Design.ImageType), 1)
                Case TipoColuna.Morada
                    Return Imagens.UtilidadesImagem.GetDevExpressIcone("bo_address", CType(5, DevExpress.Utils.Design.ImageType), 1)
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Sets up a MySearchlookUpEdit for single selection. It binds the data, adds popup columns
        ''' (a default value and display column when none are given) and applies the view baseline.
        ''' It also sets popup sizing, a tooltip showing the current text, and the Enter-to-select
        ''' handler. With popupWidth 0, BeforePopup sizes the popup on every open; any other value
        ''' fixes the width. InitializeMultipleSelect builds on this method.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub Initialize(searchLookUpEdit As MySearchlookUpEdit, dataSource As System.Collections.IList, valueMember As String, displayMember As String, columns As List(Of Column), Optional showColumnHeaders As Boolean = False, Optional showAutoFilterRow As Boolean = True, Optional popupWidth As Integer = 0)

            ' Turned off before any column is added, so binding the data source below does not
            ' generate columns.
            searchLookUpEdit.Properties.View.OptionsBehavior.AutoPopulateColumns = False

            With searchLookUpEdit
                'Fonte de dados
                .Properties.DataSource = dataSource
                .Properties.ValueMember = valueMember
                .Properties.DisplayMember = displayMember

                ' Default pair: a value column 50 wide and a display column 300 wide, both
                ' filtering on display text. Unlike the repository variant, the caller's list is
                ' not changed.
                If columns Is Nothing OrElse columns.Count = 0 Then

                    .AddColumn(New Column With {.FieldName = valueMember, .Caption = valueMember, .Width = 50})
                    .AddColumn(New Column With {.FieldName = displayMember, .Caption = displayMember, .Width = 300})
                    .Properties.View.OptionsView.ShowColumnHeaders = showColumnHeaders
                    .Properties.View.Columns(valueMember).FilterMode = ColumnFilterMode.DisplayText
                    .Properties.View.Columns(displayMember).FilterMode = ColumnFilterMode.DisplayText
                    .Properties.View.OptionsView.ShowFooter = False
                Else
                    columns.ForEach(Sub(c) .AddColumn(c))
                End If

                .Properties.PopupFilterMode = PopupFilterMode.Default

                'Remove Find Button
                .Properties.View.OptionsFind.ShowFindButton = False
                'Remove Clear Button
                .Properties.View.OptionsFind.ShowClearButton = False

                'Alargar o popup das pesquisas
                .Properties.PopupFormSize = New Size(searchLookUpEdit.Width, 275)

                'Remove Find Button
                .Properties.View.OptionsFind.ShowFindButton = False
                'Remove Clear Button
                .Properties.View.OptionsFind.ShowClearButton = False

                .Properties.NullText = String.Empty
                .Properties.AllowNullInput = DefaultBoolean.True

                .Properties.View.OptionsBehavior.AutoPopulateColumns = False

                ' Runs after the columns exist. It turns MultiSelect on, which is set back to
                ' single selection two lines below.
                searchLookUpEdit.Properties.View.SetBaseConfiguration()

                .Properties.View.OptionsView.ShowAutoFilterRow = showAutoFilterRow

                .Properties.View.OptionsSelection.MultiSelect = False

                ' BestFit sizes columns to their content without resizing the popup, unlike the
                ' BestFitResizePopup used for repository items.
                .Properties.BestFitMode = BestFitMode.BestFit


                ' With width 0, SearchLookUpEdit_BeforePopup sizes the popup on each open. A fixed
                ' width replaces the size set earlier in this method, with height 0.
                If popupWidth = 0 Then
                    AddHandler searchLookUpEdit.BeforePopup, AddressOf SearchLookUpEdit_BeforePopup
                Else
                    .Properties.PopupFormSize = New Size(popupWidth, 0)
                End If

                ' assign the ToolTipController instance to the LookUpEdit

                searchLookUpEdit.ToolTipController = New ToolTipController()

                ' add an event handler that will supply the tooltip text

                AddHandler searchLookUpEdit.ToolTipController.GetActiveObjectInfo, Sub(ss As Object, ee As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs)
                                                                                       ' When no other handler has filled Info, the tooltip
                                                                                       ' shows the editor's current Text.
                                                                                       If ee.Info Is Nothing Then

                                                                                           Dim currObj As MySearchlookUpEdit = TryCast(ee.SelectedControl, MySearchlookUpEdit)

                                                                                           ee.Info = New DevExpress.Utils.ToolTipControlInfo(currObj, currObj.[Text])
                                                                                       End If
                                                                                   End Sub

                AddHandler searchLookUpEdit.Popup, AddressOf SearchLookUpEdit_Popup

            End With
        End Sub

        ''' <summary>
        ''' Runs each time a popup opens: it finds the find-panel text box named teFind and adds a
        ''' KeyDown handler to it. On Enter, a single visible row is picked at once. Otherwise the
        ''' view is filtered to rows whose value member equals the typed text; a single match is
        ''' picked, and with zero or several matches the earlier filter is put back.
        ''' </summary>
        Private Sub SearchLookUpEdit_Popup(s As Object, e As EventArgs)
            Dim textInputfield As DevExpress.XtraEditors.TextEdit = FindTextInputField(TryCast(CType(s, IPopupControl).PopupWindow, DevExpress.XtraEditors.Popup.PopupSearchLookUpEditForm))

            If textInputfield IsNot Nothing Then
                AddHandler textInputfield.KeyDown, Sub(ss As Object, ee As KeyEventArgs)
                                                       If ee.KeyCode = Keys.Enter Then
                                                           ' Errors during this lookup are caught and dropped,
                                                           ' so the key press never raises an exception out of
                                                           ' the popup.
                                                           Try

                                                               Dim popupForm As DevExpress.XtraEditors.Popup.PopupSearchLookUpEditForm = TryCast(DirectCast(ss, DevExpress.XtraEditors.TextEdit).FindForm(), DevExpress.XtraEditors.Popup.PopupSearchLookUpEditForm)
                                                               Dim grid As GridControl = FindGridControl(popupForm)
                                                               If grid Is Nothing Then Exit Sub

                                                               Dim currentView As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(grid.MainView, DevExpress.XtraGrid.Views.Grid.GridView)

                                                               ' First pass: if the find text has already narrowed
                                                               ' the list to one row, that row is focused and the
                                                               ' popup closes to accept it.
                                                               If currentView.DataRowCount = 1 Then
                                                                   currentView.FocusedRowHandle = 0
                                                                   currentView.Focus()
                                                                   popupForm.OwnerEdit.ClosePopup()
                                                               End If

                                                               Dim valueMemberKey As String = popupForm.OwnerEdit.Properties.ValueMember
                                                               Dim activeFilterString As String = currentView.ActiveFilterString
                                                               ' Single quotes are doubled so the text stays inside
                                                               ' the quoted criteria literal. Example: typing
                                                               ' O'Neil gives 'O''Neil'.
                                                               Dim findText As String = If(currentView.FindFilterText, String.Empty).Replace("'", "''")

                                                               ' Exact match on the value member. Example: typing
                                                               ' 42 with ValueMember Id filters to [Id] = '42', so
                                                               ' a key typed in full selects its row even when the
                                                               ' find text also matched other rows.
                                                               currentView.ActiveFilterString = $"[{valueMemberKey}] = '{findText}'"

                                                               If currentView.DataRowCount = 1 Then
                                                                   currentView.FocusedRowHandle = 0
                                                                   currentView.Focus()
                                                                   popupForm.OwnerEdit.ClosePopup()
                                                               Else
                                                                   ' With zero or several exact matches, the filter
                                                                   ' that was active before Enter is restored.
                                                                   currentView.ActiveFilterString = activeFilterString
                                                               End If
                                                           Catch ex As Exception
                                                           End Try
                                                       End If
                                                   End Sub
            End If
        End Sub

        ''' <summary>
        ''' Finds the find box by its control name teFind anywhere in the popup. Returns Nothing
        ''' when the popup is not a search look-up form or the box is missing, and the caller then
        ''' attaches nothing.
        ''' </summary>
        Private Function FindTextInputField(popupForm As DevExpress.XtraEditors.Popup.PopupSearchLookUpEditForm) As DevExpress.XtraEditors.TextEdit
            If popupForm Is Nothing Then Return Nothing

            Dim controls() As Control = popupForm.Controls.Find("teFind", True)
            If controls.Length = 0 Then Return Nothing

            Return DirectCast(controls(0), DevExpress.XtraEditors.TextEdit)
        End Function

        ''' <summary>
        ''' Overload with popupWidth 0, so the popup is sized by SearchLookUpEdit_BeforePopup.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub InitializeMultipleSelect(ByRef searchLookUpEdit As MySearchlookUpEdit, ByVal dataSource As System.Collections.IList, valueMember As String, displayMember As String, columns As List(Of Column), checkBoxSelectorFieldName As String)
            InitializeMultipleSelect(searchLookUpEdit, dataSource, valueMember, displayMember, columns, checkBoxSelectorFieldName, 0)
        End Sub
        ''' <summary>
        ''' Builds on Initialize, then switches the popup view to check-box row selection tied to a
        ''' boolean property on each item. The selection lives in the data items. The edit value is
        ''' reset to Nothing when the popup closes, and the chosen items are shown through NullText
        ''' by RefreshDisplayValue. Read the selection with EditValueList and set it with
        ''' SetEditValueList.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub InitializeMultipleSelect(ByRef searchLookUpEdit As MySearchlookUpEdit, ByVal dataSource As System.Collections.IList, valueMember As String, displayMember As String, columns As List(Of Column), checkBoxSelectorFieldName As String, popupWidth As Integer)
            searchLookUpEdit.Initialize(dataSource, valueMember, displayMember, columns, showColumnHeaders:=False, showAutoFilterRow:=True, popupWidth:=popupWidth)

            ' Without a selector field name, the view keeps its existing CheckBoxSelectorField.
            If Not String.IsNullOrEmpty(checkBoxSelectorFieldName) Then
                searchLookUpEdit.Properties.View.OptionsSelection.CheckBoxSelectorField = checkBoxSelectorFieldName
            End If

            ' Set after Initialize, because Initialize forces single selection.
            searchLookUpEdit.Properties.View.OptionsSelection.MultiSelect = True
            searchLookUpEdit.Properties.View.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect

            ' Definir para não aparecer o resumo no rodapé.
            searchLookUpEdit.Properties.View.OptionsView.GroupFooterShowMode = DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.Hidden
            ' The footer is turned off after the baseline turned it on.
            searchLookUpEdit.Properties.View.OptionsView.ShowFooter = False

            ' A click anywhere else in a row also toggles it; see SearchLookupEdit_RowClick.
            AddHandler searchLookUpEdit.Properties.View.RowClick, AddressOf SearchLookupEdit_RowClick

            AddHandler searchLookUpEdit.Popup, AddressOf SearchLookUpEditMultipleSelection_Popup
            ' Closing clears EditValue, so the shown text always comes from NullText.
            AddHandler searchLookUpEdit.Closed, AddressOf SearchLookupEdit_Closed

            ' Shows any selection already marked in the data source before the first popup opens.
            RefreshDisplayValue(searchLookUpEdit)
        End Sub

        ''' <summary>
        ''' Returns the ValueMember of every data-source item whose selector property reads true,
        ''' converted to T with CType. The result is empty when the editor or data source is
        ''' Nothing, when the source is empty, or when the first item lacks either property. The
        ''' data source must cast to IEnumerable(Of Object), as a list of a class type does; a
        ''' List(Of Integer) does not, and the cast throws.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function EditValueList(Of T)(ByRef searchLookUpEdit As MySearchlookUpEdit) As System.Collections.Generic.IList(Of T)
            Dim result = New List(Of T)

            If searchLookUpEdit Is Nothing OrElse searchLookUpEdit.Properties.DataSource Is Nothing Then Return result

            Dim selectedItems = CType(searchLookUpEdit.Properties.DataSource, System.Collections.Generic.IEnumerable(Of Object))
            If selectedItems.Count <= 0 Then Return result

            Dim firstElement = selectedItems.FirstOrDefault()
            ' Only the first item's type is checked, so every item must carry the same two
            ' properties.
            If firstElement.GetType().GetProperty(searchLookUpEdit.Properties.View.OptionsSelection.CheckBoxSelectorField) Is Nothing OrElse firstElement.GetType().GetProperty(searchLookUpEdit.Properties.ValueMember) Is Nothing Then Return result

            Dim edit As MySearchlookUpEdit = searchLookUpEdit
            ' ACBool turns each selector value into a Boolean. Example: items {Id=1, Sel=True},
            ' {Id=2, Sel=False}, {Id=3, Sel=True} give [1, 3].
            result = selectedItems.Where(Function(r) r.GetType().GetProperty(edit.Properties.View.OptionsSelection.CheckBoxSelectorField).GetValue(r).ACBool()).
                Select(Function(rr) CType(rr.GetType().GetProperty(edit.Properties.ValueMember).GetValue(rr), T)).ToList()

            Return result
        End Function

        ''' <summary>
        ''' Marks as selected every item whose ValueMember value is in editValues, assigns the data
        ''' source back and refreshes the shown text. Items already selected but not listed stay
        ''' selected, because nothing is unchecked here. A Nothing or empty editValues clears every
        ''' selection instead. The match uses IList.Contains, so values must have the same boxed
        ''' type as the items: Integer 5 does not match Long 5.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetEditValueList(ByRef searchLookUpEdit As MySearchlookUpEdit, editValues As System.Collections.IList)

            Try
                If editValues IsNot Nothing AndAlso editValues.Count > 0 AndAlso searchLookUpEdit IsNot Nothing AndAlso Not searchLookUpEdit Is Nothing AndAlso searchLookUpEdit.Properties.DataSource IsNot Nothing Then
                    Dim selectedItems = CType(searchLookUpEdit.Properties.DataSource, System.Collections.Generic.IEnumerable(Of Object))

                    If selectedItems.Count() > 0 Then
                        Dim firstElement = selectedItems.FirstOrDefault()
                        If firstElement.GetType().GetProperty(searchLookUpEdit.Properties.View.OptionsSelection.CheckBoxSelectorField) IsNot Nothing AndAlso firstElement.GetType().GetProperty(searchLookUpEdit.Properties.ValueMember) IsNot Nothing Then
                            Dim edit As MySearchlookUpEdit = searchLookUpEdit
                            For Each itemSelected In selectedItems.Where(Function(r) editValues.Contains(r.GetType().GetProperty(edit.Properties.ValueMember).GetValue(r)))
                                itemSelected.GetType().GetProperty(searchLookUpEdit.Properties.View.OptionsSelection.CheckBoxSelectorField).SetValue(itemSelected, True)
                            Next

                            searchLookUpEdit.Properties.DataSource = selectedItems
                        End If
                    End If

                    RefreshDisplayValue(searchLookUpEdit)
                Else
                    ClearSelection(searchLookUpEdit)
                End If
            Catch ex As Exception
                ' Failures are logged through BError instead of being raised to the caller.
                BError.LogSystemError(ex)

            End Try
        End Sub

        ''' <summary>
        ''' Clearing EditValue when the popup closes keeps the editor from showing one picked row,
        ''' so the joined selection in NullText is what appears.
        ''' </summary>
        Private Sub SearchLookupEdit_Closed(sender As Object, e As ClosedEventArgs)
            Try
                TryCast(sender, MySearchlookUpEdit).EditValue = Nothing
                RefreshDisplayValue(TryCast(sender, MySearchlookUpEdit))
            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' A click on a row toggles its selection when the focused column is not the check-box
        ''' column, so users need not hit the box. Clicks in the box column are left to the grid's
        ''' own check-box handling.
        ''' </summary>
        Private Sub SearchLookupEdit_RowClick(sender As Object, e As RowClickEventArgs)
            Dim activeView As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            If activeView.FocusedColumn.FieldName <> activeView.OptionsSelection.CheckBoxSelectorField Then
                If activeView.IsRowSelected(e.RowHandle) Then
                    activeView.UnselectRow(e.RowHandle)
                Else
                    activeView.SelectRow(e.RowHandle)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Wires the popup's Clear button, found through the layout item lciClear, to
        ''' ClearSelection. Clearing therefore unchecks the items rather than only the edit value.
        ''' The wiring is done each time the popup opens.
        ''' </summary>
        Private Sub SearchLookUpEditMultipleSelection_Popup(sender As Object, e As EventArgs)

            Dim popup As DevExpress.XtraGrid.Editors.SearchEditLookUpPopup = TryCast(sender, IPopupControl).PopupWindow.Controls.OfType(Of DevExpress.XtraGrid.Editors.SearchEditLookUpPopup).FirstOrDefault

            If popup Is Nothing Then Exit Sub

            Dim lc As LayoutControl = popup.Controls.OfType(Of LayoutControl).FirstOrDefault()
            If lc Is Nothing Then Exit Sub

            Dim clearButton As SimpleButton = TryCast(DirectCast(lc.Items.FindByName("lciClear"), LayoutControlItem).Control, SimpleButton)
            If clearButton Is Nothing Then Exit Sub

            Dim edit As MySearchlookUpEdit = TryCast(sender, MySearchlookUpEdit)
            AddHandler clearButton.Click, Sub(ss As Object, ee As EventArgs)
                                              ClearSelection(edit)
                                          End Sub
        End Sub

        ''' <summary>
        ''' Builds the shown text from items whose selector property is true, joining their
        ''' DisplayMember values with a comma and a space, and stores it as NullText. Because
        ''' EditValue is kept Nothing, this text is what the editor shows. Example: selected Lisboa
        ''' and Porto show "Lisboa, Porto"; with no selection the text is empty.
        ''' </summary>
        Private Sub RefreshDisplayValue(searchLookUpEdit As MySearchlookUpEdit)
            Dim result As String = String.Empty

            If searchLookUpEdit IsNot Nothing AndAlso searchLookUpEdit.Properties.DataSource IsNot Nothing Then

                Dim selectedItems = CType(searchLookUpEdit.Properties.DataSource, System.Collections.Generic.IEnumerable(Of Object))
                If selectedItems.Count > 0 Then

                    Dim firstElement = selectedItems.FirstOrDefault()
                    ' Checks DisplayMember here, where the other helpers check ValueMember,
                    ' because only display values are read.
                    If firstElement.GetType().GetProperty(searchLookUpEdit.Properties.View.OptionsSelection.CheckBoxSelectorField) IsNot Nothing AndAlso firstElement.GetType().GetProperty(searchLookUpEdit.Properties.DisplayMember) IsNot Nothing Then

                        result = String.Join(", ",
                                             selectedItems.Where(Function(r) r.GetType().GetProperty(searchLookUpEdit.Properties.View.OptionsSelection.CheckBoxSelectorField).GetValue(r).ACBool()) _
                                             .Select(Function(rr) rr.GetType().GetProperty(searchLookUpEdit.Properties.DisplayMember).GetValue(rr).ACStr()) _
                                             .ToList()
                                            )
                    End If
                End If
            End If

            searchLookUpEdit.Properties.NullText = result
        End Sub

        ''' <summary>
        ''' Sets the selector property to False on every selected item, assigns the data source back
        ''' and refreshes the text to empty. Called by SetEditValueList for an empty value list and
        ''' by the popup's Clear button. Selector values are converted with CBool, so a value CBool
        ''' cannot convert ends in the logged catch.
        ''' </summary>
        Private Sub ClearSelection(searchLookUpEdit As MySearchlookUpEdit)

            Try
                If searchLookUpEdit IsNot Nothing Then

                    Dim selectedItems = CType(searchLookUpEdit.Properties.DataSource, System.Collections.Generic.IEnumerable(Of Object))
                    If selectedItems IsNot Nothing AndAlso selectedItems.Count() > 0 Then
                        Dim firstElement = selectedItems.FirstOrDefault()
                        If Not firstElement.GetType().GetProperty(searchLookUpEdit.Properties.View.OptionsSelection.CheckBoxSelectorField) Is Nothing AndAlso Not firstElement.GetType().GetProperty(searchLookUpEdit.Properties.ValueMember) Is Nothing Then
                            For Each itemSelected In selectedItems.Where(Function(r) CBool(r.GetType().GetProperty(searchLookUpEdit.Properties.View.OptionsSelection.CheckBoxSelectorField).GetValue(r)))
                                itemSelected.GetType().GetProperty(searchLookUpEdit.Properties.View.OptionsSelection.CheckBoxSelectorField).SetValue(itemSelected, False)
                            Next

                            searchLookUpEdit.Properties.DataSource = selectedItems
                        End If
                    End If

                    RefreshDisplayValue(searchLookUpEdit)
                End If
            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Finds the popup's layout control by the name lc and returns its first direct child that
        ''' is a GridControl, or Nothing when there is none.
        ''' </summary>
        Private Function FindGridControl(parentForm As System.Windows.Forms.Form) As GridControl
            Dim controls() As Control = parentForm.Controls.Find("lc", True)
            If controls.Length = 0 Then Return Nothing

            Dim layout As LayoutControl = TryCast(controls(0), LayoutControl)

            For Each ctrl As Control In layout.Controls
                If TypeOf ctrl Is GridControl Then Return CType(ctrl, GridControl)
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Marks the editor as required. The Object value goes through String.IsNullOrEmpty, so
        ''' Nothing and empty text count as missing, while a value of 0 becomes "0" and counts as
        ''' filled.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetMandatoryValidation(edit As BaseEdit)
            edit.SetCustomMandatoryValidation(Function(a) String.IsNullOrEmpty(a))
        End Sub

        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetCustomMandatoryValidation(edit As BaseEdit, f As Func(Of Object, Boolean))
            edit.SetCustomValidation(DictionaryController.Instance.GetDictionaryValue("Obrigatório"), ErrorType.Default, f)
        End Sub

        ''' <summary>
        ''' Same as the five-argument overload with apresentaSempreIcone False, so disabled or
        ''' read-only editors show no icon.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetCustomValidation(edit As BaseEdit, toolTip As String, errorType As ErrorType, f As Func(Of Object, Boolean))
            edit.SetCustomValidation(toolTip, errorType, f, False)
        End Sub

        ''' <summary>
        ''' Creates a new DXErrorProvider that the two handler closures keep alive. It checks f once
        ''' now and again on every PropertiesChanged and EditValueChanging; f returning True means
        ''' invalid. Calling this twice on one editor adds a second provider with its own handlers,
        ''' and each shows its icon independently.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetCustomValidation(edit As BaseEdit, toolTip As String, errorType As ErrorType, f As Func(Of Object, Boolean), apresentaSempreIcone As Boolean)
            Dim er As New DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider


            ' AndAlso binds tighter than OrElse, so this reads (Enabled and not ReadOnly) OrElse
            ' apresentaSempreIcone. Example: a disabled, empty required editor shows the icon only
            ' when apresentaSempreIcone is True.
            If f.Invoke(edit.EditValue) AndAlso (edit.Enabled AndAlso Not edit.ReadOnly OrElse apresentaSempreIcone) Then
                er.SetError(edit, toolTip, errorType)
            End If

            AddHandler edit.PropertiesChanged, Sub(s As Object, e As EventArgs)
                                                   ' Uses the stored EditValue, because a property
                                                   ' change such as ReadOnly carries no new value. The
                                                   ' icon appears or clears at once to match the
                                                   ' editor's new state.
                                                   If (s.Enabled AndAlso Not s.ReadOnly OrElse apresentaSempreIcone) AndAlso f.Invoke(edit.EditValue) Then
                                                       er.SetError(edit, toolTip, errorType)
                                                   Else
                                                       er.SetError(edit, String.Empty, DevExpress.XtraEditors.DXErrorProvider.ErrorType.None)
                                                   End If
                                               End Sub

            AddHandler edit.EditValueChanging, Sub(s As Object, e As ChangingEventArgs)
                                                   ' Checks the incoming NewValue, so the icon updates
                                                   ' before the value is committed; the change itself
                                                   ' is never cancelled.
                                                   If (s.Enabled AndAlso Not s.ReadOnly OrElse apresentaSempreIcone) AndAlso f.Invoke(e.NewValue) Then
                                                       er.SetError(s, toolTip, errorType)
                                                   Else
                                                       er.SetError(s, String.Empty, DevExpress.XtraEditors.DXErrorProvider.ErrorType.None)
                                                   End If


                                               End Sub
        End Sub
        ''' <summary>
        ''' BError overload using the default error type.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetCustomValidation(edit As BaseEdit, f As Func(Of Object, BError))
            edit.SetCustomValidation(ErrorType.Default, f)
        End Sub

        ''' <summary>
        ''' Like the predicate overload, but f returns a BError, and its messages of the matching
        ''' kind become the tooltip. Disabled or read-only editors never show the icon, with no
        ''' override. f must not return Nothing, because HasErrors is called on its result.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetCustomValidation(edit As BaseEdit, errorType As ErrorType, f As Func(Of Object, BError))
            Dim er As New DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider
            Dim bErrorType As BError.enumErrorType = BError.enumErrorType.Validate
            ' Only Warning maps to the Warning error kind. Example: ErrorType.Critical still
            ' checks Validate errors, but shows them with the critical icon.
            If errorType = DevExpress.XtraEditors.DXErrorProvider.ErrorType.Warning Then bErrorType = BError.enumErrorType.Warning

            Dim b As BError = f.Invoke(edit.EditValue)

            If edit.Enabled AndAlso b.HasErrors(bErrorType) AndAlso Not edit.ReadOnly Then
                er.SetError(edit, b.GetErrorsAsString(bErrorType), errorType)
            End If

            AddHandler edit.PropertiesChanged, Sub(s As Object, e As EventArgs)
                                                   Dim b2 As BError = f.Invoke(edit.EditValue)
                                                   If s.Enabled AndAlso Not s.ReadOnly AndAlso b2.HasErrors(bErrorType) Then
                                                       er.SetError(edit, b2.GetErrorsAsString(bErrorType), errorType)
                                                   Else
                                                       er.SetError(edit, String.Empty, DevExpress.XtraEditors.DXErrorProvider.ErrorType.None)
                                                   End If
                                               End Sub

            AddHandler edit.EditValueChanging, Sub(s As Object, e As ChangingEventArgs)
                                                   Dim b2 As BError = f.Invoke(e.NewValue)
                                                   If s.Enabled AndAlso Not s.ReadOnly AndAlso b2.HasErrors(bErrorType) Then
                                                       er.SetError(s, b2.GetErrorsAsString(bErrorType), errorType)
                                                   Else
                                                       er.SetError(s, String.Empty, DevExpress.XtraEditors.DXErrorProvider.ErrorType.None)
                                                   End If


                                               End Sub
        End Sub

        ''' <summary>
        ''' Shows a fixed icon and tooltip once, with no handlers, so nothing here updates or
        ''' removes it later.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub SetCustomFavicon(edit As BaseEdit, toolTip As String, errorType As ErrorType)
            Dim er As New DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider

            er.SetError(edit, toolTip, errorType)
        End Sub

        ''' <summary>
        ''' Clears only the editor's own ErrorText. Providers attached by the validation methods
        ''' keep their handlers and may show their icon again on the next change.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub RemoveValidationIndicator(edit As BaseEdit)
            edit.ErrorText = String.Empty

        End Sub

    End Module
End Namespace
