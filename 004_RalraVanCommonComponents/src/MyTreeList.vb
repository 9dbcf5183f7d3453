' A DevExpress tree list that stores, restores and manages each user's column layouts through
' LayoutManager, and re-runs a recursive node filter whenever a column filter changes.
' AtivaConfiguracaoLayouts must be called first. It sets the connection, entry key and user, loads
' the layouts, applies the user's default one, filters the nodes, starts loading the save
' permissions, and only then turns on the layout part of the context menu. The popup handler
' builds menu items whose Tag is a MenuColumnInfo, and OnIssueMenuItemClick dispatches on that
' operation to save, apply, edit, delete, set as default or save as supervisor. Every write goes
' through SetLayout, which reloads the list and the permissions, while CurretLayoutId tracks the
' layout last applied or newly created.
Imports System.IO
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Menu
Imports DevExpress.XtraTreeList.Nodes.Operations
Imports System.Threading.Tasks
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.XtraGrid
Imports Lanletia.Shared.Libraries.LayoutManager
Imports Lanletia.Shared.Libraries

Public Class MyTreeList
    Inherits TreeList
    Implements RalraVan.CommonComponents.IAControl

#Region "Variáveis Layout"
    ''' <summary>
    ''' Layouts for this control, filtered by _LayoutName and EntradaId. It is Nothing until
    ''' LoadLayouts runs, and it is reloaded after each set or delete.
    ''' </summary>
    Private Property Layouts As List(Of Layout)
    ''' <summary>
    ''' Stays Nothing until AtivaConfiguracaoLayouts finishes. The popup handler adds layout items
    ''' only once it is True, and MenuLayoutManager reports Nothing as False.
    ''' </summary>
    Private _MenuLayoutManager As Boolean? = Nothing
    ''' <summary>
    ''' Set to the control Name plus "_Layout", so a control named "tlArtigos" stores under
    ''' "tlArtigos_Layout". This keeps the layouts of several controls in the same entry apart.
    ''' </summary>
    Dim _LayoutName As String = String.Empty
#End Region

#Region "Propriedades"
    Private Property _State As Boolean = True

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property State As Boolean Implements IAControl.State
        Get
            Return _State
        End Get
        Set(ByVal value As Boolean)
            _State = value
            ' Setting State also shows or hides the row indicator through ShowIndicator.
            ShowIndicator = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Value As Object Implements IAControl.Value
        Get
            Return DataSource
        End Get
        Set(ByVal value As Object)
            DataSource = value

            ' Assigning Value replaces DataSource and forces the tree to re-read it at once.
            RefreshDataSource()
        End Set
    End Property
#End Region

#Region "Menu Layout Manager"
    <DefaultValue(False), Browsable(False)>
    ReadOnly Property MenuLayoutManager As Boolean
        Get
            Return _MenuLayoutManager.GetValueOrDefault()
        End Get
    End Property
#End Region

#Region "Layouts"
    ''' <summary>
    ''' Ativa a Configuração de Layouts
    ''' </summary>
    ''' <param name="conexao">Connection String</param>
    ''' <param name="parEntrada">String (Entrada) ou Integer (IdEntrada)</param>
    ''' <param name="idUtilizador">Id do Utilizador</param>
    Public Sub AtivaConfiguracaoLayouts(conexao As String, idModulo As String, parEntrada As String, idUtilizador As Integer)

        ' Joins module and entry with an underscore: idModulo "M1" and parEntrada "Clientes" give
        ' "M1_Clientes". A null or empty parEntrada leaves idModulo alone.
        AtivaConfiguracaoLayouts(conexao, If(Not String.IsNullOrEmpty(parEntrada), $"{idModulo}_{parEntrada}", idModulo.ToString), idUtilizador)

    End Sub

    ''' <summary>
    ''' The properties must be set before LoadLayouts, because it and the permission check read
    ''' StConnection, EntradaId, UtilizadorId and _LayoutName.
    ''' </summary>
    Private Sub AtivaConfiguracaoLayouts(conexao As String, idEntradaMenu As String, idUtilizador As Integer)

        'Inicializar Propriedades
        StConnection = conexao
        EntradaId = idEntradaMenu
        UtilizadorId = idUtilizador

        'Nome do Layout
        _LayoutName = $"{Name}_Layout"

        'Carrega Layouts
        LoadLayouts()

        'Aplica o Layout Default Existente
        If Layouts IsNot Nothing AndAlso Layouts.Any Then
            ' An empty or missing list skips this, so the tree keeps the layout it was designed
            ' with.
            Dim layoutdefault As Layout = GetDefaultFromCurrentLayouts()

            If layoutdefault IsNot Nothing Then
                AplicarPesquisa(layoutdefault)
            End If
        End If

        'Aplicar Filtro
        ApplyRecursiveFilter()
        ' Permissions load on a background task, so both save flags may still read False for a
        ' moment after this returns.
        CarregaPermissoesGravarLayout()

        ' Set last, so the context menu offers layout actions only after loading has run.
        _MenuLayoutManager = True

    End Sub

    Private Sub LoadLayouts()
        Layouts = LayoutManager.GetLayouts(StConnection, UtilizadorId, New Layout.Filter() With {.Property = _LayoutName, .ModuleName = EntradaId})

    End Sub

    Private Function GetDefaultFromCurrentLayouts() As Layout

        Dim currentLayouts = Layouts

        If currentLayouts Is Nothing Then Return Nothing


        ' Layouts reported as default for this user sort first, and higher Id wins among equals.
        ' With Id 3 default and Id 7 not, 3 is chosen; with neither default, 7 is chosen. An empty
        ' list gives Nothing.
        Return currentLayouts.OrderByDescending(Function(l) If(l.DefaultParaUtilizador(UtilizadorId), 1, 0)).ThenByDescending(Function(l) l.Id).FirstOrDefault

    End Function

    ''' <summary>
    ''' Used after a write so both the list and the permission flags match the stored state.
    ''' </summary>
    Private Sub ForceRefreshLayouts()
        LoadLayouts()
        CarregaPermissoesGravarLayout()
    End Sub

    ''' <summary>
    ''' Set by AtivaConfiguracaoLayouts. While it is empty, GuardarPesquisa, GenerateLayout and
    ''' ApagarPesquisa store or delete nothing.
    ''' </summary>
    Public Property StConnection As String = ""
    Public Property EntradaId As String = ""
    Public Property UtilizadorId As Integer = 0

    Public Sub SaveLayout()
        If Layouts IsNot Nothing Then
            ' Overwrites the current layout only when it is in the loaded list and allows updates.
            ' Otherwise Nothing is passed, so a new layout is created. Nothing happens at all
            ' while Layouts is Nothing.
            If Layouts.Any(Function(l) l.Id = CurretLayoutId And l.AllowUpdate) Then
                GuardarPesquisa(Layouts.First(Function(l) l.Id = CurretLayoutId And l.AllowUpdate))
            Else
                GuardarPesquisa(Nothing)
            End If
        End If
    End Sub

    Private Sub EditarPesquisa(Layout As Layout)
        EditLayout(Layout, False)
    End Sub

    ''' <summary>
    ''' Opens the edit dialog, and its handler supplies the list of users for visible-to-all when
    ''' the dialog asks for it. On OK with a non-null dialog layout, the layout object passed in is
    ''' written through SetLayout, which also reloads the list and permissions.
    ''' </summary>
    Private Sub EditLayout(layout As Layout, ByVal gravarComoSupervisor As Boolean)
        Using lay As New EditLayout()
            lay.ConnectionString = StConnection
            lay.UserId = UtilizadorId

            lay.GravarComoSupervisor = gravarComoSupervisor
            lay.Layout = layout
            AddHandler lay.PedidoUtilizadoresVisivelParaTodos, Sub() lay.OnRecebidosUtilizadoresVisivelParaTodos(LayoutManager.CarregarUtilizadoresParaLayoutVisivelParaTodos(StConnection))

            If lay.ShowDialog = DialogResult.OK Then
                If lay.Layout IsNot Nothing Then
                    SetLayout(layout)
                End If
            End If
        End Using
    End Sub

    Public Sub ClearLayout()
        ' Deletes only the current layout, and only when it allows updates. CurretLayoutId is left
        ' unchanged.
        If Layouts IsNot Nothing AndAlso Layouts.Any(Function(l) l.Id = CurretLayoutId And l.AllowUpdate) Then
            ApagarPesquisa(Layouts.First(Function(l) l.Id = CurretLayoutId And l.AllowUpdate))
        End If
    End Sub
    Dim _HasRowFilter As Boolean

    Public Property HasRowFilter As Boolean
        Get
            HasRowFilter = _HasRowFilter
        End Get
        Set(ByVal value As Boolean)
            _HasRowFilter = value
            ' The flag and the DevExpress auto filter row are kept in step.
            OptionsView.ShowAutoFilterRow = value
        End Set
    End Property

    Public Property HasAdvancedFilters As Boolean = True

    Dim _AllowSummaries As Boolean

    Public Property AllowSummaries As Boolean
        Get
            AllowSummaries = _AllowSummaries
        End Get
        Set(ByVal value As Boolean)
            _AllowSummaries = value
            ' Drives the summary footer of the view.
            OptionsView.ShowSummaryFooter = value
        End Set
    End Property

    Dim _HasContextMenu As Boolean

    Public Property HasContextMenu As Boolean
        Get
            HasContextMenu = _HasContextMenu
        End Get
        Set(ByVal value As Boolean)
            _HasContextMenu = value
        End Set
    End Property


    Dim _HasColumnsAutoWidth As Boolean

    Public Property HasColumnsAutoWidth As Boolean
        Get
            HasColumnsAutoWidth = _HasColumnsAutoWidth
        End Get
        Set(ByVal value As Boolean)
            _HasColumnsAutoWidth = value
            ' Despite the property's name, this drives the column header auto height option, not
            ' column widths.
            OptionsView.ColumnHeaderAutoHeight = If(value, DefaultBoolean.True, DefaultBoolean.False)
        End Set
    End Property

    Private _ShowIndicator As Boolean

    Public Property ShowIndicator As Boolean
        Get
            Return _ShowIndicator
        End Get
        Set(ByVal value As Boolean)
            _ShowIndicator = value
            ' Also set from State, so the two properties can override each other.
            OptionsView.ShowIndicator = value
        End Set
    End Property

    Private _ShowVerticalLines As DefaultBoolean

    Public Property ShowVerticalLines As DefaultBoolean
        Get
            Return _ShowVerticalLines
        End Get
        Set(ByVal value As DefaultBoolean)
            _ShowVerticalLines = value
            ' Only DefaultBoolean.False hides the lines; Default and True both show them.
            OptionsView.ShowVertLines = (value <> DefaultBoolean.False)
        End Set
    End Property

    Private _ShowHorizontalLines As DefaultBoolean

    Public Property ShowHorizontalLines As DefaultBoolean
        Get
            Return _ShowHorizontalLines
        End Get
        Set(ByVal value As DefaultBoolean)
            _ShowHorizontalLines = value
            ' Same rule as the vertical lines: only False hides them.
            OptionsView.ShowHorzLines = (value <> DefaultBoolean.False)
        End Set
    End Property

    Public Sub ShowColumnChooser()
        ColumnsCustomization()
    End Sub


    ''' <summary>
    ''' Stored in each menu item's Tag. It pairs an operation with its target layout, which is
    ''' Nothing for the two save-as-new items.
    ''' </summary>
    Public Class MenuColumnInfo
        Public Sub New(Operation As enumOperation, Layout As Layout)
            Me.Operation = Operation
            Me.Layout = Layout
        End Sub
        Public Enum enumOperation
            SaveLayout = 2
            DeleteLayout = 3
            EditLayout = 4
            ApplyLayout = 5
            IsDefaultLayout = 6
            SaveLayoutSupervisor = 9
        End Enum

        Public Operation As enumOperation
        Public Layout As Layout
    End Class

    Public Sub ApplyRecursiveFilter()

        ' Runs FilterNodeOperation over every node, then expands all nodes so matches inside
        ' collapsed parents become visible. Called after activation and after each column filter
        ' change.
        NodesIterator.DoOperation(New FilterNodeOperation)
        ExpandAll()

    End Sub


#End Region

    ''' <summary>
    ''' A Nothing layout becomes a new record described by the current time and keyed by EntradaId
    ''' and _LayoutName. The full view is serialised into it and stored with SetLayout. Any
    ''' exception is logged through BError and not rethrown.
    ''' </summary>
    Private Sub GuardarPesquisa(Layout As Layout)

        Dim NovoLayout As Boolean = False
        If Not String.IsNullOrEmpty(StConnection) Then
            Try
                Dim layoutStream As New MemoryStream
                If Layout Is Nothing Then
                    NovoLayout = True
                    Layout = New Layout With {.Description = Now, .ModuleName = EntradaId, .Property = _LayoutName, .IsDefault = False, .VisibleForAll = False}
                End If
                SaveLayoutToStream(layoutStream, OptionsLayoutBase.FullLayout)
                Layout.BinaryValue = layoutStream.ToArray()
                SetLayout(Layout)

                If NovoLayout Then
                    ' Id is read after SetLayout, so a new layout becomes the current one with
                    ' whatever Id the store left on it.
                    CurretLayoutId = Layout.Id
                End If

            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Serialises the view the same way as GuardarPesquisa but stores nothing. ByRef hands a newly
    ''' created layout back to the caller, and the return value is True only in that case.
    ''' </summary>
    Private Function GenerateLayout(ByRef layout As Layout) As Boolean
        Dim NovoLayout As Boolean = False
        If Not String.IsNullOrEmpty(StConnection) Then
            Using layoutStream As New MemoryStream
                If layout Is Nothing Then
                    NovoLayout = True
                    layout = New Layout With {.Description = Now, .ModuleName = EntradaId, .Property = _LayoutName, .IsDefault = False, .VisibleForAll = False}
                End If
                SaveLayoutToStream(layoutStream, OptionsLayoutBase.FullLayout)
                layout.BinaryValue = layoutStream.ToArray()
            End Using
        End If
        Return NovoLayout
    End Function

    ''' <summary>
    ''' Marks the layout as default, stores it, then applies it at once so the view matches the new
    ''' default.
    ''' </summary>
    Private Sub PredefinirPesquisa(Layout As Layout)
        Layout.IsDefault = True
        SetLayout(Layout)

        AplicarPesquisa(Layout)
    End Sub

    Private Sub SetLayout(Layout As Layout)
        LayoutManager.SetLayout(StConnection, UtilizadorId, Layout)

        ForceRefreshLayouts()
    End Sub

    Private Sub ApagarPesquisa(Layout As Layout)

        If Not String.IsNullOrEmpty(StConnection) Then
            ' Reloads only the list afterwards; the permission flags are not refreshed here.
            LayoutManager.DeleteLayout(StConnection, UtilizadorId, Layout)
            LoadLayouts()
        End If

    End Sub

    Private Sub MyTreeList_ColumnFilterChanged(sender As Object, e As EventArgs) Handles Me.ColumnFilterChanged
        ' Any column filter change re-applies the recursive filter and expands the tree again.
        ApplyRecursiveFilter()
    End Sub

    ''' <summary>
    ''' From the menu the layout is Nothing, so GenerateLayout builds a new one from the current
    ''' view. It is stored only if the supervisor dialog closes with OK.
    ''' </summary>
    Private Sub GuardarPesquisaSupervisor(layout As LayoutManager.Layout)
        GenerateLayout(layout)
        EditLayout(layout, True)
    End Sub


    Private Sub TreeList_PopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs)
        CalcHitInfo(e.Point)
        If e.Menu IsNot Nothing Then
            Dim mainMenu = e.Menu
            If _MenuLayoutManager Then
                'LayoutManager
                If Layouts.Any() Then

                    ' For the current layout, items tagged with the column customization string
                    ' are enabled only if UtilizadorPodeSelecionarColunas allows this user.
                    Layouts.Where(Function(l) l.Id = CurretLayoutId)?.ToList.ForEach(Sub(l As Layout)
                                                                                         ' Menu items tagged with this TreeListStringId value are
                                                                                         ' enabled only when the current layout lets this
                                                                                         ' user select columns.
                                                                                         e.Menu.Items.Where(Function(i) i.Tag IsNot Nothing AndAlso i.Tag.Equals(DevExpress.XtraTreeList.Localization.TreeListStringId.MenuColumnColumnCustomization))?.ToList.ForEach(Sub(i) i.Enabled = l.UtilizadorPodeSelecionarColunas(UtilizadorId))
                                                                                     End Sub)

                    If Layouts.Count > 0 Then
                        ' Only the first apply item starts a menu group, separating the layout
                        ' list from the standard items.
                        Dim firstLayoutAdded As Boolean = True

                        Layouts.ForEach(Sub(Layout As Layout)
                                            Dim itemLayout As DXMenuItem = CreateMenuItem(Layout.Description, Layout, Nothing, MenuColumnInfo.enumOperation.ApplyLayout, firstLayoutAdded)
                                            If Layout.Id = CurretLayoutId Then
                                                ' Marks the applied layout with a check image in the
                                                ' flat list.
                                                itemLayout.Image = DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png")
                                            End If
                                            mainMenu.Items.Add(itemLayout)

                                            firstLayoutAdded = False
                                        End Sub)
                    End If

                    ' Adds one submenu per layout, holding only the actions that layout allows for
                    ' this user.
                    Dim layoutsSubMenu As New DXSubMenuItem(DictionaryController.Instance.GetDictionaryValue("Layouts")) With {.BeginGroup = True}
                    mainMenu.Items.Add(layoutsSubMenu)

                    Layouts.ForEach(Sub(Layout As Layout)
                                        Dim subitemLayout As New DXSubMenuItem(Layout.Description)
                                        layoutsSubMenu.Items.Add(subitemLayout)
                                        If Layout.Id = CurretLayoutId Then
                                            subitemLayout.Image = DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png")
                                        End If

                                        Dim itemApply As DXMenuItem = Nothing
                                        Dim itemEditar As DXMenuItem = Nothing
                                        Dim itemApagar As DXMenuItem = Nothing


                                        ' The default action is offered only for layouts that
                                        ' DefaultParaUtilizador does not yet report as default for
                                        ' this user.
                                        If Not Layout.DefaultParaUtilizador(UtilizadorId) Then
                                            itemApply = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Predefinir"), Layout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/actions/apply_16x16.png"), MenuColumnInfo.enumOperation.IsDefaultLayout, False)
                                        End If

                                        ' Editar and Apagar are offered only for layouts that
                                        ' allow updates.
                                        If Layout.AllowUpdate Then
                                            itemEditar = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Editar"), Layout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/edit/edit_16x16.png"), MenuColumnInfo.enumOperation.EditLayout, False)

                                            itemApagar = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Apagar"), Layout, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/edit/delete_16x16.png"), MenuColumnInfo.enumOperation.DeleteLayout, False)
                                        End If

                                        If itemApply IsNot Nothing Then
                                            subitemLayout.Items.Add(itemApply)
                                        End If

                                        If itemEditar IsNot Nothing Then
                                            subitemLayout.Items.Add(itemEditar)
                                        End If

                                        If itemApagar IsNot Nothing Then
                                            subitemLayout.Items.Add(itemApagar)
                                        End If

                                    End Sub)
                End If

                ' "Atualizar Layout" appears only when the current Id matches a loaded layout, and
                ' it is disabled when that layout does not allow updates.
                Dim layoutAtual = Layouts.FirstOrDefault(Function(l) l.Id = CurretLayoutId)

                If layoutAtual IsNot Nothing Then
                    Dim itemGuardar As DXMenuItem = Nothing

                    itemGuardar = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Atualizar Layout"), layoutAtual, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/save_16x16.png"), MenuColumnInfo.enumOperation.SaveLayout, False)
                    itemGuardar.Enabled = layoutAtual.AllowUpdate
                    mainMenu.Items.Add(itemGuardar)
                End If

                Dim itemGuardarComo As DXMenuItem = Nothing

                ' Passing Nothing makes GuardarPesquisa create a new layout. Enabled from the flag
                ' loaded in the background.
                itemGuardarComo = CreateMenuItem(DictionaryController.Instance.GetDictionaryValue("Gravar Novo Layout"), Nothing, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/saveas_16x16.png"), MenuColumnInfo.enumOperation.SaveLayout, False)
                itemGuardarComo.Enabled = UtilizadorPodeGravarNovoLayout

                mainMenu.Items.Add(itemGuardarComo)

                Dim itemGuardarComoSupervisor As DXMenuItem = Nothing

                itemGuardarComoSupervisor = CreateMenuItem("Gravar Novo Layout como Supervisor", Nothing, DevExpress.Images.ImageResourceCache.Default.GetImage("office2013/save/saveas_16x16.png"), MenuColumnInfo.enumOperation.SaveLayoutSupervisor, False)
                ' Enabled only when the background check found the user to be an admin.
                itemGuardarComoSupervisor.Enabled = UtilizadorPodeGravarLayoutAdmin

                mainMenu.Items.Add(itemGuardarComoSupervisor)

            End If

        End If
    End Sub

    Public Function CreateMenuItem(Caption As String, ByRef Layout As Layout, Image As Image, Operation As MenuColumnInfo.enumOperation, BeginGroup As Boolean) As DXMenuCheckItem
        ' Every item built here routes its click to OnIssueMenuItemClick, carrying its operation
        ' and layout in Tag.
        CreateMenuItem = New DXMenuCheckItem(Caption, False, Image, New EventHandler(AddressOf OnIssueMenuItemClick)) With {.Tag = New MenuColumnInfo(Operation, Layout), .BeginGroup = BeginGroup}
    End Function

    Public Sub OnIssueMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender must be a DXMenuCheckItem whose Tag holds a MenuColumnInfo. Each operation
        ' value maps to exactly one handler.
        Dim itemInfo As MenuColumnInfo = CType(CType(sender, DXMenuCheckItem).Tag, MenuColumnInfo)
        If itemInfo IsNot Nothing Then
            If (itemInfo.Operation = MenuColumnInfo.enumOperation.DeleteLayout) Then
                ApagarPesquisa(itemInfo.Layout)
            ElseIf (itemInfo.Operation = MenuColumnInfo.enumOperation.SaveLayout) Then
                GuardarPesquisa(itemInfo.Layout)
            ElseIf (itemInfo.Operation = MenuColumnInfo.enumOperation.EditLayout) Then
                EditarPesquisa(itemInfo.Layout)
            ElseIf (itemInfo.Operation = MenuColumnInfo.enumOperation.ApplyLayout) Then
                AplicarPesquisa(itemInfo.Layout)
            ElseIf (itemInfo.Operation = MenuColumnInfo.enumOperation.IsDefaultLayout) Then
                PredefinirPesquisa(itemInfo.Layout)
            ElseIf (itemInfo.Operation = MenuColumnInfo.enumOperation.SaveLayoutSupervisor) Then
                GuardarPesquisaSupervisor(itemInfo.Layout)
            End If
        End If
    End Sub

#Region "Layout Atual"
    ''' <summary>
    ''' Stays 0 until a layout is applied or a new one is saved.
    ''' </summary>
    Private _CurretLayoutId As Integer = 0
    Private Property CurretLayoutId() As Integer
        Get
            Return _CurretLayoutId
        End Get
        Set(ByVal value As Integer)
            _CurretLayoutId = value
        End Set
    End Property

    Private Sub AplicarPesquisa(ByVal Layout As Layout)
        ' Layouts without stored bytes are ignored. On a restore failure the error is logged and
        ' CurretLayoutId keeps its previous value.
        If Layout.BinaryValue IsNot Nothing Then
            Try

                'Carrega o Layout
                RestoreLayoutFromStream(New MemoryStream(Layout.BinaryValue), OptionsLayoutBase.FullLayout)
                CurretLayoutId = Layout.Id
            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try
        End If
    End Sub

#End Region


#Region "Utilizador Pode Gravar Layout"


    ''' <summary>
    ''' Written from the background task in CarregaPermissoesGravarLayout; it stays False until that
    ''' task finishes.
    ''' </summary>
    Private Property _UtilizadorPodeGravarLayoutAdmin As Boolean = False
    ReadOnly Property UtilizadorPodeGravarLayoutAdmin As Boolean
        Get
            Return _UtilizadorPodeGravarLayoutAdmin
        End Get
    End Property

    Private Property _UtilizadorPodeGravarNovoLayout As Boolean = False
    ReadOnly Property UtilizadorPodeGravarNovoLayout As Boolean
        Get
            Return _UtilizadorPodeGravarNovoLayout
        End Get
    End Property

    Protected Sub CarregaPermissoesGravarLayout()

        ' Asks LayoutManager whether the user is an admin, and whether a new layout may be saved
        ' for this entry and control key.
        Dim tarefa As New Task(Sub()

                                   _UtilizadorPodeGravarLayoutAdmin = LayoutManager.UtilizadorEAdmin(StConnection, UtilizadorId)
                                   _UtilizadorPodeGravarNovoLayout = LayoutManager.UtilizadorPodeGravarNovoLayout(StConnection, UtilizadorId, New Layout.Filter() With {.ModuleName = EntradaId, .Property = _LayoutName})


                               End Sub)

        ' Started and not awaited, so callers continue at once while the flags fill in later.
        tarefa.Start()


    End Sub


#End Region

    Public Sub New()

        ' Registers RemoveDiacriticsFunction with CriteriaOperator so filter expressions can call
        ' it. This runs on every construction of the control.
        DevExpress.Data.Filtering.CriteriaOperator.RegisterCustomFunction(New DxSample.Filtering.RemoveDiacriticsFunction())

        ' The configuration list is filled only when no earlier code has set it.
        If Extensions.Extensions.ConfigurationList Is Nothing Then
            Extensions.Extensions.ConfigurationList = ConfigurationController.Configuration
        End If

        ' The popup handler is attached here, so every instance builds its layout menu through
        ' TreeList_PopupMenuShowing.
        AddHandler PopupMenuShowing, New PopupMenuShowingEventHandler(AddressOf TreeList_PopupMenuShowing)

    End Sub

End Class
