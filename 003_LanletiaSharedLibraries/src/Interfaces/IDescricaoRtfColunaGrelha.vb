' Reads and writes named fields in both RTF and plain-text form, each keyed by field name.
Namespace Interfaces
    Public Interface IDescricaoRtfColunaGrelha

        Sub AtualizaCampoRtf(nomeCampo As String, valor As String)
        Sub AtualizaCampoTxt(nomeCampo As String, valor As String)

        Function GetCampoRtf(nomeCampo As String) As String
        Function GetCampoTxt(nomeCampo As String) As String

    End Interface
End Namespace
