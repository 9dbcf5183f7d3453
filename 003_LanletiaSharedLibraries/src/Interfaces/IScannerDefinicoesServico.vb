' Loads scanner settings, all of them, filtered, or one by key. It also builds new settings from
' user, machine, module, DPI and colour, and saves settings, reporting a BError.
Namespace Interfaces

    Public Interface IScannerDefinicoesServico

        Function GetDefinicoesScanners(conexao As String) As IEnumerable(Of IScannerDefinicoes)
        Function GetDefinicoesScanners(conexao As String, utilizadorId As Integer, moduloId As Integer, scannerNome As String) As IEnumerable(Of IScannerDefinicoes)
        Function GetDefinicoesScanner(conexao As String, chave As Integer) As IScannerDefinicoes
        ''' <summary>
        ''' Takes no connection string, unlike every other member of this service.
        ''' </summary>
        Function NovasDefinicoesScanner(utilizadorId As Integer, maquinaId As String, moduloId As Integer, dpi As Integer, cor As Integer) As IScannerDefinicoes
        Function SetDefinicoesScanner(conexao As String, definicoesScanner As IScannerDefinicoes) As GalveTor.Shared.Libraries.BError

    End Interface

End Namespace
