' Describes one news item, keyed by Chave, typed as module or configuration, with an optional
' restart flag.
Namespace Interfaces

    Public Interface INovidade

        Property Chave As String
        Property Tipo As TipoNovidade
        Property Titulo As String
        Property Descricao As String
        Property RequerReiniciar As Nullable(Of Boolean)

        Enum TipoNovidade
            Modulo = 1
            Configuracao = 2
        End Enum

    End Interface

End Namespace
