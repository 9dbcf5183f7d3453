' Hosts one editable grid of rows with Descricao, Valor and Sequencia columns, and keeps each
' row's Sequencia number consistent as rows are added, deleted or moved. InitializeComponent
' builds the grid, view, columns, image list and drag-drop behavior. The constructor then
' overrides several of those designer settings, adds the CodAtributo, Order and Sequencia columns,
' and attaches three handlers. Rows with a zero Sequencia are numbered after the current highest
' value, deletions renumber the rows from 1, and the right-click menu offers moving a row up or
' down. Some flags, a shared template event, helper fields and a shared layout cache complete the
' class state.
Imports DevExpress.XtraEditors
Imports Infragistics.Win
Imports DevExpress.Utils
Imports Infragistics.Win.UltraWinToolBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.GridExtension
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Common
Imports Lanletia.Shared.Libraries.Interfaces
Imports DevExpress.Utils.Menu
Imports System.IO
Imports Lanletia.Shared.Libraries
Imports DevExpress.XtraLayout
Imports DevExpress.Data
Imports Lanletia.Shared.Libraries.LayoutManager
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Lanletia.Shared.Libraries.MultiDictionary
Imports DevExpress.XtraRichEdit
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports Lanletia.QuavaTia

Namespace Extensibility

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Public Class Extensibility
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Finally block makes the base Dispose run even if disposing the components
            ' throws. The components are disposed only on an explicit Dispose call, when disposing
            ' is True, and not from the finalizer path.
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Extensibility))
            Me.grdExtensibility = New RalraVan.CommonComponents.MyDXGrid()
            Me.grdViewExtensibility = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.colDescricao = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.colValor = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.txtImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
            Me.BehaviorManager1 = New DevExpress.Utils.Behaviors.BehaviorManager(Me.components)
            Me.DragDropEvents1 = New DevExpress.Utils.DragDrop.DragDropEvents(Me.components)
            CType(Me.grdExtensibility, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.grdViewExtensibility, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'grdExtensibility
            '
            Me.grdExtensibility.AllowDelete = False
            Me.grdExtensibility.AllowFilter = False
            Me.grdExtensibility.AllowGroup = False
            Me.grdExtensibility.AllowNew = False
            Me.grdExtensibility.AllowSummaries = False
            Me.grdExtensibility.AllowUpdate = False
            resources.ApplyResources(Me.grdExtensibility, "grdExtensibility")
            Me.grdExtensibility.EnableAppearanceHotTrackedRow = DevExpress.Utils.DefaultBoolean.[True]
            Me.grdExtensibility.EntradaId = "0"
            Me.grdExtensibility.HasAdvancedFilters = True
            Me.grdExtensibility.HasColumnsAutoWidth = False
            Me.grdExtensibility.HasContextMenu = False
            Me.grdExtensibility.HasRowFilter = False
            Me.grdExtensibility.MainView = Me.grdViewExtensibility
            Me.grdExtensibility.Name = "grdExtensibility"
            Me.grdExtensibility.ShowConditionalFormattingItem = True
            Me.grdExtensibility.ShowFindPanel = True
            Me.grdExtensibility.ShowGroupSummaryEditorItem = True
            Me.grdExtensibility.ShowIndicator = False
            Me.grdExtensibility.ShowScrollbarAnnotations = DevExpress.Utils.DefaultBoolean.[False]
            Me.grdExtensibility.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
            Me.grdExtensibility.StConnection = ""
            Me.grdExtensibility.TipoExportacaoExcel = True
            Me.grdExtensibility.UtilizadorId = 0
            Me.grdExtensibility.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdViewExtensibility})
            Me.BehaviorManager1.SetBehaviors(Me.grdViewExtensibility, New DevExpress.Utils.Behaviors.Behavior() {DevExpress.Utils.DragDrop.DragDropBehavior.Create(GetType(DevExpress.XtraGrid.Extensions.ColumnViewDragDropSource), True, True, True, True, Me.DragDropEvents1)})
            '
            'grdViewExtensibility
            '
            Me.grdViewExtensibility.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDescricao, Me.colValor})
            Me.grdViewExtensibility.GridControl = Me.grdExtensibility
            Me.grdViewExtensibility.Name = "grdViewExtensibility"
            Me.grdViewExtensibility.OptionsView.ShowIndicator = False
            Me.grdViewExtensibility.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
            '
            'colDescricao
            '
            resources.ApplyResources(Me.colDescricao, "colDescricao")
            Me.colDescricao.FieldName = "Descricao"
            Me.colDescricao.Name = "colDescricao"
            Me.colDescricao.OptionsColumn.AllowEdit = False
            '
            'colValor
            '
            resources.ApplyResources(Me.colValor, "colValor")
            Me.colValor.FieldName = "Valor"
            Me.colValor.Name = "colValor"
            '
            'txtImageCollection
            '
            Me.txtImageCollection.ImageStream = CType(resources.GetObject("txtImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
            Me.txtImageCollection.InsertGalleryImage("insert_16x16.png", "images/actions/insert_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/actions/insert_16x16.png"), 0)
            Me.txtImageCollection.Images.SetKeyName(0, "insert_16x16.png")
            Me.txtImageCollection.InsertGalleryImage("historyitem_16x16.png", "images/history/historyitem_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/history/historyitem_16x16.png"), 1)
            Me.txtImageCollection.Images.SetKeyName(1, "historyitem_16x16.png")
            Me.txtImageCollection.InsertGalleryImage("chartsshowlegend_16x16.png", "images/chart/chartsshowlegend_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/chart/chartsshowlegend_16x16.png"), 2)
            Me.txtImageCollection.Images.SetKeyName(2, "chartsshowlegend_16x16.png")
            Me.txtImageCollection.InsertGalleryImage("exporttodoc_16x16.png", "images/export/exporttodoc_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/export/exporttodoc_16x16.png"), 3)
            Me.txtImageCollection.Images.SetKeyName(3, "exporttodoc_16x16.png")
            '
            'Extensibility
            '
            resources.ApplyResources(Me, "$this")
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.grdExtensibility)
            Me.Name = "Extensibility"
            CType(Me.grdExtensibility, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.grdViewExtensibility, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

        ''' <summary>
        ''' These controls are created in InitializeComponent. grdExtensibility is the only control
        ''' placed on this user control, and grdViewExtensibility is its MainView.
        ''' </summary>
        Friend WithEvents grdExtensibility As RalraVan.CommonComponents.MyDXGrid
        Friend WithEvents grdViewExtensibility As DevExpress.XtraGrid.Views.Grid.GridView
        Friend WithEvents colValor As DevExpress.XtraGrid.Columns.GridColumn
        Friend WithEvents colDescricao As DevExpress.XtraGrid.Columns.GridColumn
        ''' <summary>
        ''' Holds the four gallery images keyed by file name at indices 0 to 3, plus the three named
        ''' icons the constructor appends.
        ''' </summary>
        Friend WithEvents txtImageCollection As DevExpress.Utils.ImageCollection
        ''' <summary>
        ''' Already carries the column drag-drop behavior set in InitializeComponent, with
        ''' DragDropEvents1 as its event source. The constructor passes it on to AtivarDragDrop as
        ''' well.
        ''' </summary>
        Friend WithEvents BehaviorManager1 As DevExpress.Utils.Behaviors.BehaviorManager
        Friend WithEvents DragDropEvents1 As DevExpress.Utils.DragDrop.DragDropEvents

        ''' <summary>
        ''' These flags are hidden from the property grid and are never serialized by the designer,
        ''' so they can only be set in code. Each defaults to True.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property AllowAddAttributes As Boolean = True
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property ShowHistory As Boolean = True
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property AllowRemoveRow As Boolean = True
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Property AllowHtmlEdit As Boolean = True

        ''' <summary>
        ''' Field initializers run before the constructor body, so each instance gets its own
        ''' rich-text document server before InitializeComponent runs.
        ''' </summary>
        Dim ConversorRtf As New DevExpress.XtraRichEdit.RichEditDocumentServer
        Private _InformacoesColunas As List(Of InformacaoColuna) = Nothing
        ''' <summary>
        ''' Plain wrapper over the backing field with no validation. It stays Nothing until
        ''' something assigns it.
        ''' </summary>
        Private Property InformacoesColunas As List(Of InformacaoColuna)
            Get
                Return _InformacoesColunas
            End Get
            Set(ByVal value As List(Of InformacaoColuna))
                _InformacoesColunas = value
            End Set
        End Property
        ''' <summary>
        ''' Because the event is Shared, a single subscription receives raises from every instance
        ''' of the control. Subscribers stay referenced by the class until they are removed.
        ''' </summary>
        Public Shared Event TrataFicheiroTemplate As TrataFicheiroTemplateEventHandler


        ''' <summary>
        ''' These helper interfaces are Nothing until assigned, and the constructor does not assign
        ''' them.
        ''' </summary>
        Dim DocumentHelper As Interfaces.IDocumentHelper
        Dim InqueritoHelper As Lanletia.Shared.Libraries.Interfaces.IInqueritoHelper
        Dim FormulaHelper As Lanletia.Shared.Libraries.Interfaces.IFormulaHelper
        ''' <summary>
        ''' InitializeComponent must run first because every following line uses the controls it
        ''' creates. SetBaseConfiguration runs before the overrides below, so these later values
        ''' win. Compared with the designer, AllowUpdate, ShowIndicator and HasRowFilter change to
        ''' True and ShowFindPanel changes to False.
        ''' </summary>
        Public Sub New()
            ' This call is required by the designer.
            InitializeComponent()
            grdExtensibility.SetBaseConfiguration()

            grdExtensibility.AllowGroup = False
            grdExtensibility.AllowUpdate = True
            grdExtensibility.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.False
            grdExtensibility.ShowIndicator = True
            grdExtensibility.HasRowFilter = True
            ' Selection works on whole rows, and several rows can be selected at once.
            grdViewExtensibility.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
            grdViewExtensibility.OptionsSelection.MultiSelect = True
            grdExtensibility.ShowFindPanel = False
            grdViewExtensibility.OptionsDetail.EnableMasterViewMode = False
            ' Pressing Enter moves focus to the next column instead of leaving the cell.
            grdViewExtensibility.OptionsNavigation.EnterMoveNextColumn = True


            ' The field names must match properties on the bound rows. CodAtributo and Order are
            ' hidden, and only Sequencia is shown.
            Extensions.Extensions.AddColumn(grdViewExtensibility, New Extensions.Extensions.Column With {.FieldName = "CodAtributo", .Caption = "Cód. Atributo", .Width = 100, .Visible = False})

            Extensions.Extensions.AddColumn(grdViewExtensibility, New Extensions.Extensions.Column With {.FieldName = "Order", .Caption = "Ordem", .Width = 100, .Visible = False})
            Extensions.Extensions.AddColumn(grdViewExtensibility, New Extensions.Extensions.Column With {.FieldName = "Sequencia", .Caption = "Sequência", .Width = 100, .Visible = True})

            ' Descricao is already read-only from the designer, and this line also keeps the focus
            ' off it.
            Me.grdViewExtensibility.Columns("Descricao").OptionsColumn.AllowFocus = False


            ' These lookups by field name work only because AddColumn above has already created
            ' the columns.
            Me.grdViewExtensibility.Columns("CodAtributo").OptionsColumn.AllowEdit = False
            Me.grdViewExtensibility.Columns("Order").OptionsColumn.AllowEdit = False
            ' After a delete, renumbers every remaining row from 1 in ascending Sequencia order,
            ' which closes any gaps: 1, 2, 4, 5 becomes 1, 2, 3, 4. It runs only when the row at
            ' the deleted row is an ISequencia and PermiteAlterarSequencia is set.
            AddHandler grdViewExtensibility.RowDeleted, Sub(s As Object, e As DevExpress.Data.RowDeletedEventArgs)
                                                            If TypeOf e.Row Is ISequencia Then
                                                                If PermiteAlterarSequencia Then
                                                                    Dim sequencia As Integer = 1
                                                                    ' DirectCast throws InvalidCastException if the
                                                                    ' DataSource is not an IEnumerable(Of ISequencia).
                                                                    ' OrderBy is stable, so tied values keep their
                                                                    ' source order. For example, 1, 3, 3 becomes 1, 2,
                                                                    ' 3, with the two former 3s in their original order.
                                                                    DirectCast(DirectCast(s, GridView).DataSource, IEnumerable(Of ISequencia)).OrderBy(Function(seq As ISequencia) seq.Sequencia).ToList.ForEach(Sub(y As ISequencia)
                                                                                                                                                                                                                           y.Sequencia = sequencia
                                                                                                                                                                                                                           sequencia += 1
                                                                                                                                                                                                                       End Sub)
                                                                End If
                                                            End If
                                                        End Sub

            ' The move-up and move-down items are added only when the click hits a row, the view
            ' is editable, _ReadOnly is False and PermiteAlterarSequencia is set. The item
            ' captions come from the DictionaryController lookup.
            AddHandler grdViewExtensibility.PopupMenuShowing, Sub(s As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs)

                                                                  If grdViewExtensibility.CalcHitInfo(e.Point).InRow AndAlso grdViewExtensibility.OptionsBehavior.Editable AndAlso Not _ReadOnly AndAlso PermiteAlterarSequencia Then

                                                                      Dim SubirSequenciaItem As New DXMenuItem(DictionaryController.Instance.GetDictionaryValue("Subir (Sequência)"), Sub(s1 As Object, e1 As EventArgs) Extensions.GridView.GridView.SubirNaSequencia(grdViewExtensibility),
                                                                                                             Imagens.UtilidadesImagem.GetDevExpressIcone("moveup", DevExpress.Utils.Design.ImageType.Colored,
                                                                                                                                                         DevExpress.Utils.Design.ImageSize.Small))


                                                                      ' BeginGroup draws a separator above the move-up
                                                                      ' item, which divides the pair from the menu's
                                                                      ' existing items. Move-down sets it to False so both
                                                                      ' items stay in one group.
                                                                      SubirSequenciaItem.BeginGroup = True
                                                                      e.Menu.Items.Add(SubirSequenciaItem)

                                                                      Dim DescerSequenciaItem As New DXMenuItem(DictionaryController.Instance.GetDictionaryValue("Descer (Sequência)"), Sub(s1 As Object, e1 As EventArgs) Extensions.GridView.GridView.DescerNaSequencia(grdViewExtensibility),
                                                                                                             Imagens.UtilidadesImagem.GetDevExpressIcone("movedown", DevExpress.Utils.Design.ImageType.Colored,
                                                                                                                                                         DevExpress.Utils.Design.ImageSize.Small))
                                                                      DescerSequenciaItem.BeginGroup = False
                                                                      e.Menu.Items.Add(DescerSequenciaItem)

                                                                  End If
                                                              End Sub

            ' Gives a number to every row whose Sequencia is 0, counting up from one past the
            ' current maximum in enumeration order. For example, 1, 2, 0, 0 has a maximum of 2, so
            ' the zeros become 3 and 4. TryCast returns Nothing for other data sources, which
            ' makes the handler do nothing there.
            AddHandler grdViewExtensibility.RowCountChanged, Sub(s As Object, e As EventArgs)
                                                                 Dim sequencias = TryCast(DirectCast(s, GridView).DataSource, IEnumerable(Of ISequencia))
                                                                 If sequencias IsNot Nothing Then
                                                                     Dim sequencia As Integer = 1
                                                                     ' The Any check is needed because Max throws
                                                                     ' InvalidOperationException on an empty sequence. If
                                                                     ' every row is 0, the maximum is 0 and numbering
                                                                     ' starts at 1.
                                                                     If sequencias.Any Then sequencia = sequencias.Max(Function(seq) seq.Sequencia) + 1
                                                                     For Each seq In sequencias
                                                                         If seq.Sequencia = 0 Then
                                                                             seq.Sequencia = sequencia
                                                                             sequencia += 1
                                                                         End If
                                                                     Next
                                                                 End If
                                                             End Sub

            ' The same BehaviorManager1 that InitializeComponent configured is handed on here.
            AtivarDragDrop(Me.grdViewExtensibility, BehaviorManager1)

            ' These icons are appended after the four designer images, under the keys
            ' IconeRecalcularFormulas, IconeVerFormula and IconeVariavelFormula, so they can be
            ' fetched by name.
            Me.txtImageCollection.AddImage(Imagens.UtilidadesImagem.GetDevExpressIcone("insertequationcaption", DevExpress.Utils.Design.ImageType.Colored,
                                                                                        DevExpress.Utils.Design.ImageSize.Small), "IconeRecalcularFormulas")


            Me.txtImageCollection.AddImage(Imagens.UtilidadesImagem.GetDevExpressIcone("showformulas", DevExpress.Utils.Design.ImageType.Colored,
                                                                                           DevExpress.Utils.Design.ImageSize.Small), "IconeVerFormula")

            Me.txtImageCollection.AddImage(Imagens.UtilidadesImagem.GetDevExpressIcone("calcfloat", DevExpress.Utils.Design.ImageType.Colored,
                                                                                          DevExpress.Utils.Design.ImageSize.Small), "IconeVariavelFormula")
            ' The editor buttons of the Valor column show on every row, not only in the focused
            ' cell.
            grdViewExtensibility.Columns("Valor").ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways

        End Sub

        ''' <summary>
        ''' Field initializer that enables the layout-manager and refresh options on the menu helper
        ''' before the constructor body runs.
        ''' </summary>
        Private _Helper As RalraVan.CommonComponents.ComponentesVisuais.MenuHelper = New RalraVan.CommonComponents.ComponentesVisuais.MenuHelper With {
            .HasLayoutManagerOption = True,
            .HasRefreshOption = True
        }

        Private Const ModuleName As String = "ATTRIBUTE"
        ''' <summary>
        ''' The popup handler reads this flag, so while it is True the sequence move items are never
        ''' offered.
        ''' </summary>
        Private _ReadOnly As Boolean = False
        ''' <summary>
        ''' Shared across all instances of the control and keyed by string. Dictionary is not safe
        ''' for concurrent writes from several threads.
        ''' </summary>
        Private Shared Layouts As New Dictionary(Of String, Lanletia.Shared.Libraries.LayoutManager.Layout)


    End Class

End Namespace
