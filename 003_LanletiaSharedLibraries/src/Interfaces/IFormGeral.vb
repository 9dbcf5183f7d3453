' Gives a form its module, input parameter, user and database details, and lets it open another
' module that returns the same contract.
Namespace Interfaces
    Public Interface IFormGeral

        Property NomeModulo As String
        Property ModuloId As Integer
        Property ParEntrada As String

        Property NomeUtilizador As String
        Property ColaboradorId As Integer
        Property ConnectionString As String
        Property BaseDadosDescricao As String

        Function AbreModuloTaskWithParam(nomeModulo As String, parEntrada As String) As IFormGeral

    End Interface
End Namespace
