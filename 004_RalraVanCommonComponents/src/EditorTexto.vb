''' <summary>
''' Loads a description into the editor control editObservacoes as plain text, RTF or HTML, and
''' reads it back in any of the three forms. The shorter constructors chain into the four-argument
''' one with False defaults for the toolbar and read-only options. That constructor first runs the
''' designer constructor so the control exists, then sets the content, read-only state and optional
''' toolbar layout.
''' </summary>
Public Class EditorTexto

    ''' <summary>
    ''' Picks which editor property receives the text in the full constructor.
    ''' </summary>
    Public Enum TipoInput
        Normal
        Rtf
        Html
    End Enum


    ''' <summary>
    ''' These getters read the editor's current content, including user edits, whatever format was
    ''' loaded.
    ''' </summary>
    Public ReadOnly Property Descricao As String
        Get
            Return editObservacoes.Text
        End Get

    End Property

    Public ReadOnly Property DescricaoRtf As String
        Get
            Return editObservacoes.RtfText
        End Get

    End Property


    Public ReadOnly Property DescricaoHtml As String
        Get
            Return editObservacoes.HtmlText
        End Get
    End Property

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal textoDescricao As String, ByVal tipoEntrada As TipoInput)
        Me.New(textoDescricao, tipoEntrada, False)
    End Sub

    Public Sub New(ByVal textoDescricao As String, ByVal tipoEntrada As TipoInput, ByVal toolBarSimplificada As Boolean)
        Me.New(textoDescricao, tipoEntrada, toolBarSimplificada, False)
    End Sub

    Public Sub New(ByVal textoDescricao As String, ByVal tipoEntrada As TipoInput, ByVal toolBarSimplificada As Boolean, ByVal [readOnly] As Boolean)
        Me.New()

        ' A tipoEntrada outside these three members matches no case, so the editor stays empty.
        Select Case tipoEntrada
            Case TipoInput.Normal
                Me.editObservacoes.Text = textoDescricao
            Case TipoInput.Rtf
                Me.editObservacoes.RtfText = textoDescricao
            Case TipoInput.Html
                Me.editObservacoes.HtmlText = textoDescricao
        End Select

        Me.editObservacoes.ReadOnly = [readOnly]

        If toolBarSimplificada Then
            editObservacoes.txtRibbonControl.CommandLayout = DevExpress.XtraBars.Ribbon.CommandLayout.Simplified
            editObservacoes.txtRibbonControl.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.False
            editObservacoes.txtRibbonControl.ShowToolbarCustomizeItem = False
            editObservacoes.txtRibbonControl.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
            ' This needs the ribbon to have at least one page.
            editObservacoes.txtRibbonControl.Pages.RemoveAt(0)
        End If

    End Sub

    Public Sub EscondeToolbar()

        Me.editObservacoes.ToolbarVisible = False

    End Sub

End Class
