' Adds saved-layout handling and view-wide permission settings to the MyDXGrid partial class.
' Saving runs through SaveLayout and GenerateLayout, which packs the full layout of every GridView
' into one XML list of name and byte pairs, plus print options as JSON. GuardarPesquisa then
' stores the result through LayoutManager and refreshes the cached layouts. Editing and deleting
' go through EditarPesquisa and ApagarPesquisa in the same way. Layout operations key off
' CurretLayoutId and do nothing without a non-empty StConnection. Each permission property keeps
' its value in a backing field and pushes it onto every GridView in ViewCollection, and State
' switches four of them together.
Imports System.Xml
Imports System.Xml.Serialization
Imports Lanletia.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Control
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports RalraVan.CommonComponents.Extensions

Partial Public Class MyDXGrid

    Inherits GridControl
    Implements IAControl

#Region "Layouts"

    ''' <summary>
    ''' Updates the current layout when GetCurrentLayouts holds one whose Id equals CurretLayoutId
    ''' and that allows updates; otherwise it passes Nothing so that a new layout is generated.
    ''' Nothing happens when GetCurrentLayouts returns Nothing. Example: a current Id of 7 with
    ''' AllowUpdate False falls to the Nothing branch, so a new record is created rather than
    ''' overwriting 7.
    ''' </summary>
    Public Sub SaveLayout()
        If GetCurrentLayouts() IsNot Nothing Then
            If GetCurrentLayouts.Any(Function(l) l.Id = CurretLayoutId AndAlso l.AllowUpdate) Then
                SaveLayout(GetCurrentLayouts.First(Function(l) l.Id = CurretLayoutId AndAlso l.AllowUpdate))
            Else
                SaveLayout(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the editor for the current updatable layout. When there is none, it is saved first
    ''' so that the lookup below finds the newly created layout through CurretLayoutId.
    ''' </summary>
    Public Sub EditLayout()
        If GetCurrentLayouts() IsNot Nothing Then
            If Not GetCurrentLayouts.Any(Function(l) l.Id = CurretLayoutId AndAlso l.AllowUpdate) Then
                SaveLayout()
            End If
            ' CurretLayoutId moves to the new layout only when GenerateLayout created one, so
            ' FirstOrDefault is used and the editor opens only when an updatable match exists.
            Dim currentLayout As LayoutManager.Layout = GetCurrentLayouts.FirstOrDefault(Function(l) l.Id = CurretLayoutId AndAlso l.AllowUpdate)
            If currentLayout IsNot Nothing Then
                EditarPesquisa(currentLayout)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes only an updatable layout that matches CurretLayoutId; a current layout that does not
    ''' allow updates is left alone.
    ''' </summary>
    Public Sub ClearLayout()
        If GetCurrentLayouts() IsNot Nothing AndAlso GetCurrentLayouts.Any(Function(l) l.Id = CurretLayoutId AndAlso l.AllowUpdate) Then
            ApagarPesquisa(GetCurrentLayouts.First(Function(l) l.Id = CurretLayoutId AndAlso l.AllowUpdate))
        End If
    End Sub

    ''' <summary>
    ''' Turns the per-view list into indented XML without an XML declaration, and GenerateLayout
    ''' stores it UTF-8 encoded in BinaryValue. The list is only read here, even though it is passed
    ''' ByRef.
    ''' </summary>
    Private Function mySerialize2XML(ByRef o As List(Of myGridLayout)) As String

        Dim xmlSerializer As New XmlSerializer(o.GetType())
        Dim sw As New System.IO.StringWriter()

        Dim settings = New XmlWriterSettings()
        settings.Indent = True
        settings.OmitXmlDeclaration = True

        Dim writer As XmlWriter = XmlWriter.Create(sw, settings)

        Dim namespaces = New XmlSerializerNamespaces()

        xmlSerializer.Serialize(writer, o, namespaces)

        Return sw.ToString()

    End Function

    ''' <summary>
    ''' Name used as the Property of newly created layouts: the first view's name when the grid has
    ''' any views, otherwise the control's own Name.
    ''' </summary>
    ReadOnly Property LayoutName() As String
        Get
            If Me.ViewCollection().Any Then
                Return Me.ViewCollection()(0).Name
            End If

            Return Me.Name
        End Get
    End Property

    ''' <summary>
    ''' Same rule as LayoutName, applied to the grid passed in instead of the current instance.
    ''' </summary>
    Private Shared ReadOnly Property GetLayoutName(myDxGrid As MyDXGrid) As String
        Get
            If myDxGrid.ViewCollection.Any Then
                Return myDxGrid.ViewCollection(0).Name
            End If

            Return myDxGrid.Name

        End Get
    End Property

    ''' <summary>
    ''' Layout is ByVal here, but GenerateLayout takes it ByRef, so when Nothing was passed, the
    ''' newly built object replaces this local and is what GuardarPesquisa saves. Only a newly
    ''' created layout moves CurretLayoutId; updating an existing one keeps it. Exceptions are
    ''' logged, not shown to the user.
    ''' </summary>
    Private Sub SaveLayout(Layout As LayoutManager.Layout)
        Try
            Dim createNew As Boolean = GenerateLayout(Layout)

            GuardarPesquisa(Layout)
            If createNew Then
                CurretLayoutId = Layout.Id
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Fills layout with the serialized state of all GridViews and returns True only when it had to
    ''' create the layout object. Without a connection string or any GridView, nothing changes and
    ''' False is returned, so a Nothing layout stays Nothing.
    ''' </summary>
    Private Function GenerateLayout(ByRef layout As LayoutManager.Layout) As Boolean

        Dim createNew As Boolean = False

        If Not String.IsNullOrEmpty(Me.StConnection) Then
            If Me.ViewCollection.OfType(Of GridView)().Any() Then
                Try
                    Dim list As New List(Of myGridLayout)
                    For Each gv As GridView In Me.ViewCollection.OfType(Of GridView)()
                        ' Views that share a Name are stored once, and the first one wins.
                        ' Example: two views both named GridView1 yield a single list entry.
                        If Not list.Any(Function(x) x.key = gv.Name) Then

                            Using stream As New System.IO.MemoryStream()
                                ' The check sits inside the loop but can create the object only
                                ' once, so later views add to the same layout. New layouts are
                                ' marked default, are not visible for all, and are described by
                                ' the current date and time.
                                If layout Is Nothing Then
                                    createNew = True

                                    layout = New LayoutManager.Layout With {
                                    .Description = CStr(Now),
                                    .ModuleName = EntradaId(),
                                    .[Property] = LayoutName(),
                                    .IsDefault = True,
                                    .VisibleForAll = False
                                }
                                End If
                                ' FullLayout writes all of the view's layout options, not only the
                                ' columns, into the memory stream that ToArray then copies.
                                gv.SaveLayoutToStream(stream, OptionsLayoutBase.FullLayout)

                                list.Add(New myGridLayout With {.key = gv.Name, .data = stream.ToArray()})
                            End Using

                        End If
                    Next

                    ' The whole list goes into one blob, so a single layout record covers every
                    ' view together.
                    layout.BinaryValue = System.Text.Encoding.UTF8.GetBytes(mySerialize2XML(list))

                    ' When opcoesImpressao is Nothing, the print options already on the layout
                    ' object are left as they were.
                    If Me.opcoesImpressao IsNot Nothing Then

                        ' Stored as JSON text, the form PrintPreview reads back.
                        layout.ValorBinarioOpcoesImpressao = System.Text.Encoding.UTF8.GetBytes(Newtonsoft.Json.JsonConvert.SerializeObject(Me.opcoesImpressao))

                    End If

                Catch ex As Exception
                    ' Errors here are logged and the method still returns createNew, so a partly
                    ' filled layout can go on to the save.
                    BError.LogSystemError(ex)
                End Try
            End If
        End If

        Return createNew

    End Function

    ''' <summary>
    ''' Regenerates the layout from the grid's current state and opens the editor in supervisor
    ''' mode. Because GenerateLayout takes layout ByRef, a Nothing argument is replaced by the new
    ''' layout before the editor sees it.
    ''' </summary>
    Private Sub GuardarPesquisaSupervisor(layout As LayoutManager.Layout)
        Me.GenerateLayout(layout)
        EditarPesquisa(layout, True)
    End Sub

    ''' <summary>
    ''' Marks layout as the user's predefined one through LayoutManager, then applies the default
    ''' taken from the refreshed layouts. On error, the message is shown and nothing is applied. The
    ''' wait form stays up for the whole call.
    ''' </summary>
    Private Sub PredefinirPesquisa(layout As LayoutManager.Layout)

        Dim lErro As New BError

        WaitFormController.Instance.ShowWaitForm()

        If layout IsNot Nothing Then
            lErro.Merge(LayoutManager.DefinirLayoutPrefedinido(StConnection, UtilizadorId, layout.Id, True))
            If lErro.HasNoErrors Then
                MessageController.Instance.ShowMessage(My.Resources.Errors.LocalMsgSaveLayout, MessageController.enumIcon.Success)
                Me.ForceRefreshLayouts()
                ' The refresh must come first so that GetDefaultFromCurrentLayouts sees the change
                ' just saved.
                layout = Me.GetDefaultFromCurrentLayouts()
            End If
        End If

        If lErro.HasErrors() Then
            MessageController.Instance.ShowMessage(lErro)
        Else
            Me.AplicarPesquisa(layout)
        End If

        WaitFormController.Instance.CloseWaitForm()

    End Sub

    ''' <summary>
    ''' Persists the layout through LayoutManager.SetLayout and refreshes the cached layouts on
    ''' success. The wait form opens before the Try, so the early exit must close it itself. The
    ''' close at the end runs after both success and a caught exception.
    ''' </summary>
    Private Sub GuardarPesquisa(Layout As LayoutManager.Layout)

        WaitFormController.Instance.ShowWaitForm()

        Try
            If String.IsNullOrEmpty(Me.StConnection) Then
                WaitFormController.Instance.CloseWaitForm()
                Exit Sub
            End If

            Dim lErro As BError = LayoutManager.SetLayout(Me.StConnection, UtilizadorId, Layout)

            If lErro.HasNoErrors Then
                MessageController.Instance.ShowMessage(My.Resources.Errors.LocalMsgSaveLayout, MessageController.enumIcon.Success)
                Me.ForceRefreshLayouts()
                Layout = Me.GetDefaultFromCurrentLayouts()
            Else
                MessageController.Instance.ShowMessage(lErro)
            End If
        Catch ex As Exception
            Dim lErro As New BError(ex)
            MessageController.Instance.ShowMessage(lErro)
        End Try
        WaitFormController.Instance.CloseWaitForm()

    End Sub

    ''' <summary>
    ''' Deletes through LayoutManager.DeleteLayout, with the same success and error messages as
    ''' GuardarPesquisa but no wait form. Without a connection string it returns silently.
    ''' </summary>
    Private Sub ApagarPesquisa(Layout As LayoutManager.Layout)

        Try
            If String.IsNullOrEmpty(Me.StConnection) Then
                Exit Sub
            End If

            Dim lErro As BError = LayoutManager.DeleteLayout(Me.StConnection, UtilizadorId, Layout)

            If lErro.HasNoErrors Then
                MessageController.Instance.ShowMessage(My.Resources.Errors.LocalMsgClearLayout, MessageController.enumIcon.Success)
                Me.ForceRefreshLayouts()
            Else
                MessageController.Instance.ShowMessage(lErro)

            End If
        Catch ex As Exception
            Dim lErro As New BError(ex)
            MessageController.Instance.ShowMessage(lErro)
        End Try
    End Sub

#End Region

#Region "Permissions"
    Private _AllowNew As Boolean

    ''' <summary>
    ''' Sets add-row permission on every GridView currently in ViewCollection. When adding is
    ''' allowed, the new-item row sits at the bottom; otherwise it is hidden. Views added after the
    ''' set are not touched by this setter.
    ''' </summary>
    Public Property AllowNew As Boolean
        Get
            Return _AllowNew
        End Get
        Set(value As Boolean)
            _AllowNew = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                If value Then
                    view.OptionsBehavior.AllowAddRows = DefaultBoolean.True
                    view.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
                Else
                    view.OptionsBehavior.AllowAddRows = DefaultBoolean.False
                    view.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
                End If
            Next

        End Set
    End Property

    Private _AllowDelete As Boolean

    ''' <summary>
    ''' Maps the Boolean onto DefaultBoolean for each view's AllowDeleteRows.
    ''' </summary>
    Public Property AllowDelete As Boolean
        Get
            Return _AllowDelete
        End Get
        Set(value As Boolean)
            _AllowDelete = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                If value Then
                    view.OptionsBehavior.AllowDeleteRows = DefaultBoolean.True
                Else
                    view.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
                End If
            Next

        End Set
    End Property

    Private _AllowUpdate As Boolean

    ''' <summary>
    ''' Controls editing on each view. Except for views in CheckBoxRowSelect mode, it also sets the
    ''' selection mode: editable views select whole rows, and read-only views select cells.
    ''' </summary>
    Public Property AllowUpdate As Boolean
        Get
            Return _AllowUpdate
        End Get
        Set(value As Boolean)
            _AllowUpdate = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()

                view.OptionsBehavior.Editable = value

                'Alteração do tipo de seleção apenas caso esta não esteja definida para "Seleção Fixa"
                If view.OptionsSelection.MultiSelectMode <> DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect Then
                    If value Then
                        view.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
                    Else
                        view.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CellSelect
                    End If
                End If
            Next
        End Set
    End Property

    Private _AllowFilter As Boolean

    ''' <summary>
    ''' Only stored; unlike most permissions here, no view setting is changed.
    ''' </summary>
    Public Property AllowFilter As Boolean
        Get
            Return _AllowFilter
        End Get
        Set(value As Boolean)
            _AllowFilter = value
        End Set
    End Property

    Private _HasRowFiler As Boolean

    ''' <summary>
    ''' Shows or hides the auto-filter row on each view.
    ''' </summary>
    Public Property HasRowFilter As Boolean
        Get
            Return _HasRowFiler
        End Get
        Set(value As Boolean)
            _HasRowFiler = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsView.ShowAutoFilterRow = value
            Next

        End Set
    End Property

    Private _HasAdvancedFilters As Boolean

    ''' <summary>
    ''' Only stored; no view setting changes, and ApplyAdvancedFilters does not read it.
    ''' </summary>
    Public Property HasAdvancedFilters As Boolean
        Get
            Return _HasAdvancedFilters
        End Get
        Set(value As Boolean)
            _HasAdvancedFilters = value
        End Set
    End Property

    Private _AllowGroup As Boolean

    ''' <summary>
    ''' Shows or hides each view's group panel, where columns are dragged to group by them.
    ''' </summary>
    Public Property AllowGroup As Boolean
        Get
            Return _AllowGroup
        End Get
        Set(value As Boolean)
            _AllowGroup = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsView.ShowGroupPanel = value
            Next

        End Set
    End Property

    Private _AllowSummaries As Boolean

    ''' <summary>
    ''' Shows or hides each view's footer, where summaries are displayed.
    ''' </summary>
    Public Property AllowSummaries As Boolean
        Get
            Return _AllowSummaries
        End Get
        Set(value As Boolean)
            _AllowSummaries = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsView.ShowFooter = value
            Next

        End Set
    End Property

    Private _HasContextMenu As Boolean

    ''' <summary>
    ''' Only stored; no view setting changes here.
    ''' </summary>
    Public Property HasContextMenu As Boolean
        Get
            Return _HasContextMenu
        End Get
        Set(value As Boolean)
            _HasContextMenu = value
        End Set
    End Property

    Private _HasColumnsAutoWidth As Boolean

    ''' <summary>
    ''' Turns on each view's column auto width, which fits the columns to the view's width.
    ''' </summary>
    Public Property HasColumnsAutoWidth As Boolean
        Get
            Return _HasColumnsAutoWidth
        End Get
        Set(value As Boolean)
            _HasColumnsAutoWidth = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsView.ColumnAutoWidth = value
            Next

        End Set
    End Property

    Private _ShowIndicator As Boolean

    ''' <summary>
    ''' Shows or hides the row indicator column on each view; State also drives this setting.
    ''' </summary>
    Public Property ShowIndicator As Boolean
        Get
            Return _ShowIndicator
        End Get
        Set(value As Boolean)
            _ShowIndicator = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsView.ShowIndicator = value
            Next

        End Set
    End Property

    Private _ShowVerticalLines As DefaultBoolean
    ''' <summary>
    ''' Kept as a DefaultBoolean, so the three-state value is passed to each view unchanged.
    ''' </summary>
    Public Property ShowVerticalLines As DefaultBoolean
        Get
            Return _ShowVerticalLines
        End Get
        Set(value As DefaultBoolean)
            _ShowVerticalLines = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsView.ShowVerticalLines = value
            Next

        End Set
    End Property

    Private _EnableAppearanceHotTrackedRow As Boolean
    ''' <summary>
    ''' Converts the Boolean to DefaultBoolean for hot-tracked row highlighting on each view.
    ''' </summary>
    Public Property EnableAppearanceHotTrackedRow As Boolean
        Get
            Return _EnableAppearanceHotTrackedRow
        End Get
        Set(value As Boolean)
            _EnableAppearanceHotTrackedRow = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsSelection.EnableAppearanceHotTrackedRow = If(value = True, DefaultBoolean.True, DefaultBoolean.False)
            Next

        End Set
    End Property

    Private _ShowScrollbarAnnotations As DefaultBoolean
    ''' <summary>
    ''' One value drives three scrollbar annotations: the focused row, the selected rows and errors.
    ''' </summary>
    Public Property ShowScrollbarAnnotations As DefaultBoolean
        Get
            Return _ShowScrollbarAnnotations
        End Get
        Set(value As DefaultBoolean)
            _ShowScrollbarAnnotations = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsScrollAnnotations.ShowFocusedRow = value
                view.OptionsScrollAnnotations.ShowSelectedRows = value
                view.OptionsScrollAnnotations.ShowErrors = value
            Next

        End Set
    End Property

    Private _ShowGroupSummaryEditorItem As Boolean
    ''' <summary>
    ''' Controls the group summary editor item and, through a converted DefaultBoolean, the summary
    ''' item mode in each view's menus.
    ''' </summary>
    Public Property ShowGroupSummaryEditorItem As Boolean
        Get
            Return _ShowGroupSummaryEditorItem
        End Get
        Set(value As Boolean)
            _ShowGroupSummaryEditorItem = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsMenu.ShowGroupSummaryEditorItem = value
                view.OptionsMenu.ShowSummaryItemMode = If(value = True, DefaultBoolean.True, DefaultBoolean.False)
            Next

        End Set
    End Property

    Private _ShowConditionalFormattingItem As Boolean
    Public Property ShowConditionalFormattingItem As Boolean
        Get
            Return _ShowConditionalFormattingItem
        End Get
        Set(value As Boolean)
            _ShowConditionalFormattingItem = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsMenu.ShowConditionalFormattingItem = value
            Next

        End Set
    End Property

    Private _ShowFindPanel As Boolean
    ''' <summary>
    ''' The value turns the find panel on and keeps it always visible. Its place in the group panel
    ''' and its Search behaviour are set on every call, even when the panel is being hidden.
    ''' </summary>
    Public Property ShowFindPanel As Boolean
        Get
            Return _ShowFindPanel
        End Get
        Set(value As Boolean)
            _ShowFindPanel = value

            For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
                view.OptionsFind.AllowFindPanel = value
                view.OptionsFind.AlwaysVisible = value
                view.OptionsFind.FindPanelLocation = GridFindPanelLocation.GroupPanel
                view.OptionsFind.Behavior = FindPanelBehavior.Search
            Next

        End Set
    End Property

#End Region

    ''' <summary>
    ''' Opens the column chooser for the first GridView only, because Exit For stops after it.
    ''' Nothing happens when the grid has no GridView.
    ''' </summary>
    Public Sub ShowColumnChooser()
        For Each view As GridView In Me.ViewCollection.OfType(Of GridView)()
            view.ColumnsCustomization()
            Exit For
        Next
    End Sub

    Public Sub ExpandAll()
        ExpandCollapseAll(True)
    End Sub

    Public Sub CollapseAll()
        ExpandCollapseAll(False)
    End Sub

    ''' <summary>
    ''' True expands every group row and selects the Office group draw style; False collapses
    ''' them and selects the Standard style.
    ''' </summary>
    Private Sub ExpandCollapseAll(Value As Boolean)
        ' Copies the views into a list first; the Any check makes a grid without GridViews a
        ' no-op.
        Dim views As List(Of GridView) = Me.ViewCollection.OfType(Of GridView)().ToList
        If views.Any Then
            views.ForEach(Sub(gv)
                              gv.OptionsView.GroupDrawMode = If(Value, GroupDrawMode.Office, GroupDrawMode.Standard)
                              If Value Then
                                  gv.ExpandAllGroups()
                              Else
                                  gv.CollapseAllGroups()
                              End If
                          End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Runs the per-view base configuration first and the property setters after it, so these five
    ''' settings override whatever the per-view step chose for the same options.
    ''' </summary>
    Public Sub SetBaseConfiguration()
        For Each grid As GridView In Me.ViewCollection.OfType(Of GridView)()
            grid.SetBaseConfiguration()
        Next

        Me.EnableAppearanceHotTrackedRow = True
        Me.ShowScrollbarAnnotations = DefaultBoolean.False
        Me.ShowConditionalFormattingItem = True
        Me.ShowFindPanel = True
        Me.ShowGroupSummaryEditorItem = True
    End Sub

    ''' <summary>
    ''' Applies advanced filters to every GridView, whether or not HasAdvancedFilters is set.
    ''' </summary>
    Public Sub ApplyAdvancedFilters()
        For Each gv As GridView In Me.ViewCollection.OfType(Of GridView)()
            gv.SetAdvancedFilters()
        Next
    End Sub

    Private Sub InitializeComponent()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me
        Me.GridView1.Name = "GridView1"
        '
        'MyDXGrid
        '
        Me.MainView = Me.GridView1
        Me.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Backing value for State.
    ''' </summary>
    Private Property _State As Boolean

    ''' <summary>
    ''' Hidden from the property grid and from designer serialization. Setting it turns editing,
    ''' adding, deleting and the row indicator on or off together, and each of those setters then
    ''' updates all current GridViews.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property State As Boolean Implements IAControl.State
        Get
            Return _State
        End Get
        Set(value As Boolean)
            _State = value
            Me.AllowUpdate = Me.State
            Me.AllowNew = Me.State
            Me.AllowDelete = Me.State
            Me.ShowIndicator = Me.State
        End Set
    End Property

    ''' <summary>
    ''' Binds data through DataSource and refreshes the grid right after the assignment so the new
    ''' source is shown.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Value As Object Implements IAControl.Value
        Get
            Return Me.DataSource
        End Get
        Set(value As Object)
            Me.DataSource = value

            Me.RefreshDataSource()
        End Set
    End Property

    ''' <summary>
    ''' Opens the editor in normal, non-supervisor mode.
    ''' </summary>
    Private Sub EditarPesquisa(layout As LayoutManager.Layout)
        Me.EditarPesquisa(layout, False)
    End Sub

    ''' <summary>
    ''' Shows the modal layout editor with the connection and the user. When the editor asks for the
    ''' users of visible-to-all layouts, the handler loads them through LayoutManager. The layout is
    ''' saved through GuardarPesquisa only on OK with a non-Nothing editor layout, and Using
    ''' disposes the form either way.
    ''' </summary>
    Private Sub EditarPesquisa(layout As LayoutManager.Layout, gravarComoSupervisor As Boolean)
        Using frmGE As New EditLayout
            With frmGE
                .ConnectionString = Me.StConnection
                .UserId = UtilizadorId

                .GravarComoSupervisor = gravarComoSupervisor
            End With

            frmGE.Layout = layout
            AddHandler frmGE.PedidoUtilizadoresVisivelParaTodos, Sub() frmGE.OnRecebidosUtilizadoresVisivelParaTodos(LayoutManager.CarregarUtilizadoresParaLayoutVisivelParaTodos(Me.StConnection))

            If frmGE.ShowDialog() = DialogResult.OK AndAlso frmGE.Layout IsNot Nothing Then

                GuardarPesquisa(layout)

            End If
        End Using
    End Sub

    Private Property _UtilizadorPodeGravarLayoutAdmin As Boolean
    ''' <summary>
    ''' Exposes the private flag read-only, so callers can check it but not change it.
    ''' </summary>
    Public ReadOnly Property UtilizadorPodeGravarLayoutAdmin As Boolean
        Get
            Return _UtilizadorPodeGravarLayoutAdmin
        End Get
    End Property

    Private Property _UtilizadorPodeGravarNovoLayout As Boolean

End Class
