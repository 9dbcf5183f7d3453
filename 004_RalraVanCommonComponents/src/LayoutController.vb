' Saves, lists and reapplies named layouts for one module and property of a user, with each
' layout's state stored as zipped JSON of type T. The constructor loads the layouts from
' LayoutManager. The host subscribes to ApplyLayoutEvent and FillLayoutEvent before calling
' Initialize, which may apply the default layout. SetMenu fills a popup menu whose items all route
' through OnIssueMenuItemClick to apply, save, edit, delete or set a default. Each save or delete
' reloads Layouts, so the next SetMenu call shows the change.
Imports System.Drawing
Imports Newtonsoft.Json
Imports Lanletia.Shared.Libraries
Imports Lanletia.GalveTor
Imports Lanletia.GalveTor.Shared.Libraries

Public Class LayoutController(Of T)

    Private ConnectionString As String
    Private UserId As Integer
    Private ModuleName As String
    Private [Property] As String
    ''' <summary>
    ''' Defaults to True. When False, Initialize never applies a default layout.
    ''' </summary>
    Private _ApplyLayoutOnInit As Boolean = True
    Public ReadOnly Property ApplyLayoutOnInit() As Boolean
        Get
            Return _ApplyLayoutOnInit
        End Get
    End Property
    ''' <summary>
    ''' Id of the layout last applied or newly saved. It starts at 0, and SetMenu uses it for the
    ''' check image and the "Atualizar Filtro" entry.
    ''' </summary>
    Private Property CurretLayoutId As Integer = 0
    Private Property Layouts As List(Of LayoutManager.Layout)

    ''' <summary>
    ''' Handlers receive the object deserialized from a layout and must push it onto their UI.
    ''' </summary>
    Public Delegate Sub ApplyLayout(ByVal layout As T)
    ''' <summary>
    ''' ByRef so a handler can assign a new instance; GuardaFiltro serializes whatever the variable
    ''' holds after the event returns.
    ''' </summary>
    Public Delegate Sub FillLayout(ByRef layout As T)

    Public Event ApplyLayoutEvent As ApplyLayout
    Public Event FillLayoutEvent As FillLayout

    Public Sub New(ByVal moduleName As String,
                   ByVal [property] As String,
                   ByVal connectionString As String,
                   ByVal userId As Integer)
        ' Uses applyLayoutOnInit = True.
        Me.New(moduleName, [property], connectionString, userId, True)
    End Sub

    Public Sub New(ByVal moduleName As String,
                   ByVal [property] As String,
                   ByVal connectionString As String,
                   ByVal userId As Integer,
                   ByVal applyLayoutOnInit As Boolean)
        Me.ConnectionString = connectionString
        Me.UserId = userId
        Me.ModuleName = moduleName
        Me.Property = [property]
        Me._ApplyLayoutOnInit = applyLayoutOnInit
        ' Layouts are loaded here, before any handler can be attached, so applying waits for
        ' Initialize.
        CarregaFiltros()
    End Sub

    ''' <summary>
    ''' Call after subscribing to ApplyLayoutEvent; the event raised here reaches only handlers
    ''' already attached.
    ''' </summary>
    Public Sub Initialize(ByVal LoadDefaultLayout As Boolean)
        If LoadDefaultLayout Then
            If Layouts IsNot Nothing AndAlso Layouts.Any() AndAlso ApplyLayoutOnInit Then
                Dim Layout = GetDefaultFromCurrentLayouts()
                If Layout IsNot Nothing Then
                    Me._AplicarFiltro(Layout)
                End If
            End If
        End If
    End Sub

    Private Function GetDefaultFromCurrentLayouts() As LayoutManager.Layout
        ' A layout qualifies if it is marked default and is visible for all or owned by this user,
        ' or if one of its Users entries for this user is marked default. The highest Id wins:
        ' with layout 3 owned and default and layout 7 default through a Users entry, 7 is
        ' returned. The result is Nothing if none match.
        Return Layouts?.Where(Function(l) ((l.VisibleForAll OrElse l.UserId = UserId) AndAlso l.IsDefault) OrElse l.Users.Any(Function(lu) lu.UserId = UserId AndAlso lu.IsDefault))?.OrderByDescending(Function(l) l.Id).FirstOrDefault
    End Function

    Private Sub CarregaFiltros()
        ' Replaces the whole list; menu items built earlier keep references to the objects from
        ' the previous load.
        Layouts = LayoutManager.GetLayouts(ConnectionString, UserId, New LayoutManager.Layout.Filter With {.Property = [Property], .ModuleName = ModuleName})
    End Sub

    Private Sub _AplicarFiltro(ByVal Layout As LayoutManager.Layout)
        ' Reverses GuardaFiltro's storage: unzip BinaryValue to JSON, then deserialize into T
        ' before raising the event.
        RaiseEvent ApplyLayoutEvent(JsonConvert.DeserializeObject(Of T)(BUtils.Unzip(Layout.BinaryValue)))
        ' Set only after the event returns, so an exception in a handler leaves the previous
        ' current Id.
        CurretLayoutId = Layout.Id
    End Sub

    Private Sub EditarFiltro(ByVal Layout As LayoutManager.Layout)
        Using EditLayoutForm As New EditLayout With {
                .ConnectionString = Me.ConnectionString,
                .UserId = Me.UserId,
                .Layout = Layout}
            ' The form raises PedidoUtilizadoresVisivelParaTodos to request the user list; the
            ' handler loads it and hands it back through OnRecebidosUtilizadoresVisivelParaTodos.
            AddHandler EditLayoutForm.PedidoUtilizadoresVisivelParaTodos, Sub() EditLayoutForm.OnRecebidosUtilizadoresVisivelParaTodos(LayoutManager.CarregarUtilizadoresParaLayoutVisivelParaTodos(Me.ConnectionString))

            If EditLayoutForm.ShowDialog() = DialogResult.OK AndAlso EditLayoutForm.Layout IsNot Nothing Then
                ' Saves the Layout argument, the same object that was assigned to the form.
                SetLayout(Layout)
            End If
        End Using
    End Sub

    Private Sub GuardaFiltro(ByVal Layout As LayoutManager.Layout)
        Dim IsNewLayout As Boolean = False
        ' A Nothing layout comes from the "Gravar Novo Filtro" item and builds a new private,
        ' non-default layout described by the current date and time.
        If Layout Is Nothing Then
            IsNewLayout = True
            Layout = New LayoutManager.Layout With {
                .Description = Now,
                .ModuleName = ModuleName,
                .Property = [Property],
                .IsDefault = False,
                .VisibleForAll = False}
        End If

        Dim LayoutObject As T
        ' If no handler is attached, LayoutObject stays Nothing and that value is serialized.
        RaiseEvent FillLayoutEvent(LayoutObject)

        Layout.BinaryValue = BUtils.Zip(JsonConvert.SerializeObject(LayoutObject))

        ' Runs the save, message and reload steps shared with edit and default.
        SetLayout(Layout)

        If IsNewLayout Then
            ' The new layout becomes current with the Id it holds after SetLayout returns. An
            ' update of an existing layout leaves the current Id as it was.
            CurretLayoutId = Layout.Id
        End If
    End Sub

    Private Sub PredefinirFiltro(ByVal Layout As LayoutManager.Layout)
        ' Changes the in-memory object before the save, then applies it so it also becomes
        ' current.
        Layout.IsDefault = True
        SetLayout(Layout)
        _AplicarFiltro(Layout)
    End Sub

    Private Sub SetLayout(ByVal Layout As LayoutManager.Layout)
        ' Success or failure is shown to the user in both cases. The list is reloaded after either
        ' outcome.
        Dim BError = LayoutManager.SetLayout(ConnectionString, UserId, Layout)
        If BError.HasNoErrors Then
            MessageController.Instance.ShowMessage("Filtro gravado com sucesso", MessageController.enumIcon.Success)
        Else
            MessageController.Instance.ShowMessage(BError)
        End If
        CarregaFiltros()
    End Sub

    Private Sub ApagaFiltro(ByVal Layout As LayoutManager.Layout)
        'Se não exitir a connactionString não houve nenhum erro preverível ao carregar filtros
        If Not String.IsNullOrEmpty(ConnectionString) Then
            ' Reports its result and reloads the list the same way SetLayout does.
            Dim BError = LayoutManager.DeleteLayout(ConnectionString, UserId, Layout)
            If BError.HasNoErrors Then
                MessageController.Instance.ShowMessage("Filtro apagado com sucesso", MessageController.enumIcon.Success)
            Else
                MessageController.Instance.ShowMessage(BError)
            End If
            CarregaFiltros()
        End If
    End Sub

    Public Sub SetMenu(ByVal menu As DevExpress.Utils.Menu.DXPopupMenu)
        'Aplicar layouts
        If Layouts.Any Then
            If Layouts.Count > 0 Then
                ' The first layout item starts a separator group only if the menu already has
                ' items. canBeginGroup is then cleared so the rest stay in that group.
                Dim canBeginGroup = menu.Items.Any
                Layouts.ForEach(Sub(Layout)
                                    Dim item = Me.CreateMenuItem(Layout.Description, Layout, Nothing, MenuColumnInfo.enumOperation.ApplyLayout, canBeginGroup)
                                    If Layout.Id = CurretLayoutId Then item.Image = DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png")
                                    menu.Items.Add(item)
                                    canBeginGroup = False
                                End Sub)
            End If

            ' "Filtros" holds one submenu per layout. Layouts without AllowUpdate get an empty
            ' submenu.
            Dim menuGerirFiltro = CreateMenuSubItem(DictionaryController.Instance.GetDictionaryValue("Filtros"), True)
            menu.Items.Add(menuGerirFiltro)
            Layouts.ForEach(Sub(Layout)
                                Dim apagarEditarItem = CreateMenuSubItem(Layout.Description, False)
                                menuGerirFiltro.Items.Add(apagarEditarItem)

                                If Layout.Id = CurretLayoutId Then apagarEditarItem.Image = DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png")

                                Dim preDefinidoItem As DevExpress.Utils.Menu.DXMenuItem = Nothing
                                Dim editItem As DevExpress.Utils.Menu.DXMenuItem = Nothing
                                Dim apagarItem As DevExpress.Utils.Menu.DXMenuItem = Nothing

                                If Layout.AllowUpdate Then
                                    If Not Layout.IsDefault Then
                                        ' Offered only for layouts not already default. The add at
                                        ' the matching check below skips the Nothing item.
                                        preDefinidoItem = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Predefinir"), Layout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png"), MenuColumnInfo.enumOperation.IsDefaultLayout, False)
                                    End If

                                    editItem = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Editar"), Layout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/edit/edit_16x16.png"), MenuColumnInfo.enumOperation.EditLayout, False)
                                    apagarItem = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Apagar"), Layout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/edit/delete_16x16.png"), MenuColumnInfo.enumOperation.DeleteLayout, False)

                                    If Not Layout.IsDefault Then apagarEditarItem.Items.Add(preDefinidoItem)
                                    apagarEditarItem.Items.Add(editItem)
                                    apagarEditarItem.Items.Add(apagarItem)
                                End If

                            End Sub)
        End If


        'Gravar layout
        If Layouts.Any(Function(l) l.Id = CurretLayoutId And l.AllowUpdate) Then
            Dim currentLayout = Layouts.First(Function(l) l.Id = CurretLayoutId)
            menu.Items.Add(Me.CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Atualizar Filtro"), currentLayout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/save_16x16.png"), MenuColumnInfo.enumOperation.SaveLayout, False))
        End If
        ' Always added. Its Nothing layout makes GuardaFiltro create a new layout.
        menu.Items.Add(Me.CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Gravar Novo Filtro"), Nothing, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/saveas_16x16.png"), MenuColumnInfo.enumOperation.SaveLayout, False))
    End Sub

    Private Function CreateMenuItem(ByVal Caption As String,
                                      ByRef Layout As LayoutManager.Layout,
                                      ByVal Image As Image,
                                      ByVal Operation As MenuColumnInfo.enumOperation,
                                      ByVal BeginGroup As Boolean) As DevExpress.Utils.Menu.DXMenuCheckItem

        ' The Tag pairs the operation with its layout, so one shared click handler can dispatch
        ' every item.
        Return New DevExpress.Utils.Menu.DXMenuCheckItem(Caption, False, Image, AddressOf OnIssueMenuItemClick) With {
            .Tag = New MenuColumnInfo(Operation, Layout),
            .BeginGroup = BeginGroup
        }

    End Function

    Private Function CreateMenuSubItem(ByVal Caption As String, ByVal BeginGroup As Boolean) As DevExpress.Utils.Menu.DXSubMenuItem
        Return New DevExpress.Utils.Menu.DXSubMenuItem(Caption) With {.BeginGroup = BeginGroup}
    End Function

    ''' <summary>
    ''' Click payload stored in each menu item's Tag.
    ''' </summary>
    Public Class MenuColumnInfo
        Public Enum enumOperation
            ExportExcel = 1
            SaveLayout = 2
            DeleteLayout = 3
            EditLayout = 4
            ApplyLayout = 5
            IsDefaultLayout = 6
        End Enum

        Public Operation As enumOperation
        Public Layout As LayoutManager.Layout

        Public Sub New(Operation As enumOperation, Layout As LayoutManager.Layout)
            Me.Operation = Operation
            Me.Layout = Layout
        End Sub
    End Class

    Private Sub OnIssueMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Throws if the sender is not a DXMenuCheckItem; items from CreateMenuSubItem have no
        ' click handler.
        Dim Info As MenuColumnInfo = CType(CType(sender, DevExpress.Utils.Menu.DXMenuCheckItem).Tag, MenuColumnInfo)
        If Info IsNot Nothing Then
            ' Each operation maps to one private handler. Layout is Nothing only for "Gravar Novo
            ' Filtro".
            If Info.Operation = MenuColumnInfo.enumOperation.DeleteLayout Then
                ApagaFiltro(Info.Layout)
            ElseIf Info.Operation = MenuColumnInfo.enumOperation.SaveLayout Then
                GuardaFiltro(Info.Layout)
            ElseIf Info.Operation = MenuColumnInfo.enumOperation.EditLayout Then
                EditarFiltro(Info.Layout)
            ElseIf Info.Operation = MenuColumnInfo.enumOperation.ApplyLayout Then
                _AplicarFiltro(Info.Layout)
            ElseIf Info.Operation = MenuColumnInfo.enumOperation.IsDefaultLayout Then
                PredefinirFiltro(Info.Layout)
            End If
        End If
    End Sub
End Class
