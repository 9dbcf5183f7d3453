' Contract for key lookups: the Translate overloads add optional module, ListagemId and path
' context, while HasTranslation takes an already treated key.
Namespace Interfaces.Reporting
    Public Interface IDictionaryStorage
        Function HasTranslation(treatedkey As String) As Boolean
        Function Translate(key As String) As String
        Function Translate(key As String, moduloId As Integer?) As String
        Function Translate(key As String, moduloId As Integer?, listagemId As Integer?, listagemPath As String) As String
    End Interface
End Namespace
