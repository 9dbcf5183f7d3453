Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>Layouts saved per user in DL_Layouts: the grid's own, LayoutController(Of T), a form's LayoutControl.</summary>
<Collection("i15 janelas")>
Public Class LayoutTests

    ''' <summary>Messages as non-blocking alerts on a form, so no modal box waits for an answer.</summary>
    Friend Shared Function Janela() As Form
        ' The form is shown and handed to MessageController in Desktop mode so alerts appear on
        ' it. It is returned so each test disposes it with Using.
        Dim f As New Form
        f.Show()
        MessageController.Initialize("Testes", MessageController.enumMessageMode.Desktop, f)
        Return f
    End Function

    ''' <summary>Answers the next modal form of type TForm (opened by the code under test) with the given action.</summary>
    Friend Shared Sub Responde(Of TForm As Form)(acao As Action(Of TForm))
        ' A 50 ms timer polls for the dialog because the code under test opens it modally and
        ' blocks the caller. The ticks are handled by the message loop that the modal dialog runs.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' Only a visible form of the type counts; a form not yet shown is
                               ' skipped and looked for again on the next tick.
                               Dim f = Application.OpenForms.OfType(Of TForm)().FirstOrDefault(Function(x) x.Visible)
                               If f Is Nothing Then Return
                               ' Stopping and disposing the timer before acting means one call
                               ' answers one dialog; otherwise a later tick could act on the same
                               ' form again while acao runs.
                               t.Stop()
                               t.Dispose()
                               Try
                                   acao(f)
                               Catch ex As Exception
                                   ' A failed answer closes the dialog, so the test fails instead of waiting.
                                   Console.Error.WriteLine(ex)
                                   f.Close()
                               End Try
                           End Sub
        ' Responde must be called before the step that opens the dialog, so the timer is already
        ' running when the modal loop starts.
        t.Start()
    End Sub

    ''' <summary>
    ''' Walks a menu by captions, casting each step to a submenu and taking its first item with that
    ''' caption. For example, Item(m, "Filtros", nome, "Predefinir") reaches the Predefinir entry of
    ''' layout nome. An unknown caption throws from First, and a plain item in mid-path fails the
    ''' cast.
    ''' </summary>
    Friend Shared Function Item(menu As DXSubMenuItem, ParamArray caminho() As String) As DXMenuItem
        Dim atual As DXMenuItem = menu
        For Each legenda In caminho
            atual = DirectCast(atual, DXSubMenuItem).Items.First(Function(i) i.Caption = legenda)
        Next
        Return atual
    End Function

    ''' <summary>
    ''' Valor runs 10, 20, 30, 40, 50, so a saved filter of Valor &gt; 15 with a descending sort
    ''' must show 50, 40, 30, 20.
    ''' </summary>
    Private Shared Function Tabela() As DataTable
        Dim t As New DataTable
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("Nome", GetType(String))
        t.Columns.Add("Valor", GetType(Decimal))
        For i = 1 To 5
            t.Rows.Add(i, "N" & i, i * 10D)
        Next
        Return t
    End Function

    ''' <summary>
    ''' Each call builds a new grid on new data and turns on layouts for module T15Grelha and the
    ''' given user, so a second call starts from nothing but what was saved.
    ''' </summary>
    Private Shared Function Grelha(f As Form, utilizador As Integer) As MyDXGrid
        Dim g As New MyDXGrid
        f.Controls.Add(g)
        g.DataSource = Tabela()
        g.AtivaConfiguracaoLayouts(Conexao, "T15Grelha", "", utilizador)
        Return g
    End Function

    Private Shared Sub Limpa(modulo As String)
        ' DL_LayoutUsers is cleared first because its rows are found through the module's layout
        ' ids. In the other order the subquery would match nothing and those user rows would be
        ' left behind.
        Executa("delete from DL_LayoutUsers where LayoutId in (select Id from DL_Layouts where ModuleName=@p0); delete from DL_Layouts where ModuleName=@p0", modulo)
    End Sub

    <Fact>
    Public Sub GridLayout_ComesBackInTheNextRun_AndIsCleared()
        ' Clearing the module first makes the count of one below belong to this run only.
        Limpa("T15Grelha")
        Dim utilizador = NovoUtilizador("t15grelha", "x")
        Using f = Janela()
            Dim g = Grelha(f, utilizador)
            Dim v = DirectCast(g.MainView, GridView)
            ' Order, width, visibility, sort and filter are all changed here, and each is checked
            ' after the reload.
            v.Columns("Valor").VisibleIndex = 0
            v.Columns("Nome").Width = 222
            v.Columns("ID").Visible = False
            v.Columns("Valor").SortOrder = DevExpress.Data.ColumnSortOrder.Descending
            v.ActiveFilterString = "[Valor] > 15"
            ' SaveLayout writes a single DL_Layouts row for the module. Disposing the grid leaves
            ' nothing in memory for the second block to reuse.
            g.SaveLayout()
            g.Dispose()
        End Using
        Assert.Equal(1, CInt(Executa("select count(*) from DL_Layouts where ModuleName='T15Grelha'")))

        Using f = Janela()
            Dim g = Grelha(f, utilizador)
            Dim v = DirectCast(g.MainView, GridView)
            ' Hiding ID and moving Valor to index 0 leaves the visible columns as Valor, then
            ' Nome.
            Assert.Equal({"Valor", "Nome"}, v.VisibleColumns.Cast(Of GridColumn).Select(Function(c) c.FieldName))
            Assert.Equal(222, v.Columns("Nome").Width)
            Assert.Equal(DevExpress.Data.ColumnSortOrder.Descending, v.Columns("Valor").SortOrder)
            Assert.Equal("[Valor] > 15", v.ActiveFilterString)
            ' The restored filter drops the row with Valor 10, and the descending sort orders the
            ' other four as 50, 40, 30, 20.
            Assert.Equal({50D, 40D, 30D, 20D}, Enumerable.Range(0, v.RowCount).Select(Function(i) CDec(v.GetRowCellValue(i, "Valor"))))
            ' ClearLayout deletes the saved row, which the count of zero below confirms.
            g.ClearLayout()
        End Using
        Assert.Equal(0, CInt(Executa("select count(*) from DL_Layouts where ModuleName='T15Grelha'")))
    End Sub

    <Fact>
    Public Sub GridLayout_AppliedAndDeletedFromTheColumnMenu()
        Limpa("T15Grelha")
        Using f = Janela()
            Dim g = Grelha(f, NovoUtilizador("t15menu", "x"))
            Dim v = DirectCast(g.MainView, GridView)
            ' ID is hidden, saved, then shown again, so applying the layout is seen when ID
            ' becomes hidden once more.
            v.Columns("ID").Visible = False
            g.SaveLayout()
            v.Columns("ID").Visible = True
            ' The column menu lists the user's layouts, each with its operations.
            Dim opcao = Function(nome As String)
                            ' The first column header's rectangle is taken from the inner
                            ' DataGridView, and a point 5 px inside it gives hit info for a
                            ' right-click on a column header.
                            Dim quadro = g.Controls.OfType(Of DataGridView).Single()
                            Dim cabecalho = quadro.GetCellDisplayRectangle(0, -1, False)
                            Dim e As New PopupMenuShowingEventArgs(New DevExpress.XtraGrid.Menu.GridViewColumnMenu(v), v.CalcHitInfo(cabecalho.X + 5, cabecalho.Y + 5), GridMenuType.Column, Point.Empty)
                            ' GridView_PopupMenuShowing is run directly with that event and fills
                            ' e.Menu as it would for a real column menu.
                            Chama16(g, "GridView_PopupMenuShowing", v, e)
                            ' The path is the Layouts submenu, then its first entry (the one
                            ' layout saved), then the operation by caption.
                            Return Item(DirectCast(DirectCast(Item(e.Menu, "Layouts"), DXSubMenuItem).Items(0), DXSubMenuItem), nome)
                        End Function
            ' Aplicar brings back the saved state, with ID hidden.
            opcao("Aplicar").GenerateClickEvent()
            Assert.False(v.Columns("ID").Visible)
            ' Apagar deletes the layout, so the module has no rows left.
            opcao("Apagar").GenerateClickEvent()
            Assert.Equal(0, CInt(Executa("select count(*) from DL_Layouts where ModuleName='T15Grelha'")))
        End Using
    End Sub

    ''' <summary>
    ''' Texto and Numero are the values a filter layout stores and gets back.
    ''' </summary>
    Public Class FiltroT15
        Public Property Texto As String
        Public Property Numero As Integer
    End Class

    ''' <summary>
    ''' SetMenu fills a new popup on each call, so the menu reflects the controller's layouts at
    ''' that moment; the rename to Azuis shows in a later call.
    ''' </summary>
    Private Shared Function Menu(c As LayoutController(Of FiltroT15)) As DXPopupMenu
        Dim m As New DXPopupMenu
        c.SetMenu(m)
        Return m
    End Function

    <Fact>
    Public Sub LayoutController_SavesListsSetsDefaultAppliesSharesAndDeletes()
        Limpa("T15Filtro")
        Dim utilizador = NovoUtilizador("t15filtro", "x")
        Dim outro = NovoUtilizador("t15outro", "x")
        Using f = Janela()
            Dim c1 As New LayoutController(Of FiltroT15)("T15Filtro", "pesquisa", Conexao, utilizador)
            ' The controller gets the object to save by reference from FillLayoutEvent. Here that
            ' object is Texto "azul" with Numero 7.
            AddHandler c1.FillLayoutEvent, Sub(ByRef l As FiltroT15) l = New FiltroT15 With {.Texto = "azul", .Numero = 7}
            ' Gravar Novo Filtro saves one new layout for the user.
            Item(Menu(c1), "Gravar Novo Filtro").GenerateClickEvent()

            ' Next run: listed, not yet default, so nothing is applied on start.
            Dim aplicado As FiltroT15 = Nothing
            ' A second controller with the same module, key and user stands for the next run.
            Dim c2 As New LayoutController(Of FiltroT15)("T15Filtro", "pesquisa", Conexao, utilizador)
            AddHandler c2.ApplyLayoutEvent, Sub(l) aplicado = l
            ' Initialize(True) raises no ApplyLayoutEvent while no layout is default, so aplicado
            ' stays Nothing.
            c2.Initialize(True)
            Assert.Null(aplicado)
            Dim m2 = Menu(c2)
            ' The test never names the layout, so its name is read from the menu's first caption.
            Dim nome = m2.Items(0).Caption
            ' Predefinir makes the layout default and applies it at once, raising ApplyLayoutEvent
            ' with the saved object.
            Item(m2, "Filtros", nome, "Predefinir").GenerateClickEvent()
            Assert.Equal("azul", aplicado.Texto)

            aplicado = Nothing
            Dim c3 As New LayoutController(Of FiltroT15)("T15Filtro", "pesquisa", Conexao, utilizador)
            AddHandler c3.ApplyLayoutEvent, Sub(l) aplicado = l
            ' Now that the layout is default, a third controller applies it on start, giving
            ' Numero 7.
            c3.Initialize(True)
            Assert.Equal(7, aplicado.Numero)

            ' Shared with another user through EditLayout, under a new name.
            Responde(Of EditLayout)(Sub(dlg)
                                        dlg.Controls.Find("txtDescription", True)(0).Text = "Azuis"
                                        DirectCast(DirectCast(dlg.Controls.Find("grdUsers", True)(0), MyDXGrid).DataSource, ComponentModel.BindingList(Of Lanletia.Shared.Libraries.LayoutManager.Layout.User)).Add(New Lanletia.Shared.Libraries.LayoutManager.Layout.User With {.UserId = outro})
                                        DirectCast(dlg.Controls.Find("txtOkCancelOperation", True)(0), OkCancelOperation).ButtonSave.PerformClick()
                                    End Sub)
            ' Editar opens EditLayout, which the waiting timer answers.
            Item(Menu(c3), "Filtros", nome, "Editar").GenerateClickEvent()
            ' The other user's controller lists the shared layout under its new name as the first
            ' item of its menu.
            Dim doOutro As New LayoutController(Of FiltroT15)("T15Filtro", "pesquisa", Conexao, outro)
            Assert.Equal("Azuis", Menu(doOutro).Items(0).Caption)

            ' When the owner deletes the layout, the module's row count drops to zero, with the
            ' share to the other user included.
            Item(Menu(c3), "Filtros", "Azuis", "Apagar").GenerateClickEvent()
            Assert.Equal(0, CInt(Executa("select count(*) from DL_Layouts where ModuleName='T15Filtro'")))
        End Using
    End Sub

    ''' <summary>
    ''' Two items, itemNome and itemEmail, each hold a TextEdit. The saved layout and the assertions
    ''' find the items by these names.
    ''' </summary>
    Private Shared Function Ecra(f As Form) As DevExpress.XtraLayout.LayoutControl
        Dim lc As New DevExpress.XtraLayout.LayoutControl With {.Name = "lcT15", .Dock = DockStyle.Fill}
        For Each nome In {"Nome", "Email"}
            Dim t As New TextEdit With {.Name = "txt" & nome}
            lc.Controls.Add(t)
            lc.Root.Items.Add(New DevExpress.XtraLayout.LayoutControlItem With {.Name = "item" & nome, .Text = nome, .Control = t})
        Next
        f.Controls.Add(lc)
        Return lc
    End Function

    <Fact>
    Public Sub FormLayout_SavedForTheUser_ComesBackOnTheForm()
        Limpa("T15Ecra")
        Dim utilizador = NovoUtilizador("t15ecra", "x")
        Using f = Janela()
            Dim lc = Ecra(f)
            Dim servico As New LayoutFormularioServico(Conexao, utilizador, "T15Ecra", False)
            ' Run as a task of the window's own thread, so a task it starts and leaves running would only run after it:
            ' the layout menu (customization) is on as the form opens, its save permission loaded first.
            Call New Task(Sub() servico.ConfiguraLayoutsEcra(lc)).RunSynchronously(TaskScheduler.FromCurrentSynchronizationContext())
            ' Once ConfiguraLayoutsEcra has run, the layout menu is available on the control.
            Assert.True(lc.AllowCustomization)
            ' Hiding Email and widening Nome to 333 are the two changes checked after the reload.
            lc.Root.Items.First(Function(i) i.Name = "itemEmail").Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
            lc.Root.Items.First(Function(i) i.Name = "itemNome").Size = New Size(333, 40)
            ' CreateMenuItem builds a SaveLayout item for lc. Passing that item as sender to
            ' ExecutaOperacoes_LayoutControl saves without showing a menu.
            servico.ExecutaOperacoes_LayoutControl(servico.CreateMenuItem("Gravar", Nothing, Nothing, LayoutFormularioServico.MenuColumnInfo.enumOperation.SaveLayout, False, lc), EventArgs.Empty)
        End Using
        Using f = Janela()
            Dim lc = Ecra(f)
            Dim servico As New LayoutFormularioServico(Conexao, utilizador, "T15Ecra", False)
            ' Here ConfiguraLayoutsEcra is called directly; the assertions need only the saved
            ' layout to be applied.
            servico.ConfiguraLayoutsEcra(lc)
            Assert.Equal(DevExpress.XtraLayout.Utils.LayoutVisibility.Never, lc.Root.Items.First(Function(i) i.Name = "itemEmail").Visibility)
            Assert.Equal(333, lc.Root.Items.First(Function(i) i.Name = "itemNome").Size.Width)
        End Using
        ' Another user keeps the form as designed.
        Using f = Janela()
            Dim lc = Ecra(f)
            ' A new user has no saved layout for T15Ecra, so itemEmail keeps the visibility it was
            ' built with.
            Dim servico As New LayoutFormularioServico(Conexao, NovoUtilizador("t15ecra2", "x"), "T15Ecra", False)
            servico.ConfiguraLayoutsEcra(lc)
            Assert.NotEqual(DevExpress.XtraLayout.Utils.LayoutVisibility.Never, lc.Root.Items.First(Function(i) i.Name = "itemEmail").Visibility)
        End Using
    End Sub

    ''' <summary>Chooses an option of a search lookup's own right-click menu (its MenuHelper).</summary>
    Private Shared Sub OpcaoMenu(s As ComponentesVisuais.MySearchlookUpEdit, opcao As ComponentesVisuais.MenuHelper.enumOperation)
        ' The search lookup keeps its MenuHelper in the private field _Helper, read by reflection.
        ' InitializeMenu fills a fresh popup, and opcao.Equals(i.Tag) matches only an item whose
        ' Tag holds that same enum value.
        Dim ajudante = DirectCast(GetType(ComponentesVisuais.MySearchlookUpEdit).GetField("_Helper", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(s), ComponentesVisuais.MenuHelper)
        Dim m As New DXPopupMenu
        ajudante.InitializeMenu(m)
        m.Items.First(Function(i) opcao.Equals(i.Tag)).GenerateClickEvent()
    End Sub

    <Fact>
    Public Sub SearchLookUpLayout_SavedInDropDownStates_ComesBackInThePopup()
        Dim utilizador = NovoUtilizador("t15pesq", "x")
        ' A single row is enough to give the popup's view a Descr column.
        Dim cores As New DataTable
        cores.Columns.Add("ID", GetType(Integer))
        cores.Columns.Add("Descr", GetType(String))
        cores.Rows.Add(1, "Azul")
        Using f = Janela(), s As New ComponentesVisuais.MySearchlookUpEdit With {.Name = "cmbCor"}
            f.Controls.Add(s)
            s.Inicia(cores)
            ' The layout is keyed by module T15Pesq, the user and the control Name cmbCor;
            ' GetXMLGrid uses the same three to find the saved XML.
            s.AtivaConfiguracaoLayouts(Conexao, "T15Pesq", "", utilizador)
            ' The width is changed on the popup's view before any popup is shown.
            s.Properties.View.Columns("Descr").Width = 222
            OpcaoMenu(s, ComponentesVisuais.MenuHelper.enumOperation.SaveLayout)
        End Using
        ' After SaveLayout, XML exists for this module, user and control name.
        Assert.NotNull(DropDownLayoutManager.GetXMLGrid(Conexao, "T15Pesq", utilizador, "cmbCor"))

        Using f = Janela(), s As New ComponentesVisuais.MySearchlookUpEdit With {.Name = "cmbCor"}
            f.Controls.Add(s)
            s.Inicia(cores)
            s.AtivaConfiguracaoLayouts(Conexao, "T15Pesq", "", utilizador)
            ' The saved width of 222 is on the popup's view once the popup is shown.
            s.ShowPopup()
            Assert.Equal(222, s.Properties.View.Columns("Descr").Width)
            s.ClosePopup()
            ' ClearLayout runs after the popup closes and removes the XML, so GetXMLGrid returns
            ' Nothing.
            OpcaoMenu(s, ComponentesVisuais.MenuHelper.enumOperation.ClearLayout)
        End Using
        Assert.Null(DropDownLayoutManager.GetXMLGrid(Conexao, "T15Pesq", utilizador, "cmbCor"))
    End Sub

End Class
