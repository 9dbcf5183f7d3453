' Lets a search form pass its load, close, double-click and search events to a controller. The
' controller can also refill filter lists and grid-column lists by name.
Namespace Interfaces
Public Interface IControladorFormularioPesquisa

    Sub OnLoadFormularioPesquisa()
    Sub FechaFormularioPesquisa()
    Sub DuploCliqueGrelhaFormularioPesquisa(sender As Object)
    Sub ExecutaPesquisaFormularioPesquisa()
    Sub AtualizaListaFiltroPesquisa(nomeCampoPesquisa As String, lista As IList)
    Sub AtualizaListaColunaGrelhaPesquisa(nomeColuna As String, lista As IList)
    Function GetEntradaIDFormulario() As Int32


End Interface
End Namespace
