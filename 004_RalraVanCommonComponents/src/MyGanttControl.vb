' Extends the DevExpress Gantt control with a column-header context menu that applies, saves,
' edits, deletes and sets default stored layouts, and adds view-mode switching, print preview and
' Excel or Word export. AtivaConfiguracaoLayouts must be called first: it keys layouts by module
' entry and control name, loads them through LayoutManager, applies the user's preferred layout
' and only then enables the column menu. Each layout menu item carries a MenuColumnInformacao in
' its Tag, and OnMenuClick dispatches on its operation to the apply, save, edit, delete and
' default routines. A successful save and every delete reload ListaLayouts, and LayoutAtualId
' records the layout last restored so the menu can mark it.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.LayoutManager
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGantt
Imports DevExpress.XtraRichEdit.Menu

Public Class MyGanttControl
    Inherits DevExpress.XtraGantt.GanttControl
    ''' <summary>
    ''' Layouts loaded for this user, module entry and control name. CarregaLayouts replaces the
    ''' whole list after each successful save and each delete, so objects taken from an earlier list
    ''' are not the ones it now holds.
    ''' </summary>
    Private Property ListaLayouts As List(Of Lanletia.Shared.Libraries.LayoutManager.Layout)
    ''' <summary>
    ''' Three-state gate for the column menu: it is Nothing until Inicializa has run and True
    ''' afterwards, and the popup handler exits while it has no value.
    ''' </summary>
    Private MenuLayoutManager As Boolean? = Nothing
    ''' <summary>
    ''' Built in Inicializa from the control's Name plus "_Layout", so two controls with the same
    ''' Name in one module share stored layouts.
    ''' </summary>
    Private NomeLayout As String = String.Empty
    Private Conexao As String = ""
    Private IdEntrada As String = ""
    Private IdUtilizador As Integer = 0
    ''' <summary>
    ''' Id of the layout last restored or newly saved. Each layout's Id is compared with it to place
    ''' the apply icon and to choose whose column-selection rights apply. It stays 0 until a layout
    ''' is applied.
    ''' </summary>
    Private LayoutAtualId As Integer = 0
    ''' <summary>
    ''' Both permission flags are computed once in Inicializa and only enable or disable the two
    ''' save-as menu items.
    ''' </summary>
    Private PodeGravarLayoutAdmin As Boolean = False
    Private PodeGravarNovoLayout As Boolean = False
    Public Sub New()
        ' ConfigurationList is shared, so only the first control created loads it and later
        ' instances reuse it.
        If Extensions.Extensions.ConfigurationList Is Nothing Then
            Extensions.Extensions.ConfigurationList = ConfigurationController.Configuration
        End If
        ' Both menus are rebuilt each time they open, so they reflect the current ListaLayouts and
        ' panel visibility.
        AddHandler Me.TreeListPopupMenuShowing, AddressOf GanttControll_PopupMenuShowing
        AddHandler Me.TaskPopupMenuShowing, AddressOf Task_PopupMenuShowing
    End Sub

    Private ReadOnly Property IconAplicar As Image
        Get
            ' Used as the check mark beside the active layout and the current view mode.
            Return DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png")
        End Get
    End Property

    Private Sub Gantt_ColumnFilterChanged(sender As Object, e As EventArgs) Handles Me.ColumnFilterChanged
        AplicaFiltroRecursivo()
    End Sub

    Private Sub Task_PopupMenuShowing(sender As Object, e As GanttTaskPopupMenuShowingEventArgs)
        If e IsNot Nothing And e.Items IsNot Nothing Then
            ' Task bars get only the view-mode submenu; the layout entries exist only on the
            ' column header menu.
            Dim menuModo = New DXSubMenuItem(DictionaryController.Instance.GetDictionaryValue("Modo Visualização")) With {
                    .BeginGroup = True
                }
            menuModo.BeginGroup = True
            e.Items.Add(menuModo)
            AdicionaModoVisualizacao(menuModo, "Ambos", DevExpress.XtraGantt.GanttPanelVisibility.Both)
            AdicionaModoVisualizacao(menuModo, "Apenas Grelha", DevExpress.XtraGantt.GanttPanelVisibility.TreeList)
            AdicionaModoVisualizacao(menuModo, "Apenas Gantt", DevExpress.XtraGantt.GanttPanelVisibility.Chart)
        End If
    End Sub

    Private Sub GanttControll_PopupMenuShowing(sender As Object, e As DevExpress.XtraTreeList.PopupMenuShowingEventArgs)
        If e.Menu IsNot Nothing Then
            Dim Menu As DevExpress.XtraTreeList.Menu.TreeListMenu = e.Menu

            ' When the flag is Nothing, Not Nothing is also Nothing and the If treats it as false,
            ' so this line alone does not exit; the next check handles that case.
            If Not MenuLayoutManager Then Exit Sub
            ' Layout entries appear only for right-clicks in the column header panel, and only
            ' after AtivaConfiguracaoLayouts has run.
            If e.HitInfo.InColumnPanel = False OrElse Not MenuLayoutManager.HasValue Then Exit Sub

            '_menuModo
            Dim menuModo = New DXSubMenuItem(DictionaryController.Instance.GetDictionaryValue("Modo Visualização")) With {
                .BeginGroup = True
            }
            menuModo.BeginGroup = True
            Menu.Items.Add(menuModo)
            AdicionaModoVisualizacao(menuModo, "Ambos", DevExpress.XtraGantt.GanttPanelVisibility.Both)
            AdicionaModoVisualizacao(menuModo, "Apenas Grelha", DevExpress.XtraGantt.GanttPanelVisibility.TreeList)
            AdicionaModoVisualizacao(menuModo, "Apenas Gantt", DevExpress.XtraGantt.GanttPanelVisibility.Chart)

            '_menuLayout
            If ListaLayouts.Any Then
                ListaLayouts.Where(Function(l) l.Id = LayoutAtualId).ToList().ForEach(
                    Sub(linha)
                        ' Items whose Tag equals this TreeListStringId value are enabled only when the
                        ' current layout lets this user select columns. If no layout is current,
                        ' they keep their default state.
                        e.Menu.Items.Where(Function(i) i.Tag IsNot Nothing AndAlso i.Tag.Equals(DevExpress.XtraTreeList.Localization.TreeListStringId.MenuColumnColumnCustomization)).ToList().ForEach(
                            Sub(i) i.Enabled = linha.UtilizadorPodeSelecionarColunas(IdUtilizador))
                    End Sub)
                ' Only the first direct layout entry gets BeginGroup. With layouts A, B and C, a
                ' separator appears above A and the other two follow it.
                Dim OpcaoLayout As Boolean = True

                ListaLayouts.ForEach(
                    Sub(linha)
                        Dim valor As DXMenuItem

                        ' Clicking a direct entry applies that layout. Management actions are in
                        ' the Layouts submenu built below.
                        valor = AdicionarElementoMenu(linha.Description, linha, Nothing, MenuColumnInformacao.EnumOperacao.AplicarLayout, OpcaoLayout)
                        If linha.Id = LayoutAtualId Then valor.Image = IconAplicar

                        Menu.Items.Add(valor)
                        OpcaoLayout = False
                    End Sub)

                Dim menuLayouts = New DXSubMenuItem(DictionaryController.Instance.GetDictionaryValue("Layouts")) With {
                    .BeginGroup = True
                }
                Menu.Items.Add(menuLayouts)

                ListaLayouts.ForEach(
                    Sub(linha)
                        ' Each layout gets its own submenu whose children depend on rights.
                        ' Set-default is added when needed, and edit and delete are added only
                        ' when AllowUpdate is true, so the submenu can be empty.
                        Dim _menuLayout = New DXSubMenuItem(linha.Description)

                        menuLayouts.Items.Add(_menuLayout)


                        If linha.Id = LayoutAtualId Then _menuLayout.Image = IconAplicar

                        Dim menupredefinir As DXMenuItem = Nothing
                        Dim menueditar As DXMenuItem = Nothing
                        Dim menuapagar As DXMenuItem = Nothing

                        ' The set-default entry is offered only when DefaultParaUtilizador is not yet
                        ' true for this user.
                        If Not linha.DefaultParaUtilizador(IdUtilizador) Then menupredefinir = AdicionarElementoMenu(DictionaryController.Instance.GetDictionaryValue("Predefinir"), linha, IconAplicar, MenuColumnInformacao.EnumOperacao.DefaultLayout, False)
                        If linha.AllowUpdate Then
                            menueditar = AdicionarElementoMenu(DictionaryController.Instance.GetDictionaryValue("Editar"), linha, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/edit/edit_16x16.png"), MenuColumnInformacao.EnumOperacao.EditarLayout, False)
                            menuapagar = AdicionarElementoMenu(DictionaryController.Instance.GetDictionaryValue("Apagar"), linha, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/edit/delete_16x16.png"), MenuColumnInformacao.EnumOperacao.ApagarLayout, False)
                        End If

                        If menupredefinir IsNot Nothing Then _menuLayout.Items.Add(menupredefinir)
                        If menueditar IsNot Nothing Then _menuLayout.Items.Add(menueditar)
                        If menuapagar IsNot Nothing Then _menuLayout.Items.Add(menuapagar)
                    End Sub)
            End If

            ' The overwrite entry is bound to the current layout and is shown disabled when that
            ' layout disallows updates. If no layout is current, the entry is omitted.
            Dim layoutAtual = ListaLayouts.FirstOrDefault(Function(l) l.Id = LayoutAtualId)

            If layoutAtual IsNot Nothing Then
                Dim menuSave As DXMenuItem = Nothing
                menuSave = AdicionarElementoMenu(DictionaryController.Instance.GetDictionaryValue("Atualizar Layout"), layoutAtual, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/save_16x16.png"), MenuColumnInformacao.EnumOperacao.GravarLayout, False)
                menuSave.Enabled = layoutAtual.AllowUpdate
                Menu.Items.Add(menuSave)
            End If

            ' Passing Nothing as the layout makes GuardarPesquisa create a new record. This is how
            ' save-as differs from Atualizar Layout while sharing the GravarLayout operation.
            Dim menuSaveAs = AdicionarElementoMenu(DictionaryController.Instance.GetDictionaryValue("Gravar Novo Layout"), Nothing, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/saveas_16x16.png"), MenuColumnInformacao.EnumOperacao.GravarLayout, False)
            menuSaveAs.Enabled = PodeGravarNovoLayout
            Menu.Items.Add(menuSaveAs)

            ' With Nothing, GuardarPesquisaDeSupervisor builds a new record and opens the edit
            ' dialog in supervisor mode.
            Dim menuSaveAsSupervisor = AdicionarElementoMenu("Gravar Novo Layout como Supervisor", Nothing, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/saveas_16x16.png"), MenuColumnInformacao.EnumOperacao.GravarLayoutSupervisor, False)
            menuSaveAsSupervisor.Enabled = PodeGravarLayoutAdmin
            Menu.Items.Add(menuSaveAsSupervisor)

            ' These items call their handlers directly instead of going through OnMenuClick, so
            ' their Tag holds no MenuColumnInformacao.
            Dim menuPrintPreview = New RichEditMenuItem(DictionaryController.Instance.GetDictionaryValue("Previsualizar"), AddressOf Previsualizar, UtilidadesImagem.GetDevExpressIcone("zoom", DevExpress.Utils.Design.ImageType.Colored16x16)) With {.BeginGroup = True}
            e.Menu.Items.Add(menuPrintPreview)

            Dim menuExportExcel = New RichEditMenuItem(DictionaryController.Instance.GetDictionaryValue("Exportar para Excel"), AddressOf ExportarExcel, UtilidadesImagem.GetDevExpressIcone("exporttoxlsx", DevExpress.Utils.Design.ImageType.Colored16x16))
            e.Menu.Items.Add(menuExportExcel)

            Dim menuExportWord = New RichEditMenuItem(DictionaryController.Instance.GetDictionaryValue("Exportar para Word"), AddressOf ExportarWord, UtilidadesImagem.GetDevExpressIcone("exporttodocx", DevExpress.Utils.Design.ImageType.Colored16x16))
            e.Menu.Items.Add(menuExportWord)
        End If
    End Sub

    ''' <summary>
    ''' The enum is stored in Tag as its integer value, and the item is marked when it matches the
    ''' splitter's current visibility.
    ''' </summary>
    Private Sub AdicionaModoVisualizacao(menuModo As DXSubMenuItem, texto As String, opcao As GanttPanelVisibility)
        Dim valor = New DXMenuItem(texto, AddressOf MudarModoVisualizacao)
        valor.Tag = CInt(opcao)
        menuModo.Items.Add(valor)

        If Me.OptionsSplitter.PanelVisibility = opcao Then
            valor.Image = IconAplicar
        End If
    End Sub

    Private Sub MudarModoVisualizacao(sender As Object, e As EventArgs)
        Dim menu As DXMenuItem = sender

        If Me.OptionsSplitter IsNot Nothing Then
            ' Enum.Parse accepts the numeric string form of the stored integer, turning it back
            ' into the GanttPanelVisibility member.
            Me.OptionsSplitter.PanelVisibility = [Enum].Parse(GetType(GanttPanelVisibility), menu.Tag.ToString())
        End If
    End Sub

    Private Sub ExportarWord(sender As Object, e As EventArgs)
        Dim saveFileDialog As New SaveFileDialog With {.Filter = "Word Files (*.docx)|*.docx"}
        If saveFileDialog.ShowDialog() = DialogResult.OK Then
            Me.ExportToDocx(saveFileDialog.FileName)
            ' Process.Start opens the exported file with the application the system associates
            ' with .docx.
            Process.Start(saveFileDialog.FileName)
        End If
    End Sub
    Private Sub ExportarExcel(sender As Object, e As EventArgs)
        Dim saveFileDialog As New SaveFileDialog With {.Filter = "Excel Files (*.xlsx)|*.xlsx"}
        If saveFileDialog.ShowDialog() = DialogResult.OK Then
            Me.ExportToXlsx(saveFileDialog.FileName)
            ' Process.Start opens the exported file with the application the system associates
            ' with .xlsx.
            Process.Start(saveFileDialog.FileName)
        End If
    End Sub
    Private Sub Previsualizar(sender As Object, e As EventArgs)
        Me.ShowRibbonPrintPreview()
    End Sub

    ''' <summary>
    ''' Payload kept in each layout menu item's Tag: the action to run and the layout it targets. A
    ''' Layout of Nothing means a new layout.
    ''' </summary>
    Public Class MenuColumnInformacao
        Public Operacao As EnumOperacao
        Public Layout As Lanletia.Shared.Libraries.LayoutManager.Layout
        Public Enum EnumOperacao
            GravarLayout = 2
            ApagarLayout = 3
            EditarLayout = 4
            AplicarLayout = 5
            DefaultLayout = 6
            GravarLayoutSupervisor = 9
        End Enum

        Public Sub New(ByVal operacao As EnumOperacao, ByVal layout As Lanletia.Shared.Libraries.LayoutManager.Layout)
            Me.Operacao = operacao
            Me.Layout = layout
        End Sub
    End Class

    ' Method to add menu items
    Public Function AdicionarElementoMenu(caption As String, ByRef layout As Lanletia.Shared.Libraries.LayoutManager.Layout, imagem As Image, operacao As MenuColumnInformacao.EnumOperacao, inicioGrupo As Boolean) As DevExpress.Utils.Menu.DXMenuCheckItem
        ' Items are created unchecked. The check-item type matters because OnMenuClick casts the
        ' sender to DXMenuCheckItem.
        Return New DXMenuCheckItem(caption, False, imagem, AddressOf OnMenuClick) With {
            .Tag = New MenuColumnInformacao(operacao, layout),
            .BeginGroup = inicioGrupo
        }
    End Function

    Private Sub OnMenuClick(sender As Object, e As EventArgs)
        ' Only items built by AdicionarElementoMenu are wired to this handler, so the cast holds
        ' for each of them.
        Dim info As MenuColumnInformacao = DirectCast(DirectCast(sender, DevExpress.Utils.Menu.DXMenuCheckItem).Tag, MenuColumnInformacao)

        If info Is Nothing Then Return

        ' GravarLayout covers both overwrite and save-as; GuardarPesquisa tells them apart by
        ' whether info.Layout is Nothing.
        If info.Operacao = MenuColumnInformacao.EnumOperacao.ApagarLayout Then
            ApagaLayout(info.Layout)
        Else
            If info.Operacao = MenuColumnInformacao.EnumOperacao.GravarLayout Then
                GuardarPesquisa(info.Layout)
            Else
                If info.Operacao = MenuColumnInformacao.EnumOperacao.EditarLayout Then
                    EditarLayout(info.Layout, False)
                Else
                    If info.Operacao = MenuColumnInformacao.EnumOperacao.AplicarLayout Then
                        AplicarPesquisa(info.Layout)
                    Else
                        If info.Operacao = MenuColumnInformacao.EnumOperacao.DefaultLayout Then
                            PredefinirPesquisa(info.Layout)
                        Else
                            If info.Operacao = MenuColumnInformacao.EnumOperacao.GravarLayoutSupervisor Then
                                'Verifica se tem um layout seleccionado caso contario cria com base no modulo
                                GuardarPesquisaDeSupervisor(info.Layout)
                            End If
                        End If
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Public entry point that must run before the layout menu appears. With idModulo "M" and
    ''' parEntrada "P" the entry key is "M_P"; with an empty parEntrada it is just "M".
    ''' </summary>
    Public Sub AtivaConfiguracaoLayouts(conexao As String, idModulo As String, parEntrada As String, idUtilizador As Integer)

        Inicializa(conexao, If(Not String.IsNullOrEmpty(parEntrada), $"{idModulo}_{parEntrada}", idModulo.ToString()), idUtilizador)
    End Sub
    Private Sub Inicializa(conexao As String, idEntradaMenu As String, idUtilizador As Integer)
        Me.Conexao = conexao
        Me.IdEntrada = idEntradaMenu
        Me.IdUtilizador = idUtilizador

        ' Name must be set before this call, because it forms part of the key the layouts are
        ' stored under.
        NomeLayout = $"{Me.Name}_Layout"
        CarregaLayouts()

        If ListaLayouts IsNot Nothing AndAlso ListaLayouts.Any Then
            ' Picks the user's default layout first and breaks ties by the highest Id. With
            ' layouts 3, 7 and 9 where only 3 is default, the result is 3; with none default, it
            ' is 9.
            Dim LayoutPredefinido = ListaLayouts?.OrderByDescending(Function(l) If(l.DefaultParaUtilizador(idUtilizador), 1, 0)).ThenByDescending(Function(l) l.Id).FirstOrDefault()

            If LayoutPredefinido IsNot Nothing Then
                AplicarPesquisa(LayoutPredefinido)
            End If
        End If


        ' Rights are read once here, so later permission changes take effect only after another
        ' call.
        PodeGravarLayoutAdmin = LayoutManager.UtilizadorEAdmin(conexao, Me.IdUtilizador)
        PodeGravarNovoLayout = LayoutManager.UtilizadorPodeGravarNovoLayout(conexao, Me.IdUtilizador, New Layout.Filter() With {.ModuleName = Me.IdEntrada, .Property = Me.NomeLayout})

        AplicaFiltroRecursivo()

        ' Set last, so the column menu opens only after layouts and rights are loaded.
        MenuLayoutManager = True
    End Sub

    Private Sub CarregaLayouts()
        ListaLayouts = LayoutManager.GetLayouts(Me.Conexao, Me.IdUtilizador, New Layout.Filter() With {.Property = Me.NomeLayout,
                                                                                                       .ModuleName = Me.IdEntrada})

    End Sub

    Private Sub AplicarPesquisa(registo As Layout)

        ' Records without bytes are skipped and leave LayoutAtualId unchanged.
        If (registo.BinaryValue IsNot Nothing) Then
            Try
                Me.RestoreLayoutFromStream(New MemoryStream(registo.BinaryValue), DevExpress.Utils.OptionsLayoutBase.FullLayout)

                ' Set only after the restore succeeds, so a failed restore keeps the previous
                ' layout marked as current.
                LayoutAtualId = registo.Id

            Catch e_Aplica As Exception
                ' Errors are logged and not rethrown, so a bad stored layout does not stop
                ' initialisation or the menu action.
                BError.LogSystemError(e_Aplica)
            End Try

        End If
    End Sub

    Public Sub AplicaFiltroRecursivo()
        ' FilterNodeOperation is run over the nodes through NodesIterator, and ExpandAll then
        ' opens the whole tree.
        Me.NodesIterator.DoOperation(New FilterNodeOperation())
        Me.ExpandAll()
    End Sub

    Private Sub EditarLayout(registo As Layout, gravarComoSupervisor As Boolean)
        Using formulario As New EditLayout
            formulario.ConnectionString = Conexao
            formulario.UserId = Me.IdUtilizador
            formulario.GravarComoSupervisor = gravarComoSupervisor

            formulario.Layout = registo
            ' The dialog raises this event when it needs the users for visible-to-all layouts. The
            ' handler loads them through LayoutManager with the same connection and passes them
            ' back.
            AddHandler formulario.PedidoUtilizadoresVisivelParaTodos, Sub() formulario.OnRecebidosUtilizadoresVisivelParaTodos(LayoutManager.CarregarUtilizadoresParaLayoutVisivelParaTodos(Conexao))

            If formulario.ShowDialog() = DialogResult.OK Then
                If formulario.Layout IsNot Nothing Then
                    ' Saves the registo passed in, which is the object handed to the dialog.
                    ' Nothing is saved when the dialog is cancelled.
                    SaveLayout(registo)
                End If
            End If
        End Using
    End Sub

    Private Sub GuardarPesquisa(registo As Layout)
        ' Without a connection string, nothing is saved and no message is shown.
        If Not String.IsNullOrEmpty(Me.Conexao) Then
            Try
                Dim isNew = False

                Dim stream As MemoryStream = New MemoryStream
                If (registo Is Nothing) Then
                    isNew = True
                    ' A new record gets the current date and time as its description and is keyed
                    ' to this module entry and control. It starts as neither default nor visible
                    ' to all.
                    registo = New Layout With {.Description = Now,
                                                .ModuleName = Me.IdEntrada,
                                                .Property = Me.NomeLayout,
                                                .IsDefault = False,
                                                .VisibleForAll = False
                                                }
                End If

                ' FullLayout captures the whole control layout, using the same option that
                ' AplicarPesquisa restores with.
                Me.SaveLayoutToStream(stream, DevExpress.Utils.OptionsLayoutBase.FullLayout)

                registo.BinaryValue = stream.ToArray()
                SaveLayout(registo)

                ' For a new record, the Id is read from registo after SetLayout, which marks the
                ' saved layout as current.
                If isNew Then LayoutAtualId = registo.Id

            Catch e_guarda As Exception
                BError.LogSystemError(e_guarda)
            End Try
        End If
    End Sub

    Private Sub PredefinirPesquisa(registo As Layout)
        ' Saves with IsDefault set, then restores the layout so it also becomes the current one.
        registo.IsDefault = True
        SaveLayout(registo)

        AplicarPesquisa(registo)
    End Sub

    Private Sub SaveLayout(registo As Layout)
        Dim res = LayoutManager.SetLayout(Conexao, IdUtilizador, registo)
        If res.HasNoErrors Then
            MessageController.Instance.ShowMessage(My.Resources.Errors.LocalMsgSaveLayout, MessageController.enumIcon.Success)

            ' The list is reloaded only on success; on failure it keeps its old objects.
            CarregaLayouts()
        Else
            MessageController.Instance.ShowMessage(res)
        End If
    End Sub

    Private Sub ApagaLayout(layout As Layout)
        ' Reloads so the next menu opening no longer lists the deleted layout.
        LayoutManager.DeleteLayout(Conexao, IdUtilizador, layout)
        CarregaLayouts()
    End Sub

    Private Sub GuardarPesquisaDeSupervisor(registo As Layout)

        ' The current layout is captured before the dialog opens, so the edit form receives the
        ' bytes it will save.
        Using stream As MemoryStream = New MemoryStream

            If (registo Is Nothing) Then
                registo = New Layout With {.Description = Now,
                                            .ModuleName = Me.IdEntrada,
                                            .Property = Me.NomeLayout,
                                            .IsDefault = False,
                                            .VisibleForAll = False
                                            }
            End If
            Me.SaveLayoutToStream(stream, DevExpress.Utils.OptionsLayoutBase.FullLayout)

            registo.BinaryValue = stream.ToArray()
        End Using
        ' EditarLayout saves only if the dialog returns OK, and it runs with supervisor mode on.
        EditarLayout(registo, True)

    End Sub
End Class
