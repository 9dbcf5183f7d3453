' Search options shared by filters; IRegrasBase requires its FT type to implement this.
Namespace Interfaces

    Public Interface IFiltro

        Property CarregaDetalhes As Boolean
        Property CarregaTodosOsCampos As Boolean
        Property Cultura As String

    End Interface

End Namespace
