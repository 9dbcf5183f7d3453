' Loads layout-saving permissions, keeps a per-view controller that records and restores a
' GridView's row state, and declares the nested data types the grid uses for print settings,
' SQL-backed columns, column-menu commands and stored layouts. The permission flags are filled by
' a background task, so reading them right after CarregaPermissoesGravarLayout can return the
' values held before the task ran. ConfiguraControladorEstadoGrelha must be called before
' GuardaEstadoAtualGrelha or RestauraEstadoGrelha have any effect. Until then both simply do
' nothing.
Imports System.Windows.Forms
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.LayoutManager
Imports DevExpress.LookAndFeel
Imports System.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.Utils

Partial Public Class MyDXGrid
    Inherits GridControl
    Implements IAControl

    ''' <summary>
    ''' Returns the flag written by CarregaPermissoesGravarLayout. Until that task finishes, it
    ''' returns whatever the field held before.
    ''' </summary>
    ReadOnly Property UtilizadorPodeGravarNovoLayout As Boolean
        Get
            Return _UtilizadorPodeGravarNovoLayout
        End Get
    End Property

    ''' <summary>
    ''' Starts both permission lookups on a new Task and returns without waiting, so the caller is
    ''' never blocked by the database round trips. StConnection, UtilizadorId, EntradaId and
    ''' LayoutName are read when the task runs, so they should already be set when this is called.
    ''' </summary>
    Protected Sub CarregaPermissoesGravarLayout()
        Dim t As New Task(
                Sub()
                    _UtilizadorPodeGravarLayoutAdmin = LayoutManager.UtilizadorEAdmin(StConnection, UtilizadorId)
                    ' The filter pairs EntradaId as module name with LayoutName as property, so
                    ' the answer applies to this grid's layout slot only.
                    _UtilizadorPodeGravarNovoLayout = LayoutManager.UtilizadorPodeGravarNovoLayout(StConnection, UtilizadorId, New LayoutManager.Layout.Filter() With {.ModuleName = EntradaId, .Property = LayoutName})
                End Sub)
        t.Start()
    End Sub

    ''' <summary>
    ''' Replaces any existing controller, and whatever state the previous one had captured is
    ''' dropped with it. colunaChave names the field the controller uses to identify rows.
    ''' </summary>
    Public Sub ConfiguraControladorEstadoGrelha(ByVal view As GridView, ByVal colunaChave As String)
        controladorEstadoGrelha = New ControladorDisposicaoGrelha(view, colunaChave)
    End Sub

    Public Sub GuardaEstadoAtualGrelha()
        ' Does nothing when ConfiguraControladorEstadoGrelha has not been called.
        If controladorEstadoGrelha IsNot Nothing Then
            controladorEstadoGrelha.GuardaInformacao()
        End If
    End Sub

    Public Sub RestauraEstadoGrelha()
        ' Does nothing when ConfiguraControladorEstadoGrelha has not been called. It otherwise
        ' hands the restore to the controller's CarregaInformacao.
        If controladorEstadoGrelha IsNot Nothing Then
            controladorEstadoGrelha.CarregaInformacao()
        End If
    End Sub

    ''' <summary>
    ''' Flat, serializable snapshot of page, margin, header/footer, watermark and graphics settings,
    ''' with a public parameterless constructor so serializers can recreate it.
    ''' </summary>
    <Serializable()> _
    Public Class PrintingSystemXml

        Public Property GraficoCorFundo As Color
        Public Property PaginaDefinicoes As System.Drawing.Printing.PageSettings
        Public Property MarcaAguaTexto As String
        Public Property MarcaAguaPaginas As String
        Public Property MarcaAguaImagemLadoLado As Boolean
        Public Property MarcaAguaFonte As DevExpress.Drawing.DXFont
        ''' <summary>
        ''' Watermark transparencies are kept as plain integers, separately for text and image.
        ''' </summary>
        Public Property MarcaAguaTextoTransparente As Integer
        Public Property MarcaAguaImagemTransparente As Integer
        Public Property MarcaAguaCorFrente As Color
        Public Property MarcaAguaDirecaoTexto As DevExpress.XtraPrinting.Drawing.DirectionMode
        Public Property MarcaAguaModoVisaoImagem As DevExpress.XtraPrinting.Drawing.ImageViewMode
        Public Property MarcaAguaMostraAtras As Boolean
        Public Property MarcaAguaAlinhamentoImagem As ContentAlignment

        Public Property GraficoCorBordas As Color
        Public Property GraficoModificador As DevExpress.XtraPrinting.BrickModifier
        Public Property GraficoCorFrente As Color
        Public Property GraficoFonte As DevExpress.Drawing.DXFont
        Public Property GraficoUnidadePagina As DevExpress.Drawing.DXGraphicsUnit
        Public Property GraficoPaginaCorFundo As Color
        Public Property GraficoPixelsDispositivo As Boolean
        Public Property GraficoFonteDefault As DevExpress.Drawing.DXFont

        Public Property PaginaDefinicoesMargemBaixo As Integer
        Public Property PaginaDefinicoesMargemEsquerda As Integer
        Public Property PaginaDefinicoesTipoPapel As System.Drawing.Printing.PaperKind
        Public Property PaginaDefinicoesNomePapel As String
        Public Property PaginaDefinicoesRoloPapel As Boolean
        Public Property PaginaDefinicoesMargemDireita As Integer
        Public Property PaginaDefinicoesMargemTopo As Integer
        ''' <summary>
        ''' Single-precision counterparts of the integer margins above, stored alongside them.
        ''' </summary>
        Public Property PaginaDefinicoesMargemDireitaF As Single
        Public Property PaginaDefinicoesMargemTopoF As Single
        Public Property PaginaDefinicoesMargemEsquerdaF As Single
        Public Property PaginaDefinicoesMargemBaixoF As Single

        Public Property PaginaMargensBaixo As Single
        Public Property PaginaMargensTopo As Single
        Public Property PaginaMargensEsquerda As Single
        Public Property PaginaMargensDireita As Single
        Public Property PaginaMargensOrientacao As Boolean
        Public Property PaginaLimiteEsquerdo As Int32
        Public Property PaginaLimiteTopo As Int32
        Public Property PaginaLimiteDireita As Int32
        Public Property PaginaLimiteBaixo As Int32
        Public Property Orientacao As Boolean
        Public Property PaginaCabecalhoFonte As DevExpress.Drawing.DXFont
        Public Property PaginaCabecalhoConteudo1 As String
        Public Property PaginaCabecalhoConteudo2 As String
        Public Property PaginaCabecalhoConteudo3 As String
        Public Property PaginaCabecalhoAlinhamento As DevExpress.XtraPrinting.BrickAlignment
        Public Property PaginaRodapeFonte As DevExpress.Drawing.DXFont
        Public Property PaginaRodapeConteudo1 As String
        Public Property PaginaRodapeConteudo2 As String
        Public Property PaginaRodapeConteudo3 As String
        Public Property PaginaRodapeAlinhamento As DevExpress.XtraPrinting.BrickAlignment

        Public Property AumentarMargensPeloConteudo As Boolean
        Public Property AjusteNPaginas As Integer

        Public Property Zoom As Single
        Public Property EscalaFator As Single

        Sub New()


        End Sub

    End Class

    ''' <summary>
    ''' Holds one cell value of an SQL-based column, located by row number and field name.
    ''' </summary>
    Private Class ValorColunaSQL
        Public Property Linha As Integer
        Public Property FieldName As String
        Public Property Valor As String
    End Class

    ''' <summary>
    ''' Carries an SQL-based column's query and whether its data reloads automatically.
    ''' </summary>
    Private Class TagColunaSQL
        Public Property Query As String
        Public Property RecarregarDadosAutomatico As Boolean
    End Class

    ''' <summary>
    ''' Bundles a column-menu command with the layout and field it acts on.
    ''' </summary>
    Public Class MenuColumnInfo

        Public Sub New(Operation As enumOperation, Layout As Layout, FieldName As String)
            Me.Operation = Operation
            Me.Layout = Layout
            Me.FieldName = FieldName
        End Sub

        ''' <summary>
        ''' Each command has an explicit numeric value from 1 to 22. Any code that depends on these
        ''' numbers breaks if they are renumbered.
        ''' </summary>
        Public Enum enumOperation
            ExportExcel = 1
            ExportaAvancado = 2
            SaveLayout = 3
            DeleteLayout = 4
            EditLayout = 5
            ApplyLayout = 6
            IsDefaultLayout = 7
            AddUnboundedColumn = 8
            PrintPreview = 9
            SaveLayoutSupervisor = 10
            ExpandirLinhasSelecionadas = 11
            ColapsarLinhasSelecionadas = 12
            AdicionarColunaUnboundedSQL = 13
            RefrescarColunaSQL = 14
            EliminarColunaSQL = 15
            AlterarColunaSQL = 16
            FixarColunaEsquerda = 17
            FixarColunaDireita = 18
            FixarColunaEsquerdaDinamico = 19
            DesafixarColuna = 20
            AtivarLarguraAutomatica = 21
            DesativarLarguraAutomatica = 22

        End Enum

        Public Operation As enumOperation
        Public Layout As Layout
        Public FieldName As String

    End Class

    ''' <summary>
    ''' Pairs a layout key with the layout's raw byte data.
    ''' </summary>
    Public Class myGridLayout
        Public key As String
        Public data As Byte()
    End Class

#Region "Gestores de Informação"
    Partial Private Class ControladorDisposicaoGrelha

        Public Sub New(ByVal view As GridView, ByVal keyFieldName As String)
            grelha = view
            campoChave = keyFieldName
        End Sub

        ''' <summary>
        ''' The view whose rows are inspected. It is fixed at construction.
        ''' </summary>
        Dim grelha As GridView
        Private campoChave As String
        ''' <summary>
        ''' The three row lists start as Nothing and are created on first access through the
        ''' properties below.
        ''' </summary>
        Private campoLinhaExpandida As ArrayList
        Private campoLinhaSelecionada As ArrayList
        Private campoLinhaPai As ArrayList
        ''' <summary>
        ''' Starts at -1 before any visible row has been recorded.
        ''' </summary>
        Private linhaVisivel As Integer = -1
#Disable Warning IDE0079 ' Remove unnecessary suppression
#Disable Warning IDE0051 ' Remover membros privados não usados
#Disable Warning BC42349 ' Atribuição inferida a '_UtilizadorPodeGravarNovoLayout' e '_UtilizadorPodeGravarLayoutAdmin' não é definida em todos os construtores.
#Disable Warning BC42349 ' Atribuição inferida a '_UtilizadorPodeGravarNovoLayout' e '_UtilizadorPodeGravarLayoutAdmin' não é definida em todos os construtores.
        ''' <summary>
        ''' Lazily creates the list on first read, so callers can add to it without a null check.
        ''' </summary>
        Private ReadOnly Property ListaExpandida As ArrayList
            Get
                If campoLinhaExpandida Is Nothing Then
                    campoLinhaExpandida = New ArrayList
                End If
                Return campoLinhaExpandida
            End Get
        End Property

        Private ReadOnly Property SelecaoLista As ArrayList
            Get
                If campoLinhaSelecionada Is Nothing Then
                    campoLinhaSelecionada = New ArrayList
                End If
                Return campoLinhaSelecionada
            End Get
        End Property

        Private ReadOnly Property ListaLinhasPais As ArrayList
            Get
                If campoLinhaPai Is Nothing Then
                    campoLinhaPai = New ArrayList
                End If
                Return campoLinhaPai
            End Get
        End Property

        ''' <summary>
        ''' Climbs from the row handle linha through successive parent handles until it reaches one
        ''' whose level equals informacaoLinha.nivel. It returns that handle. For a row at level 3
        ''' with nivel 1, the level-2 parent is skipped and the level-1 grandparent is returned.
        ''' When no ancestor has that level, the walk ends at the first handle the view reports as
        ''' invalid, and that handle is returned.
        ''' </summary>
        Private Function EncontraLinhaPai(ByVal informacaoLinha As InfoLinha, ByVal linha As Integer) As Integer

            Dim fantasiaPai As Integer = grelha.GetParentRowHandle(linha)
            ' The loop stops as soon as either the level matches or the handle becomes invalid.
            While grelha.GetRowLevel(fantasiaPai) <> informacaoLinha.nivel AndAlso grelha.IsValidRowHandle(fantasiaPai)
                fantasiaPai = grelha.GetParentRowHandle(fantasiaPai)
            End While

            Return fantasiaPai
        End Function

#Enable Warning BC42349 ' Atribuição inferida a '_UtilizadorPodeGravarNovoLayout' e '_UtilizadorPodeGravarLayoutAdmin' não é definida em todos os construtores.
#Enable Warning IDE0051 ' Remover membros privados não usados
#Enable Warning IDE0079 ' Remove unnecessary suppression
    End Class
#End Region

End Class
