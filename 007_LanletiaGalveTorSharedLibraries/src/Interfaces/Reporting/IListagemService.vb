Namespace Interfaces.Reporting
    ''' <summary>
    '''  Mantém tabela transposta com informação relativa a determinado report no dicionário
    ''' </summary>
    Public Interface IListagemService
        ''' <summary>
        ''' Result is nullable, so callers must handle Nothing. Nullable filter arguments accept
        ''' Nothing as well.
        ''' </summary>
        Function GetListagemDefaultId(connectionString As String, ModuloId As Integer, parEntrada As String, parControlo As String, tipoListagem As IListagem.ReportType?, language As String, entidadeId As Integer?, paraImpressao As Boolean?,
                colabId As Integer?, operacaoImprimir as Boolean) As Integer?
    End Interface
End Namespace
