' Reads and writes a text field identified by its name.
Namespace Interfaces

    Public Interface IDescricaoColunaGrelha

        Sub AtualizaCampoTxt(nomeCampo As String, valor As String)
        Function GetCampoTxt(nomeCampo As String) As String

    End Interface
End Namespace
