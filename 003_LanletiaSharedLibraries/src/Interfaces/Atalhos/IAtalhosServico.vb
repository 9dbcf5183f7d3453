' Models shortcuts as a tree. Each IAtalho owns lists of variables, per-user entries and lines,
' and each line names a module with an input parameter and an order. IAtalhosServico loads these
' trees for a collaborator ID.
Namespace Interfaces.Atalhos

    Public Interface IAtalho
        Property AtalhoID As String
        Property Descricao As String
        Property EntradaIDActual As Nullable(Of Integer)
        Property Geral As Nullable(Of Boolean)
        Property Variaveis As List(Of IAtalhoVariavel)
        Property Utilizadores As List(Of IAtalhoUtilizador)
        Property Linhas As List(Of IAtalhoLinha)
    End Interface

    Public Interface IAtalhoVariavel
        ''' <summary>
        ''' Repeats the owning shortcut's ID, which links a variable back to its IAtalho.
        ''' </summary>
        Property AtalhoID As String
        Property VarDest As String
        Property Valor As String
        Property ModuloID As Integer
        Property ParEntrada As String
    End Interface

    Public Interface IAtalhoUtilizador
        Property PanelModID As String
        Property ColabID As Integer
        Property RespID As String
        Property Ln As Integer
        ''' <summary>
        ''' Read-only, unlike every other member of this interface.
        ''' </summary>
        ReadOnly Property EResponsavel As Boolean
    End Interface

    Public Interface IAtalhoLinha
        Property PanelModID As String
        Property Accao As Integer
        Property Ln As Integer
        Property Ordem As Nullable(Of Integer)
        Property ModuloID As Nullable(Of Integer)
        Property ParEntrada As String
        Property Descr As String
        ReadOnly Property NomeModulo As String
    End Interface

    Public Interface IAtalhosServico

        Function GetAtalhos(conexao As String, colaboradorId As Integer) As IEnumerable(Of IAtalho)
        ''' <summary>
        ''' Takes no connection string, unlike GetAtalhos.
        ''' </summary>
        Function GetAtalhoGeral(colaboradorId As Integer) As IAtalho

    End Interface

End Namespace
