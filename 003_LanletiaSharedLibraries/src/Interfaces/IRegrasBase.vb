' Declares the rules a record editor exposes: property-change notification, list loading,
' filtering, operations by key, navigation, and creating a new record.
Imports Lanletia.GalveTor.Shared.Libraries

Namespace Interfaces

    ''' <summary>
    ''' T must implement IUpdatable and FT must implement IFiltro; the key type has no constraint.
    ''' </summary>
    Public Interface IRegrasBase(Of T As IUpdatable, FT As IFiltro, TipoChave)

        Sub NotificaPropriedadeAlterada(info As String)
        Sub CarregaListas()
        Sub AtualizaFiltroPesquisa(filtroPesquisa As FT)
        Sub AtualizaFiltroPesquisa(nomeCampoFiltro As String, valor As Object)
        Function ExecutaOperacao(tipoOperacao As EnumeradosBase.EnumOperacao, chave As TipoChave) As BError
        ''' <summary>
        ''' posicaoAbsoluta defaults to 0 when omitted.
        ''' </summary>
        Function MudaPosicao(posicao As EnumeradosBase.EnumPosicao, Optional posicaoAbsoluta As Integer = 0) As Boolean
        Function NovoRegisto() As T

    End Interface

End Namespace
