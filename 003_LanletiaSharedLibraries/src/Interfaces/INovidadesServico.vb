' Loads all news items, or one by its key, from a given connection.
Namespace Interfaces

    Public Interface INovidadesServico

        Function GetNovidades(connectionString As String) As IEnumerable(Of INovidade)
        Function GetNovidade(connectionString As String, chave As String) As INovidade

    End Interface

End Namespace
