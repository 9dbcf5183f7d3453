Imports Lanletia.Shared.Libraries.Interfaces

''' <summary>
''' The host's part for DefinicoesScannerForm: the program that opens the dialog hands in the service that keeps each user's scanner
''' settings. This example keeps them in memory for the run (a settings row per user, module and scanner).
''' </summary>
Public Class DefinicoesScanner
    Implements IScannerDefinicoesServico

    ''' <summary>
    ''' NovasDefinicoesScanner creates this row with Id 0. ScannerNome and Zoom keep their defaults
    ''' until the caller sets them.
    ''' </summary>
    Private Class Definicoes
        Implements IScannerDefinicoes
        Public Property Id As Integer Implements IScannerDefinicoes.Id
        Public Property UtilizadorId As Integer Implements IScannerDefinicoes.UtilizadorId
        Public Property ModuloId As Integer Implements IScannerDefinicoes.ModuloId
        Public Property MaquinaId As String Implements IScannerDefinicoes.MaquinaId
        Public Property ScannerNome As String Implements IScannerDefinicoes.ScannerNome
        Public Property Cor As Integer Implements IScannerDefinicoes.Cor
        Public Property DPI As Integer Implements IScannerDefinicoes.DPI
        Public Property Zoom As Integer Implements IScannerDefinicoes.Zoom
    End Class

    ''' <summary>
    ''' These are the rows kept for the run. No method here uses its conexao argument, since nothing
    ''' reaches a database.
    ''' </summary>
    Private ReadOnly Gravadas As New List(Of IScannerDefinicoes)

    Public Function GetDefinicoesScanners(conexao As String) As IEnumerable(Of IScannerDefinicoes) Implements IScannerDefinicoesServico.GetDefinicoesScanners
        ' This returns a new list, so a caller enumerating it is not affected by rows added later.
        ' The row objects themselves are shared.
        Return Gravadas.ToList()
    End Function

    Public Function GetDefinicoesScanners(conexao As String, utilizadorId As Integer, moduloId As Integer, scannerNome As String) As IEnumerable(Of IScannerDefinicoes) Implements IScannerDefinicoesServico.GetDefinicoesScanners
        ' A row matches only when the user, module and scanner name are all equal. MaquinaId is
        ' not compared.
        Return Gravadas.Where(Function(d) d.UtilizadorId = utilizadorId AndAlso d.ModuloId = moduloId AndAlso d.ScannerNome = scannerNome).ToList()
    End Function

    Public Function GetDefinicoesScanner(conexao As String, chave As Integer) As IScannerDefinicoes Implements IScannerDefinicoesServico.GetDefinicoesScanner
        ' A key of 0, or any Id not stored, gives Nothing.
        Return Gravadas.FirstOrDefault(Function(d) d.Id = chave)
    End Function

    Public Function NovasDefinicoesScanner(utilizadorId As Integer, maquinaId As String, moduloId As Integer, dpi As Integer, cor As Integer) As IScannerDefinicoes Implements IScannerDefinicoesServico.NovasDefinicoesScanner
        Return New Definicoes With {.UtilizadorId = utilizadorId, .MaquinaId = maquinaId, .ModuloId = moduloId, .DPI = dpi, .Cor = cor}
    End Function

    Public Function SetDefinicoesScanner(conexao As String, definicoesScanner As IScannerDefinicoes) As BError Implements IScannerDefinicoesServico.SetDefinicoesScanner
        ' Id 0 marks a row not yet saved, and it takes the count plus one; with two rows saved, it
        ' gets Id 3. A row with an Id is not added again. Changes to an object already in Gravadas
        ' are seen because the list holds that object.
        If definicoesScanner.Id = 0 Then
            definicoesScanner.Id = Gravadas.Count + 1
            Gravadas.Add(definicoesScanner)
        End If
        ' Every call returns a new BError; nothing here reports a failure.
        Return New BError()
    End Function
End Class
