' Extends the DevExpress grid control so that each GridView it registers at runtime gets four
' extra behaviours: a rebuilt context menu, values for unbound "AmbSql" columns served from an
' in-memory dictionary, a custom footer summary that counts group rows, and a total-summary
' refresh after grouping. Menu items are built by CreateMenuItem and tagged with a MenuColumnInfo
' that carries an operation, an optional layout and the field name; every item is routed to
' OnIssueMenuItemClick. The "Grupos" summary relies on MyMenuItem tagging the column's summary and
' on CustomSummaryCalculate reading that tag.
Option Strict On

Imports System.Drawing.Printing
Imports Lanletia.QuavaTia.Controls
Imports Lanletia.QuavaTia.Dictionary.Libraries
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.QuavaTia.OfficeTools.ExcelWrapperComponent.[Class]
Imports Lanletia.QuavaTia.OfficeTools.ExcelWrapperComponent.[Interface]
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries.ConfigurationController
Imports Lanletia.Shared.Libraries.LayoutManager
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.LookAndFeel
Imports DevExpress.Office.Model
Imports DevExpress.Utils
Imports DevExpress.Utils.Design
Imports DevExpress.Utils.Extensions
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports RalraVan.CommonComponents.Extensions
Imports Newtonsoft.Json
Imports DevExpress.Spreadsheet

Partial Public Class MyDXGrid
    Inherits DevExpress.XtraGrid.GridControl
    Implements IAControl

    ''' <summary>
    ''' Registers the custom criteria function and makes sure the shared configuration list is set
    ''' before SetBaseConfiguration runs. The list is only filled when it is Nothing, so the first
    ''' instance sets it and later instances keep whatever is already there.
    ''' </summary>
    Public Sub New()
        CriteriaOperator.RegisterCustomFunction(New DxSample.Filtering.RemoveDiacriticsFunction())
        If Extensions.Extensions.ConfigurationList Is Nothing Then
            Extensions.Extensions.ConfigurationList = Lanletia.Shared.Libraries.ConfigurationController.Configuration
        End If
        SetBaseConfiguration()
    End Sub

    Public FK_FieldName As String = String.Empty

#Region "Variaveis"

    ''' <summary>
    ''' Guards Dispose so the view and data-source cleanup runs only on the first call.
    ''' </summary>
    Protected _disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' When True, the column menu gains the expand and collapse items, and "Exportar grelha" no
    ''' longer starts a new menu group (its BeginGroup is Not OpcoesExpandirColapsar).
    ''' </summary>
    Public OpcoesExpandirColapsar As Boolean = False

    Private opcoesImpressao As PrintingSystemXml
    ''' <summary>
    ''' On the first call, if any view exists, the state controller reference and DataSource are
    ''' cleared before the first view is disposed. Only Views(0) is disposed here. MyBase.Dispose is
    ''' called on every call, including repeated ones.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            If Me.Views.Any Then
                controladorEstadoGrelha = Nothing
                DataSource = Nothing
                Me.Views(0).Dispose()
            End If
            Me._disposedValue = True
        End If

        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Cache of "AmbSql" cell values keyed by (ListSourceRowIndex, FieldName). For example, the
    ''' text for data row 3 of column "AmbSqlTotal" lives under (3, "AmbSqlTotal"). Because the key
    ''' is the data-source index, a value stays with its record when rows are sorted or grouped.
    ''' </summary>
    Private Property ValoresColunasSQL As Dictionary(Of (rowIndex As Integer, fieldname As String), String) = New Dictionary(Of (rowIndex As Integer, fieldname As String), String)

    ''' <summary>
    ''' Handlers are attached only at runtime and only to GridView instances, so other view types
    ''' and the designer get none of this behaviour. Every view registered this way gets its own set
    ''' of handlers.
    ''' </summary>
    Protected Overrides Sub RegisterView(gv As BaseView)
        MyBase.RegisterView(gv)
        If Not DesignMode Then
            If TypeOf (gv) Is GridView Then
                AddHandler (CType(gv, GridView)).PopupMenuShowing, AddressOf GridView_PopupMenuShowing
                AddHandler (CType(gv, ColumnView)).CustomUnboundColumnData, AddressOf GridView_CustomUnboundColumnData
                AddHandler (CType(gv, GridView)).CustomSummaryCalculate, AddressOf CustomSummaryCalculate
                AddHandler (CType(gv, ColumnView)).EndGrouping, AddressOf EndGrouping
            End If
        End If
    End Sub

    ''' <summary>
    ''' Answers only get requests for columns whose field name starts with "AmbSql", so set requests
    ''' are ignored. A row or column with no cached entry shows an empty string rather than Nothing.
    ''' </summary>
    Private Sub GridView_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs)
        If e.IsGetData AndAlso e.Column.FieldName.StartsWith("AmbSql") AndAlso ValoresColunasSQL IsNot Nothing Then
            Dim valor As String = Nothing
            e.Value = If(ValoresColunasSQL.TryGetValue((e.ListSourceRowIndex, e.Column.FieldName), valor), valor, String.Empty)
        End If
    End Sub

#Region "Unbounded Columns SQL"
    ''' <summary>
    ''' Collects the "AmbSql" columns whose Tag JSON asks for automatic reload and passes them to
    ''' RecarregarColunasSQL in a single call. Nothing is called when the view is Nothing or no
    ''' column qualifies.
    ''' </summary>
    Public Sub RecarregarColunasSQLAutomaticas(view As GridView)
        Dim ListaAAtualizar As New List(Of String)
        If view IsNot Nothing Then
            If view.Columns.Any(Function(c) c.FieldName.StartsWith("AmbSql")) Then

                For Each column As GridColumn In view.Columns
                    'verificar se é uma unboundColumn com sql (começa pela palavra AmbSql)
                    If column.FieldName.StartsWith("AmbSql") Then
                        ' The column Tag holds the serialized TagColunaSQL settings. A result of
                        ' Nothing is skipped, so such a column is never added to the reload list.
                        Dim RegistoGravado As TagColunaSQL = JsonConvert.DeserializeObject(Of TagColunaSQL)(BUtils.ACStr(column.Tag))
                        If RegistoGravado IsNot Nothing Then
                            If RegistoGravado.RecarregarDadosAutomatico Then
                                ListaAAtualizar.Add(column.FieldName)
                            End If
                        End If
                    End If
                Next
            End If
        End If
        If ListaAAtualizar.Any Then
            RecarregarColunasSQL(view, ListaAAtualizar)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Recomputes the total summary after grouping, so the "Grupos" count reflects the new set of
    ''' groups.
    ''' </summary>
    Private Sub EndGrouping(sender As Object, e As EventArgs)
        TryCast(sender, GridView).UpdateTotalSummary()
    End Sub
    ''' <summary>
    ''' Handles only summary items tagged "Grupos"; other custom summaries pass through untouched.
    ''' Start resets the counter, Calculate sets it from the view's group rows, and Finalize
    ''' publishes it. With three groups, Finalize reports 3.
    ''' </summary>
    Private Sub CustomSummaryCalculate(ByVal sender As Object, ByVal e As CustomSummaryEventArgs)
        Dim customItem As GridColumnSummaryItem = TryCast(e.Item, GridColumnSummaryItem)
        Dim view As GridView = TryCast(sender, GridView)

        ' Shared Object.Equals is used, so a summary item whose Tag is Nothing simply fails the
        ' comparison.
        If Equals("Grupos", customItem.Tag) Then 'É meu!!!
            If e.SummaryProcess = CustomSummaryProcess.Start Then
                Me.totalDeGrupos = 0
            End If

            ' This is an assignment, not an accumulation, so the count stays the same however many
            ' times Calculate fires during one pass.
            If e.SummaryProcess = CustomSummaryProcess.Calculate Then
                Me.totalDeGrupos = GetGroupRowCount(view)
            End If

            If e.SummaryProcess = CustomSummaryProcess.Finalize Then
                e.TotalValue = Me.totalDeGrupos
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holds the running group count between the Start and Finalize steps. It is one field per
    ''' control, shared by every view registered on it.
    ''' </summary>
    Private totalDeGrupos As Integer = 0
    ''' <summary>
    ''' Group rows use negative handles counting down from -1. The loop walks down until it reaches
    ''' the first invalid handle k and returns -(k+1). Example: if -1, -2 and -3 are valid and -4 is
    ''' not, the result is -(-4+1) = 3. If -1 is already invalid, the result is 0.
    ''' </summary>
    Private Function GetGroupRowCount(ByVal view As GridView) As Integer
        For k As Integer = -1 To Integer.MinValue Step -1
            If Not view.IsValidRowHandle(k) Then
                Return -(k + 1)
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Nullable; the "If _MenuLayoutManager" test treats Nothing like False, so the layout section
    ''' appears only when this is explicitly True.
    ''' </summary>
    Private _MenuLayoutManager As Boolean? = Nothing

    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView

    ''' <summary>
    ''' Click handler for "Contagem de Grupos". It tags the column's summary "Grupos" before
    ''' switching it to a Custom summary with an empty format, so the item is already recognised
    ''' when CustomSummaryCalculate computes it.
    ''' </summary>
    Private Sub MyMenuItem(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim column As GridColumn = TryCast(TryCast(sender, DevExpress.Utils.Menu.DXMenuItem).Tag, GridColumn)
        column.SummaryItem.Tag = "Grupos"
        column.SummaryItem.SetSummary(SummaryItemType.Custom, String.Empty)
    End Sub


    ''' <summary>
    ''' Builds the grid's context menus. The footer summary menu gets a group-count check item.
    ''' Column headers, and the filter panel when no menu exists yet, get the column, SQL-column,
    ''' width, export, print and layout items. Each item is created through CreateMenuItem and
    ''' carries the field name under the cursor.
    ''' </summary>
    Private Sub GridView_PopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs)
        Dim view As GridView = CType(sender, GridView)

        If e.MenuType = GridMenuType.Summary Then
            Try
                Dim menu As GridViewFooterMenu = TryCast(e.Menu, GridViewFooterMenu)
                Dim gridColumn As GridColumn = e.HitInfo.Column

                ' The item shows as checked only when the summary is already Custom and tagged
                ' "Grupos", matching what MyMenuItem sets.
                Dim isChecked As Boolean = gridColumn.SummaryItem.SummaryType = SummaryItemType.Custom AndAlso (Equals("Grupos", gridColumn.SummaryItem.Tag))
                Dim MainMenu As DXMenuItem = New DXMenuCheckItem(DictionaryController.Instance.GetDictionaryValue("Contagem de Grupos"), isChecked, Nothing, AddressOf MyMenuItem)

                MainMenu.Tag = e.HitInfo.Column
                ' Reuses the icon of the footer item tagged "MenuFooterCount", so the new entry
                ' looks like the built-in count item.
                MainMenu.ImageOptions.SvgImage = menu.Items.FirstOrDefault(Function(x) x.Tag.ToString.Equals("MenuFooterCount")).ImageOptions.SvgImage
                ' Every footer item is re-enabled, not only the new one.
                For Each childmenu As DXMenuItem In menu.Items
                    childmenu.Enabled = True
                Next

                If menu IsNot Nothing Then
                    ' The item goes before the last two entries. With 8 items it is inserted at
                    ' index 6.
                    menu.Items.Insert(menu.Items.Count - 2, MainMenu)
                End If

            Catch ex As Exception
                ' Any failure while building this item is logged, and the footer menu is shown
                ' without it.
                BError.LogSystemError("Ocorreu um erro ao inserir sumário de Contagem de Grupos")
            End Try
        End If

        If e.Menu IsNot Nothing Then
            If e.HitInfo.InColumnPanel Then
                GetCurrentLayouts.Where(Function(l) l.Id = Me.CurretLayoutId)?.ToList.ForEach(
                    Sub(f)
                        If f IsNot Nothing Then
                        End If
                    End Sub)

            End If
        End If

        ' Verifica se o menu já foi criado
        If e.Menu IsNot Nothing AndAlso e.HitInfo.InColumn OrElse e.Menu Is Nothing AndAlso e.HitInfo.InFilterPanel Then
            ' Reached for a column header that already has a menu, or for the filter panel when no
            ' menu exists yet. "And" binds tighter than "OrElse", so the condition reads as those
            ' two alternatives.
            Dim columnInfo As String
            Dim Layoutnulo As Layout = Nothing
            Dim currentMenu As GridViewMenu

            ' The filter panel supplies no menu, so one is created for the view before items are
            ' added.
            If e.Menu Is Nothing Then
                e.Menu = New GridViewMenu(view)
            End If

            currentMenu = e.Menu

            ' The field name under the cursor is stored in every item's MenuColumnInfo, so the
            ' chosen operation knows which column it applies to.
            columnInfo = BUtils.ACStr(e?.HitInfo?.Column?.FieldName)

            ' The add-column items need a connection string. Refresh, alter and delete appear only
            ' when the clicked column is an "AmbSql" column.
            If Not String.IsNullOrEmpty(StConnection) Then
                'Adicionar nova coluna Unbounded
                Dim miAddUnboundedColumn = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Adicionar coluna"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("Add"), MenuColumnInfo.enumOperation.AddUnboundedColumn, True, columnInfo)
                currentMenu.Items.Add(miAddUnboundedColumn)

                'Adicionar nova coluna Unbounded SQL
                Dim miAddUnboundedSQLColumn = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Adicionar coluna SQL"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("Add"), MenuColumnInfo.enumOperation.AdicionarColunaUnboundedSQL, True, columnInfo)
                currentMenu.Items.Add(miAddUnboundedSQLColumn)

                If columnInfo.StartsWith("AmbSql") Then
                    'Recarregar Dados colunas Unbounded
                    Dim miRefreshUnboundedSQLColumn = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Recarregar dados da coluna"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("Refresh"), MenuColumnInfo.enumOperation.RefrescarColunaSQL, False, columnInfo)
                    currentMenu.Items.Add(miRefreshUnboundedSQLColumn)

                    'Alterar colunas Unbounded SQL
                    Dim miAlterarUnboundedSQLColumn = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Alterar coluna SQL"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("Edit"), MenuColumnInfo.enumOperation.AlterarColunaSQL, False, columnInfo)
                    currentMenu.Items.Add(miAlterarUnboundedSQLColumn)

                    'Remover coluna Unbounded SQL
                    Dim miRemoveUnboundedSQLColumn = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Eliminar coluna SQL"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("Delete"), MenuColumnInfo.enumOperation.EliminarColunaSQL, False, columnInfo)
                    currentMenu.Items.Add(miRemoveUnboundedSQLColumn)
                End If
            End If

            ' The "Fixar coluna" submenu starts a new group and holds the options: none, left,
            ' right and dynamic left.
            Dim miFixedColumnMenu As New DevExpress.Utils.Menu.DXSubMenuItem(DictionaryController.Instance.GetDictionaryValue("Fixar coluna")) With {.BeginGroup = True}
            miFixedColumnMenu.ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("list", ImageType.Colored)
            currentMenu.Items.Add(miFixedColumnMenu)

            'Desafixar Coluna
            Dim miDesafixarColuna = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Nenhum"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("list", ImageType.Colored), MenuColumnInfo.enumOperation.DesafixarColuna, False, columnInfo)
            miFixedColumnMenu.Items.Add(miDesafixarColuna)

            'Fixar coluna à esquerda
            Dim miFixarColunaEsquerda = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("À esquerda"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("alignverticalleft"), MenuColumnInfo.enumOperation.FixarColunaEsquerda, False, columnInfo)
            miFixedColumnMenu.Items.Add(miFixarColunaEsquerda)

            'Fixar coluna à direita
            Dim miFixarColunaDireita = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("À direita"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("alignverticalright"), MenuColumnInfo.enumOperation.FixarColunaDireita, False, columnInfo)
            miFixedColumnMenu.Items.Add(miFixarColunaDireita)

            'Fixar coluna à esquerda dinâmico
            Dim miFixarColunaEsquerdaDinamico = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("À esquerda (dinâmicro)"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("alignverticalleft"), MenuColumnInfo.enumOperation.FixarColunaEsquerdaDinamico, False, columnInfo)
            miFixedColumnMenu.Items.Add(miFixarColunaEsquerdaDinamico)

            Dim miAtivarLarguraAutomatica As DXMenuItem
            ' The item's label, icon and operation follow the current ColumnAutoWidth state, so it
            ' always offers the opposite of what is active.
            If view.OptionsView.ColumnAutoWidth Then
                miAtivarLarguraAutomatica = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Desativar largura automática"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("gridcolumnfixedwidth", ImageType.Colored), MenuColumnInfo.enumOperation.DesativarLarguraAutomatica, False, columnInfo)
            Else
                miAtivarLarguraAutomatica = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Ativar largura automática"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("gridcolumnwidth", ImageType.Colored), MenuColumnInfo.enumOperation.AtivarLarguraAutomatica, False, columnInfo)
            End If

            currentMenu.Items.Add(miAtivarLarguraAutomatica)

            If OpcoesExpandirColapsar Then
                Dim miExpandirLinhasSelecionadas = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Expandir Linhas Selecionadas"), Layoutnulo, Nothing, MenuColumnInfo.enumOperation.ExpandirLinhasSelecionadas, True, columnInfo)
                currentMenu.Items.Add(miExpandirLinhasSelecionadas)

                Dim miColapsarLinhasSelecionadas = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Colapsar Linhas Selecionadas"), Layoutnulo, Nothing, MenuColumnInfo.enumOperation.ColapsarLinhasSelecionadas, False, columnInfo)
                currentMenu.Items.Add(miColapsarLinhasSelecionadas)
            End If

            ' The export items are shown only while this flag is True; it starts as True.
            If _MenuExportarParaExcel Then
                'Exportar Grelha
                Dim miExportarGrelha = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Exportar grelha"), Layoutnulo, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/export/exporttoxls_16x16.png"), MenuColumnInfo.enumOperation.ExportExcel, Not OpcoesExpandirColapsar, columnInfo)
                currentMenu.Items.Add(miExportarGrelha)

                'Exportar Grelha Expandida
                Dim miExportarAvancado = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Exportar grelha expandida"), Layoutnulo, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/export/exporttoxls_16x16.png"), MenuColumnInfo.enumOperation.ExportaAvancado, False, columnInfo)
                currentMenu.Items.Add(miExportarAvancado)
            End If

            'Impressão Grelha
            Dim miImpressaoGrelha = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Imprimir grelha"), Layoutnulo, UtilidadesImagem.GetDevExpressIcone("Print"), MenuColumnInfo.enumOperation.PrintPreview, False, columnInfo)
            currentMenu.Items.Add(miImpressaoGrelha)

            ' When this is Nothing or False, the entire layout section, including saving new
            ' layouts, is hidden.
            If _MenuLayoutManager Then ' Caso esta opção seja true vamos ver se pode utilizar, caso contrario nunca mostrar
                If GetCurrentLayouts.Any Then
                    GetCurrentLayouts.Where(Function(l) l.Id = Me.CurretLayoutId)?.ToList.ForEach(
                        Sub(f)
                            If f IsNot Nothing Then
                            End If
                        End Sub)

                    Dim miSubmenu As New DXSubMenuItem(DictionaryController.Instance.GetDictionaryValue("Layouts")) With {.BeginGroup = True}
                    currentMenu.Items.Add(miSubmenu)
                    GetCurrentLayouts.ForEach(
                            Sub(f)
                                ' Each layout is applied from its own submenu; one the user may update can also be made the
                                ' default, edited or deleted (the operations OnIssueMenuItemClick dispatches).
                                Dim miLayout As New DXSubMenuItem(f.Description)
                                miSubmenu.Items.Add(miLayout)
                                miLayout.Items.Add(CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Aplicar"), f, Nothing, MenuColumnInfo.enumOperation.ApplyLayout, False, columnInfo))
                                If f.AllowUpdate Then
                                    If Not f.IsDefault Then miLayout.Items.Add(CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Predefinir"), f, Nothing, MenuColumnInfo.enumOperation.IsDefaultLayout, False, columnInfo))
                                    miLayout.Items.Add(CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Editar"), f, Nothing, MenuColumnInfo.enumOperation.EditLayout, False, columnInfo))
                                    miLayout.Items.Add(CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Apagar"), f, Nothing, MenuColumnInfo.enumOperation.DeleteLayout, False, columnInfo))
                                End If
                            End Sub)
                End If
                ' The layout whose Id matches CurretLayoutId gets an "Atualizar Layout" item bound
                ' to it, enabled only when that layout allows updates.
                Dim MenuLayout As Layout
                MenuLayout = GetCurrentLayouts?.FirstOrDefault(Function(l) l.Id = CurretLayoutId)
                If MenuLayout IsNot Nothing Then
                    'Editar Layout
                    Dim miEditItem = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Atualizar Layout"), MenuLayout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/save_16x16.png"), MenuColumnInfo.enumOperation.SaveLayout, False, columnInfo)
                    miEditItem.Enabled = MenuLayout.AllowUpdate
                    currentMenu.Items.Add(miEditItem)
                End If

                'Gravar Novo Layout
                Dim miGravarLayoutNovo = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Gravar Novo Layout"), Layoutnulo, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/saveas_16x16.png"), MenuColumnInfo.enumOperation.SaveLayout, False, columnInfo)
                ' Uses the same SaveLayout operation as "Atualizar Layout"; the only difference is
                ' that it passes Layoutnulo instead of the current layout. It is enabled only when
                ' the user may save new layouts.
                miGravarLayoutNovo.Enabled = Me.UtilizadorPodeGravarNovoLayout
                currentMenu.Items.Add(miGravarLayoutNovo)

                'Gravar Novo Layout Supervisor
                Dim miGravarLayoutNovoSupervisor = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Gravar Novo Layout como Supervisor"), Layoutnulo, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/saveas_16x16.png"), MenuColumnInfo.enumOperation.SaveLayoutSupervisor, False, columnInfo)
                ' Enabled only when the user may save supervisor layouts.
                miGravarLayoutNovoSupervisor.Enabled = Me.UtilizadorPodeGravarLayoutAdmin
                currentMenu.Items.Add(miGravarLayoutNovoSupervisor)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Controls whether the export items appear in the column menu.
    ''' </summary>
    Private _MenuExportarParaExcel As Boolean = True
    Private _TipoExportacaoExcel As Boolean = True


    ''' <summary>
    ''' Every item built here starts unchecked and is routed to OnIssueMenuItemClick. Its Tag
    ''' carries the operation, layout and field name, and BeginGroup decides whether a separator is
    ''' drawn above it. The Layout argument is passed ByRef but is not reassigned here.
    ''' </summary>
    Public Function CreateMenuItem(Caption As String, ByRef Layout As Layout, Image As Image, Operation As MenuColumnInfo.enumOperation, BeginGroup As Boolean, FieldName As String) As DXMenuCheckItem

        CreateMenuItem = New DXMenuCheckItem(Caption, False, Image, AddressOf OnIssueMenuItemClick)
        CreateMenuItem.Tag = New MenuColumnInfo(Operation, Layout, FieldName)
        CreateMenuItem.BeginGroup = BeginGroup

    End Function

#End Region

    Private debounceTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Cleared in Dispose before the first view is disposed.
    ''' </summary>
    Private controladorEstadoGrelha As ControladorDisposicaoGrelha

End Class
