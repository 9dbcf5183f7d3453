Imports DevExpress.XtraTreeList.Nodes

''' <summary>MyTreeList and MyGanttControl: nodes from a list, a column filter that keeps the matches' subtrees, layouts.</summary>
<Collection("i15 janelas")>
Public Class TreeTests

    ''' <summary>
    ''' Rows link by ID and ParentID: roots 2 and 4 have a null parent, 2 has child 3 with
    ''' grandchild 6, and 4 has child 5, giving five nodes on three levels.
    ''' </summary>
    Private Shared Function Tarefas() As DataTable
        Dim t As New DataTable
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("ParentID", GetType(Integer))
        t.Columns.Add("Nome", GetType(String))
        t.Rows.Add(2, DBNull.Value, "Fase A")
        t.Rows.Add(3, 2, "Tarefa A1")
        t.Rows.Add(6, 3, "Passo A1.1")
        t.Rows.Add(4, DBNull.Value, "Fase B")
        t.Rows.Add(5, 4, "Tarefa B1")
        Return t
    End Function

    ''' <summary>
    ''' Walks the tree depth first and lists each visible node's Nome before those of its visible
    ''' descendants. A hidden node's whole subtree is skipped, so the list holds exactly what a
    ''' filter leaves reachable, in display order.
    ''' </summary>
    Private Shared Function Visiveis(nos As TreeListNodes) As IEnumerable(Of String)
        Return nos.Cast(Of TreeListNode).Where(Function(n) n.Visible).SelectMany(Function(n) {CStr(n.GetValue("Nome"))}.Concat(Visiveis(n.Nodes)))
    End Function

    <Fact>
    Public Sub TreeList_FilterKeepsTheMatchedNodesWithTheirSubtree_Expanded()
        Using f As New Form, arvore As New MyTreeList
            arvore.Dock = DockStyle.Fill
            f.Controls.Add(arvore)
            arvore.DataSource = Tarefas()
            f.Show()
            ' Only the root "Fase A" matches by name, yet the expected list keeps its child and
            ' grandchild and drops the whole "Fase B" branch.
            arvore.ActiveFilterString = "[Nome] = 'Fase A'"
            Assert.Equal({"Fase A", "Tarefa A1", "Passo A1.1"}, Visiveis(arvore.Nodes))
            ' The kept subtree is checked one level below the match: the child node must be
            ' expanded.
            Assert.True(arvore.Nodes(0).Nodes(0).Expanded)
            ' The column menu offers to save a new layout once the layouts are on (the save permissions load with them).
            arvore.AtivaConfiguracaoLayouts(Conexao, "T15Arvore", "", NovoUtilizador("t15arvore", "x"))
            ' Builds a fresh header menu event on each call, runs the tree's private handler on
            ' it, and answers whether the "Gravar Novo Layout" item is enabled; the point (5,5) is
            ' used for the hit test.
            Dim gravarNovo = Function()
                                 Dim e As New DevExpress.XtraTreeList.PopupMenuShowingEventArgs(New DevExpress.XtraTreeList.Menu.TreeListMenu(arvore), arvore.CalcHitInfo(New Point(5, 5)), New Point(5, 5))
                                 Chama16(arvore, "TreeList_PopupMenuShowing", arvore, e)
                                 Return e.Menu.Items.First(Function(i) i.Caption = "Gravar Novo Layout").Enabled
                             End Function
            ' Retried for up to 5000 ms, because the item can turn enabled only after the
            ' permissions have loaded; a single check could come too early.
            Assert.True(Threading.SpinWait.SpinUntil(gravarNovo, 5000))
        End Using
    End Sub

    <Fact>
    Public Sub Gantt_ShowsTheTasks_TheFilterKeepsSubtasks_AndExportsThem()
        Using f As New Form, gantt As New MyGanttControl
            gantt.Dock = DockStyle.Fill
            f.Controls.Add(gantt)
            gantt.DataSource = Tarefas()
            f.Show()
            ' All five rows show before any filter.
            Assert.Equal(5, Visiveis(gantt.Nodes).Count())
            gantt.ActiveFilterString = "[Nome] = 'Fase B'"
            ' "Fase B" keeps its one child, while "Fase A" and its two descendants disappear.
            Assert.Equal({"Fase B", "Tarefa B1"}, Visiveis(gantt.Nodes))
            ' A right-click on the column header opens the layout and export menu.
            gantt.AtivaConfiguracaoLayouts(Conexao, "T15Gantt", "", NovoUtilizador("t15gantt", "x"))
            Dim menu As New DevExpress.XtraTreeList.PopupMenuShowingEventArgs(New DevExpress.XtraTreeList.Menu.TreeListMenu(gantt), gantt.CalcHitInfo(New Point(5, 5)), New Point(5, 5))
            ' The handler name is passed exactly as the control spells it, since Chama16 looks the
            ' method up by name.
            Chama16(gantt, "GanttControll_PopupMenuShowing", gantt, menu)
            Assert.Contains("Exportar para Excel", menu.Menu.Items.Select(Function(i) i.Caption))
            ' The popup menu's "Exportar para Word/Excel" write the tasks shown to the file chosen.
            Dim pasta = IO.Path.Combine(IO.Path.GetTempPath(), "i15gantt")
            ' Creates the temp folder if it is missing, because the exports write into it.
            IO.Directory.CreateDirectory(pasta)
            gantt.ExportToDocx(IO.Path.Combine(pasta, "gantt.docx"))
            gantt.ExportToXlsx(IO.Path.Combine(pasta, "gantt.xlsx"))
            For Each ficheiro In {"gantt.docx", "gantt.xlsx"}
                Using zip = IO.Compression.ZipFile.OpenRead(IO.Path.Combine(pasta, ficheiro))
                    ' Both files are zip packages, so the text of every .xml entry is joined and
                    ' the checks below don't depend on which part holds the rows.
                    Dim texto = String.Concat(zip.Entries.Where(Function(e) e.FullName.EndsWith(".xml")).Select(Function(e) New IO.StreamReader(e.Open()).ReadToEnd()))
                    Assert.Contains("Tarefa B1", texto)
                    ' The exports follow the active filter: the filtered-out phase must not
                    ' appear.
                    Assert.DoesNotContain("Fase A", texto)
                End Using
            Next
        End Using
    End Sub

End Class
