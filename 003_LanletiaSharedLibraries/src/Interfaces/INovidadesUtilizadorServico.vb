' Links news items to users by Chave and UtilizadorId. The service creates or updates that link,
' lists a user's links, and records and reads the modules accessed for a given version.
Namespace Interfaces

    Public Interface INovidadesUtilizador

        Property Chave As String
        Property UtilizadorId As Integer
        Property Ativo As Nullable(Of Boolean)

    End Interface

    Public Interface INovidadesUtilizadorServico

        Sub CriaOuAtualizaNovidadeUtilizador(conexao As String, chave As String, utilizadorId As Integer, ativo As Boolean)
        Function ObtemNovidadesUtilizador(connectionString As String, utilizadorId As Integer) As IEnumerable(Of INovidadesUtilizador)
        ''' <summary>
        ''' Reports its outcome as BError, while the other members return data or nothing.
        ''' </summary>
        Function RegistaAcessoNovidade(connectionString As String, utilizadorId As Integer, versao As String, moduloId As Integer) As GalveTor.Shared.Libraries.BError
        Function GetModulosAcedidosNovidades(connectionString As String, utilizadorId As Integer, versao As String) As IEnumerable(Of Integer)

    End Interface

End Namespace
