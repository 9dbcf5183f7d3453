''' <summary>
''' Modes, operations and positions of the CRUD rules (RegrasBase) and their forms.
''' </summary>
Public Module EnumeradosBase

    Public Enum enumModo
        Nulo
        Consultar
        Alterar
        Novo
    End Enum

    Public Enum EnumOperacao
        Novo
        Alterar
        Anular
        Apagar
        Cancelar
        Duplicar
        Gravar
        Pesquisar
        PesquisaRapida
        Imprimir
        VerAntes
        VerGrelha
        VerDepois
    End Enum

    Public Enum EnumPosicao
        Primeiro
        Anterior
        Seguinte
        Ultimo
        Absoluta
    End Enum

End Module
