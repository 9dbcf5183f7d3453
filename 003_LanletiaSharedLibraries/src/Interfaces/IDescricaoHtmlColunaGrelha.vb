' Reads and writes named fields in both HTML and plain-text form, each keyed by field name.
Namespace Interfaces
    Public Interface IDescricaoHtmlColunaGrelha

        Sub AtualizaCampoHtml(nomeCampo As String, valor As String)
        Function GetCampoHtml(nomeCampo As String) As String
        Sub AtualizaCampoTxt(nomeCampo As String, valor As String)
        Function GetCampoTxt(nomeCampo As String) As String

    End Interface
End Namespace
