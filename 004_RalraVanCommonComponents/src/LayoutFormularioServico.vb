Imports System.IO
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries.LayoutManager
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraLayout

''' <summary>
''' Manages one form's saved layouts for one user. Call ConfiguraLayoutsEcra once per
''' LayoutControl, and DisposeLayoutsEcra when the form closes.
''' </summary>
Public Class LayoutFormularioServico

  ''' <summary>
  ''' Payload stored in each menu item's Tag: what to do, on which layout, and on which control.
  ''' </summary>
  Public Class MenuColumnInfo

    Public Enum enumOperation
      SaveLayout = 1
      DeleteLayout = 2
      EditLayout = 3
      ApplyLayout = 4
      IsDefaultLayout = 5
      SaveLayoutSupervisor = 6
    End Enum

    Public Operation As enumOperation
    Public Layout As Layout
    Public LayoutControlBase As LayoutControl

    Public Sub New(operation As enumOperation, layout As Layout, layoutControlBase As LayoutControl)
      Me.Operation = operation
      Me.Layout = layout
      Me.LayoutControlBase = layoutControlBase
    End Sub

  End Class

  ''' <summary>
  ''' Supervisor status is looked up from the database with the connection string and user Id.
  ''' </summary>
  Public Sub New(conexao As String, utilizadorId As Integer, nomeFormulario As String)
    Me.New(conexao, utilizadorId, nomeFormulario, UtilizadorEAdmin(conexao, utilizadorId))
  End Sub

  ''' <summary>
  ''' Construtor
  ''' </summary>
  ''' <param name="conexao">ConnectionString utilizada para contactar a Base de Dados</param>
  ''' <param name="utilizadorId">Id do utilizador</param>
  ''' <param name="nomeFormulario">Nome do Form</param>
  ''' <param name="supervisor">Indica se o utilizador é supervisor</param>
  Public Sub New(conexao As String, utilizadorId As Integer, nomeFormulario As String, supervisor As Boolean)
    Me.Conexao = conexao
    Me.UtilizadorId = utilizadorId
    Me.NomeFormulario = nomeFormulario
    Me.Supervisor = supervisor
  End Sub


#Region "Criar Componente do Layout"

#Region "Propriedades"

  ''' <summary>
  ''' ConnectionString utilizada para contactar a Base de Dados
  ''' </summary>
  Private Property Conexao() As String

  Private Property UtilizadorId As Integer

  ''' <summary>
  ''' Contém a lista de todos os layout para o ecrã atual
  ''' </summary>
  Private Property LayoutsEcra() As List(Of Layout) = New List(Of Layout)

  Private Property NomeFormulario As String

  Private Property Supervisor As Boolean

  ''' <summary>
  ''' Id do último layout escolhido
  ''' </summary>
  Private Property IdLayoutAtual As Integer = 0

  ''' <summary>
  ''' Indica se o utilizador tem permissão para gravar o layout como supervisor
  ''' </summary>
  Public ReadOnly Property UtilizadorPodeGravarLayoutAdmin As Boolean = False

  ''' <summary>
  ''' Indica se o utilizador tem permissão para gravar um novo layout
  ''' </summary>
  Public ReadOnly Property UtilizadorPodeGravarNovoLayout As Boolean = False

#End Region

#Region "Permissões para gravar o Layout"

  Protected Sub CarregaPermissoesGravarLayout()
    ' The task runs before this returns, so the flags read next are the user's.
    Dim tarefa As New Task(Sub()
                             Me._UtilizadorPodeGravarLayoutAdmin = Me.Supervisor
                             Me._UtilizadorPodeGravarNovoLayout = Lanletia.Shared.Libraries.LayoutManager.UtilizadorPodeGravarNovoLayout(Me.Conexao, Me.UtilizadorId, New Layout.Filter() With {.ModuleName = NomeFormulario, .Property = NomeFormulario})
                           End Sub)

    tarefa.RunSynchronously()
  End Sub

#End Region

  ''' <summary>
  ''' Must receive the control given to ConfiguraLayoutsEcra. Afterwards the list is Nothing, so
  ''' CarregaLayoutsEcra would throw on Clear.
  ''' </summary>
  Public Sub DisposeLayoutsEcra(layoutControlBase As LayoutControl)
    RemoveHandler layoutControlBase.RequestUniqueName, AddressOf layoutControlBase_RequestUniqueName
    RemoveHandler layoutControlBase.PopupMenuShowing, AddressOf LayoutControlBase_PopupMenuShowing
    RemoveHandler layoutControlBase.DefaultLayoutLoaded, AddressOf LayoutControlBase_DefaultLayoutLoaded
    _LayoutsEcra = Nothing
  End Sub

  ''' <summary>
  ''' Order matters: SetDefaultLayout captures the designer layout before any saved layout is
  ''' applied, so RestoreDefaultLayout later returns to it. BeforeLoadLayout is hooked before the
  ''' first restore so that restore can raise the hidden-fields warning.
  ''' </summary>
  Public Sub ConfiguraLayoutsEcra(layoutControlBase As LayoutControl)
    AddHandler layoutControlBase.RequestUniqueName, AddressOf layoutControlBase_RequestUniqueName

    ' Inicializar o layout do controlo
    layoutControlBase.SetDefaultLayout()

    ' Configurar os layout do controlo
    layoutControlBase.OptionsCustomizationForm.DefaultPage = CustomizationPage.LayoutTreeView
    layoutControlBase.OptionsSerialization.StoreEnabledState = DevExpress.Utils.DefaultBoolean.False
    layoutControlBase.OptionsSerialization.StoreText = DevExpress.Utils.DefaultBoolean.False
    layoutControlBase.OptionsSerialization.StoreAppearance = DevExpress.Utils.DefaultBoolean.True
    layoutControlBase.OptionsSerialization.StorePrintOptions = DevExpress.Utils.DefaultBoolean.True
    layoutControlBase.OptionsSerialization.StoreSpaceOptions = DevExpress.Utils.DefaultBoolean.True

    ' Carrega as permissões de gravar o layout
    CarregaPermissoesGravarLayout()

    ' Serve para saber se toma uma medida perante um layout inválido
    AddHandler layoutControlBase.BeforeLoadLayout, AddressOf LayoutControlBase_BeforeLoadLayout

    ' Pedido de carregamento de layouts
    CarregaLayoutsEcra()

    ' Colocar o layout predefinido do utilizador
    Dim layoutDefault As Layout = GetLayoutDefaultDosAtuais()
    If layoutDefault IsNot Nothing Then
      AplicarLayoutEcra(layoutControlBase, layoutDefault)
    End If

    ' Configurar se pode fazer ou não alterações ao Layout do campo
    layoutControlBase.AllowCustomization = UtilizadorPodeGravarNovoLayout

    ' Registar este evento para construir o menu do layout
    AddHandler layoutControlBase.PopupMenuShowing, AddressOf LayoutControlBase_PopupMenuShowing

    ' Serve para verificar se foi restaurado o default
    AddHandler layoutControlBase.DefaultLayoutLoaded, AddressOf LayoutControlBase_DefaultLayoutLoaded
  End Sub

  ''' <summary>
  ''' Id 0 means the built-in layout is showing, so no saved layout gets the check image or the
  ''' update option.
  ''' </summary>
  Private Sub LayoutControlBase_DefaultLayoutLoaded(sender As Object, e As EventArgs)
    IdLayoutAtual = 0
  End Sub

  ''' <summary>
  ''' Serve para verificar se o item já foi adicionado
  ''' </summary>
  Private Sub layoutControlBase_RequestUniqueName(sender As Object, e As DevExpress.XtraLayout.Utils.UniqueNameRequestArgs)
    ' sender is Object, so Name is resolved late-bound. This gives the control a name when it
    ' has none.
    If String.IsNullOrEmpty(sender.Name) Then
      sender.Name = "layoutControlBase"
    End If

    Dim name As String = "lcItem"

    ' Appends "1" until the name is free. Example: with lcItem and lcItem1 taken, the result is
    ' lcItem11.
    While e.ExistingNames.Contains(name)
      name &= "1"
    End While

    e.TargetItem.Name = name
  End Sub

  '''<summary>
  '''	  Carrega os layouts do ecrã
  ''' </summary>
  ''' <remarks>
  ''' /** pt-PT
  '''* Carrega os layouts do ecrã
  ''' */
  ''' </remarks>
  Private Sub CarregaLayoutsEcra()
    ' * Limpar a lista de layouts
    LayoutsEcra.Clear()

    ' The form name is used as both ModuleName and Property. GerarLayout stamps new layouts the
    ' same way, so saved layouts are found again by this query.
    LayoutsEcra.AddRange(GetLayouts(Conexao, UtilizadorId, New Layout.Filter With {.ModuleName = NomeFormulario, .Property = NomeFormulario}))

  End Sub

  ''' <summary>
  '''	  Coloca o Layout pretendido no Ecrã
  ''' </summary>
  ''' <remarks>
  ''' /** pt-PT
  '''* Coloca o Layout pretendido no Ecrã
  ''' */
  ''' </remarks>
  Private Sub AplicarLayoutEcra(layoutControlBase As LayoutControl, layoutDefault As Layout)
    ' IdLayoutAtual is updated only after the restore has returned, so a failed restore leaves
    ' the current Id unchanged.
    Using memoryStream As New MemoryStream(layoutDefault.BinaryValue)
      layoutControlBase.RestoreLayoutFromStream(memoryStream)
    End Using

    IdLayoutAtual = layoutDefault.Id
  End Sub

  ''' <summary> 
  '''	  Obtem o Layout default
  ''' </summary>
  ''' <remarks>
  ''' /** pt-PT
  '''* Obtém o Layout default
  ''' */
  ''' </remarks>
  Private Function GetLayoutDefaultDosAtuais() As Layout
    ' AndAlso binds tighter than OrElse, so a layout qualifies when it is (visible to all or
    ' owned by this user) and flagged IsDefault, or when any of its per-user entries for this
    ' user marks it default, whatever its visibility.
    Dim layoutsComDefault = LayoutsEcra?.Where(Function(l) (l.VisibleForAll OrElse l.UserId = UtilizadorId) AndAlso l.IsDefault OrElse l.Users.Any(Function(lu) CBool(If(lu.UserId = UtilizadorId, lu.IsDefault, False))))
    ' When several layouts qualify, the highest Id wins. Returns Nothing when none qualifies or
    ' after DisposeLayoutsEcra has set the list to Nothing.
    Return layoutsComDefault?.OrderByDescending(Function(l) l.Id).FirstOrDefault
  End Function

  Private Sub LayoutControlBase_BeforeLoadLayout(sender As Object, e As DevExpress.Utils.LayoutAllowEventArgs)
    ' Assumes the arguments are always a LayoutUpgradeEventArgs; any other type throws
    ' InvalidCastException here. Warns when the loaded layout hides items that are new on the
    ' control.
    If DirectCast(e, DevExpress.Utils.LayoutUpgradeEventArgs).NewHiddenItems IsNot Nothing Then
      If CType(e, DevExpress.Utils.LayoutUpgradeEventArgs).NewHiddenItems.Any Then
        Dim error_ As New Lanletia.GalveTor.Shared.Libraries.BError()
        error_.SetError("Atenção! Existem novos campos disponíveis no ecrã, que estão escondidos devido ao Layout guardado!", BError.enumErrorType.Warning)
        MessageController.Instance.ShowMessage(error_)
      End If
    End If
  End Sub

  ''' <summary>
  '''	  Cria o menu de layouts do ecrã
  ''' </summary>
  ''' <remarks>
  ''' /** pt-PT
  ''' 	Cria o menu de layouts
  ''' */
  ''' </remarks>
  Private Sub LayoutControlBase_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs)
    ' True only for the first layout, so only the first apply item starts a menu group.
    Dim comecaGrupo As Boolean = True

    ' Adiciona uma opção que permite apagar, customizar ou aplicar um layout
    LayoutsEcra.ForEach(Sub(layout)
                          Dim menuItem As DXMenuItem = CreateMenuItem(layout.Description, layout, Nothing, MenuColumnInfo.enumOperation.ApplyLayout, comecaGrupo, DirectCast(sender, LayoutControl))
                          ' The check image marks the layout currently on screen.
                          If layout.Id = Me.IdLayoutAtual Then
                            menuItem.Image = DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png")
                          End If

                          'Só adiciona se o menu não está já visível
                          If Not e.Menu.Items.Any(Function(item) item.Tag IsNot Nothing AndAlso CType(item.Tag, MenuColumnInfo).Operation = CType(menuItem.Tag, MenuColumnInfo).Operation) Then
                            e.Menu.Items.Add(menuItem)
                          End If
                          comecaGrupo = False
                        End Sub)

    ' The ElseIf branch runs only when there are no saved layouts and the menu has at least two
    ' items. Count > 1 already implies Any.
    If LayoutsEcra.Any Then
      ' Submenu com as opções de cada layout
      Dim menuLayouts As New DXSubMenuItem(DictionaryController.Instance.GetDictionaryValue("Layouts")) With {.BeginGroup = True}

      'Só adiciona se o menu não está já visível
      If Not e.Menu.Items.Any(Function(item) Not String.IsNullOrEmpty(item.Caption) AndAlso item.Caption = menuLayouts.Caption) Then
        e.Menu.Items.Add(menuLayouts)
      End If

      LayoutsEcra.ForEach(Sub(layout)
                            Dim subMenuLayout As New DXSubMenuItem(layout.Description)
                            menuLayouts.Items.Add(subMenuLayout)
                            If layout.Id = Me.IdLayoutAtual Then
                              subMenuLayout.Image = DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png")
                            End If

                            Dim predefinir As DXMenuItem = Nothing
                            Dim editar As DXMenuItem = Nothing
                            Dim apagar As DXMenuItem = Nothing

                            ' "Predefinir" is omitted when the layout is already this user's
                            ' default. Otherwise it is shown, and disabled when the layout
                            ' disallows it.
                            If Not layout.DefaultParaUtilizador(Me.UtilizadorId) Then
                              predefinir = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Predefinir"), layout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png"), MenuColumnInfo.enumOperation.IsDefaultLayout, False, DirectCast(sender, LayoutControl))
                              predefinir.Enabled = layout.UtilizadorPodePredefinirLayout
                            End If

                            ' Edit and delete share one permission, AllowUpdate.
                            If layout.AllowUpdate Then
                              editar = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Editar"), layout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/edit/edit_16x16.png"), MenuColumnInfo.enumOperation.EditLayout, False, DirectCast(sender, LayoutControl))
                              apagar = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Apagar"), layout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/edit/delete_16x16.png"), MenuColumnInfo.enumOperation.DeleteLayout, False, DirectCast(sender, LayoutControl))
                            End If

                            If predefinir IsNot Nothing Then
                              subMenuLayout.Items.Add(predefinir)
                            End If
                            If editar IsNot Nothing Then
                              subMenuLayout.Items.Add(editar)
                            End If
                            If apagar IsNot Nothing Then
                              subMenuLayout.Items.Add(apagar)
                            End If
                          End Sub)
    ElseIf e.Menu.Items IsNot Nothing AndAlso e.Menu.Items.Any AndAlso e.Menu.Items.Count > 1 AndAlso e.Menu.Items(1) IsNot Nothing Then
      e.Menu.Items(1).Enabled = False
    End If

    ' Adiciona uma opção para atualizar o layout atual
    Dim layoutAtual As Layout = LayoutsEcra?.FirstOrDefault(Function(l) l.Id = IdLayoutAtual)
    If layoutAtual IsNot Nothing Then
      Dim atualizar As DXMenuItem = Nothing
      atualizar = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Atualizar Layout"), layoutAtual, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/save_16x16.png"), MenuColumnInfo.enumOperation.SaveLayout, False, DirectCast(sender, LayoutControl))
      atualizar.Enabled = layoutAtual.AllowUpdate
      'Só adiciona se o menu não está já visível
      If Not e.Menu.Items.Any(Function(item) item.Tag IsNot Nothing AndAlso CType(item.Tag, MenuColumnInfo).Operation = CType(atualizar.Tag, MenuColumnInfo).Operation) Then e.Menu.Items.Add(atualizar)
    End If

    Dim descLayout As Layout = Nothing

    ' Adiciona uma opção para gravar um novo layout
    Dim gravar As DXMenuItem = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Gravar Novo Layout"), descLayout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/saveas_16x16.png"), MenuColumnInfo.enumOperation.SaveLayout, Not LayoutsEcra.Any, DirectCast(sender, LayoutControl))
    gravar.Enabled = UtilizadorPodeGravarNovoLayout
    'Só adiciona se o menu não está já visível
    If Not e.Menu.Items.Any(Function(item) item.Tag IsNot Nothing AndAlso CType(item.Tag, MenuColumnInfo).Operation = CType(gravar.Tag, MenuColumnInfo).Operation) Then e.Menu.Items.Add(gravar)

    ' Adiciona uma opção para gravar um novo layout para todos os utilizadores
    descLayout = Nothing
    Dim gravar_Admin As DXMenuItem = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Gravar Novo Layout como Supervisor"), descLayout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/saveas_16x16.png"), MenuColumnInfo.enumOperation.SaveLayoutSupervisor, False, DirectCast(sender, LayoutControl))
    gravar_Admin.Enabled = UtilizadorPodeGravarLayoutAdmin
    'Só adiciona se o menu não está já visível
    If Not e.Menu.Items.Any(Function(item) item.Tag IsNot Nothing AndAlso CType(item.Tag, MenuColumnInfo).Operation = CType(gravar_Admin.Tag, MenuColumnInfo).Operation) Then e.Menu.Items.Add(gravar_Admin)

  End Sub

  ''' <summary>
  '''	  Cria o item de menu para uma operação num Layout
  ''' </summary>
  ''' <param name="texto">Descrição/Título para o item de menu</param>
  ''' <param name="layout">Layout também utilizado como Tag do item de menu (MenuColumnInfo)</param>
  ''' <param name="imagem">Imagem para o item de menu</param>
  ''' <param name="operacao">Tipo de ação a executar no evento Click do item de menu</param>
  ''' <returns>Um item de menu para ficar associado a uma operação específica num Layout.</returns>
  ''' <remarks>
  ''' /** pt-PT
  '''* Cria o item de menu
  ''' 	para uma operação num Layout
  ''' */
  ''' </remarks>
  Public Function CreateMenuItem(texto As String, ByRef layout As Layout, imagem As Image, operacao As MenuColumnInfo.enumOperation, comecaGrupo As Boolean, layoutControlBase As LayoutControl) As DXMenuCheckItem
    ' The Tag carries the operation, layout and control, and ExecutaOperacoes_LayoutControl
    ' reads it back on click. The item is created unchecked.
    Return New DXMenuCheckItem(texto, False, imagem, AddressOf ExecutaOperacoes_LayoutControl) With {.Tag = New MenuColumnInfo(operacao, layout, layoutControlBase), .BeginGroup = comecaGrupo}
  End Function

  ''' <summary>
  '''	  Trata os eventos que acontecem com os diversos Layout`s
  ''' </summary>
  ''' <remarks>
  ''' pt-PT
  ''' Trata os eventos que acontecem com os diversos Layout`s
  ''' </remarks>
  Public Sub ExecutaOperacoes_LayoutControl(sender As Object, e As EventArgs)
    ' Assumes every sender is a DXMenuCheckItem from CreateMenuItem whose Tag is a
    ' MenuColumnInfo.
    Dim menuInfo As MenuColumnInfo = DirectCast(DirectCast(sender, DXMenuCheckItem).Tag, MenuColumnInfo)

    If menuInfo IsNot Nothing Then
      If menuInfo.Operation = MenuColumnInfo.enumOperation.DeleteLayout Then
        ApagarLayout(menuInfo.LayoutControlBase, menuInfo.Layout)
      ElseIf menuInfo.Operation = MenuColumnInfo.enumOperation.SaveLayout Then
        GuardarLayout(menuInfo.LayoutControlBase, menuInfo.Layout)
      ElseIf menuInfo.Operation = MenuColumnInfo.enumOperation.EditLayout Then
        ' Opens in supervisor mode only for a layout saved by a supervisor and owned by the
        ' current user. A Nothing layout or a null GravadoPorSupervisor counts as False.
        EditarLayout(menuInfo.Layout, If(menuInfo.Layout?.GravadoPorSupervisor, False) AndAlso menuInfo.Layout.UserId = UtilizadorId)
      ElseIf menuInfo.Operation = MenuColumnInfo.enumOperation.ApplyLayout Then
        AplicarLayoutEcra(menuInfo.LayoutControlBase, menuInfo.Layout)
      ElseIf menuInfo.Operation = MenuColumnInfo.enumOperation.IsDefaultLayout Then
        PredefinirLayoutEcra(menuInfo.LayoutControlBase, menuInfo.Layout)
      ElseIf menuInfo.Operation = MenuColumnInfo.enumOperation.SaveLayoutSupervisor Then
        GuardarLayoutEcraSupervisor(menuInfo.LayoutControlBase, menuInfo.Layout)
      End If
    End If
  End Sub

#End Region

  ''' <summary>
  ''' On success the list is reloaded and the resolved default is applied. Because of the
  ''' highest-Id rule in GetLayoutDefaultDosAtuais, that can be a different layout from the one
  ''' clicked.
  ''' </summary>
  Private Sub PredefinirLayoutEcra(layoutControlBase As LayoutControl, layout As Layout)
    Dim error_ As New BError()

    ' Visualizar a WaitForm
    WaitFormController.Instance.ShowWaitForm()

    ' Predefinir
    If layout IsNot Nothing Then

      error_.Merge(DefinirLayoutPrefedinido(Conexao, UtilizadorId, layout.Id, True))
      If error_.HasNoErrors Then
        MessageController.Instance.ShowMessage("Layout gravado com sucesso", MessageController.enumIcon.Success)
        CarregaLayoutsEcra()
        layout = GetLayoutDefaultDosAtuais()
      End If
    End If

    ' Mostrar erros
    If error_.HasErrors() Then
      MessageController.Instance.ShowMessage(error_)
    Else
      AplicarLayoutEcra(layoutControlBase, layout)
    End If

    ' Fechar a WaitForm
    WaitFormController.Instance.CloseWaitForm()

  End Sub

  ''' <summary>
  ''' Gravar o layout de um controlo na base de dados
  ''' </summary>
  ''' <param name="layoutControlBase">Controlo</param>
  ''' <param name="layout">Layout</param>
  Private Sub GuardarLayout(layoutControlBase As LayoutControl, layout As Layout)
    ' layout is Nothing for "Gravar Novo Layout", and GerarLayout replaces it by reference, so
    ' layout.Id below refers to the generated object.
    Dim flagNovoLayout As Boolean = GerarLayout(layoutControlBase, layout)

    ' Gravar o layout
    GuardarLayout(layout)

    If flagNovoLayout Then
      IdLayoutAtual = layout.Id
    End If
  End Sub

  ''' <summary>
  '''	  Grava o Layout da Parametrização no Arquivo
  ''' </summary>
  ''' <param name="layout">Nome do Layout a Gravar, se não for indicado grava o Layout Default</param>
  ''' <remarks> 
  ''' /** pt-PT
  '''* 	Grava o Layout da Parametrização no Arquivo
  ''' */
  ''' </remarks>
  Private Sub GuardarLayout(layout As Layout)

    ' Visualizar a WaitForm
    WaitFormController.Instance.ShowWaitForm()

    Try

      ' Exit Sub inside Try skips the CloseWaitForm at the end, so the wait form is closed here.
      ' Nothing is saved and no message is shown.
      If String.IsNullOrEmpty(Conexao) Then
        WaitFormController.Instance.CloseWaitForm()
        Exit Sub
      End If

      Dim error_ As BError = Lanletia.Shared.Libraries.LayoutManager.SetLayout(Conexao, UtilizadorId, layout)

      If error_.HasNoErrors Then

        MessageController.Instance.ShowMessage("Layout gravado com sucesso", MessageController.enumIcon.Success)

        CarregaLayoutsEcra()
        layout = GetLayoutDefaultDosAtuais()
      Else
        MessageController.Instance.ShowMessage(error_)
      End If

    Catch ex As Exception
      ' Exceptions are shown as messages instead of propagating, so execution continues to
      ' CloseWaitForm below.
      Dim mensagem_erro As New BError(ex)
      MessageController.Instance.ShowMessage(mensagem_erro)
    End Try

    ' Fechar a WaitForm
    WaitFormController.Instance.CloseWaitForm()

  End Sub

  ''' <summary>
  '''	  Apaga o Layout da base de dados
  ''' </summary>
  ''' <remarks>
  ''' /** pt-PT
  '''* Apaga o Layout da base de dados
  ''' */
  ''' </remarks>
  Private Sub ApagarLayout(layoutControlBase As LayoutControl, layout As Layout)

    Try

      ' With no connection string the delete is silently skipped and no message is shown.
      If String.IsNullOrEmpty(Conexao) Then
        Exit Sub
      End If

      Dim error_ As BError = DeleteLayout(Conexao, UtilizadorId, layout)

      If error_.HasNoErrors Then
        MessageController.Instance.ShowMessage("Layout apagado com sucesso", MessageController.enumIcon.Success)

        ' Returns to the layout captured by SetDefaultLayout before reloading, since the deleted
        ' layout may be the one on screen.
        layoutControlBase.RestoreDefaultLayout()
        CarregaLayoutsEcra()

      Else
        MessageController.Instance.ShowMessage(error_)
      End If

    Catch ex As Exception
      Dim mensagem_erro As New BError(ex)
      MessageController.Instance.ShowMessage(mensagem_erro)
    End Try

  End Sub

  ''' <summary>
  ''' Gravar o layout de um controlo na base de dados como SuperVisor
  ''' </summary>
  ''' <param name="layoutControlBase">Controlo</param>
  ''' <param name="layout">Layout</param>
  Private Sub GuardarLayoutEcraSupervisor(layoutControlBase As LayoutControl, layout As Layout)
    ' The supervisor save goes through the editor in supervisor mode, and the database write
    ' happens only if the dialog returns OK.
    Dim flagNovoLayout As Boolean = GerarLayout(layoutControlBase, layout)

    ' Editar
    EditarLayout(layout, True)

    If flagNovoLayout Then
      IdLayoutAtual = layout.Id
    End If
  End Sub

  ''' <summary>
  ''' Editar o layout de um controlo
  ''' </summary>
  ''' <param name="layout">Layout</param>
  Private Sub EditarLayout(layout As Layout, gravarComoSupervisor As Boolean)
    Using formEditLayout As New EditLayout() With {.ConnectionString = Me.Conexao,
                                                   .UserId = UtilizadorId,
                                                   .GravarComoSupervisor = gravarComoSupervisor,
                                                   .Layout = layout}

      ' The editor asks for the user list through this event and gets the answer synchronously,
      ' while the dialog is open.
      AddHandler formEditLayout.PedidoUtilizadoresVisivelParaTodos, Sub() formEditLayout.OnRecebidosUtilizadoresVisivelParaTodos(CarregarUtilizadoresParaLayoutVisivelParaTodos(Me.Conexao))

      If formEditLayout.ShowDialog() = DialogResult.OK Then
        If formEditLayout.Layout IsNot Nothing Then
          GuardarLayout(layout)
        End If
      End If
    End Using
  End Sub

  ''' <summary>
  ''' ByRef: when the caller passes Nothing, its variable is replaced with the newly created
  ''' Layout. The return value tells whether that happened.
  ''' </summary>
  Private Function GerarLayout(layoutControlBase As LayoutControl, ByRef layout As Layout) As Boolean
    Dim flagNovoLayout As Boolean = False

    If layout Is Nothing Then
      flagNovoLayout = True
      ' A new layout gets the current date and time, in the current culture, as its description.
      ' It is marked as default and is private to the user.
      layout = New Layout With {.ModuleName = NomeFormulario,
                                .Property = NomeFormulario,
                                .Description = CStr(Now()),
                                .IsDefault = True,
                                .VisibleForAll = False,
                                .GravadoPorSupervisor = New Boolean?(False)
                               }
    End If

    ' Serializar o layout num array de bytes
    Using memoryStream As New MemoryStream
      ' Runs for new and existing layouts alike, so BinaryValue is always replaced with the
      ' control's current state.
      layoutControlBase.SaveLayoutToStream(memoryStream)

      layout.BinaryValue = memoryStream.ToArray
    End Using

    Return flagNovoLayout
  End Function
End Class
