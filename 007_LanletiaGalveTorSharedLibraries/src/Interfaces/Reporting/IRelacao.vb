' Contract linking a report's table and field to a parent table and field under a name.
Namespace Interfaces.Reporting
    Public Interface IRelacao
        Property ListagemId() As Int32
        Property Nome() As String
        Property Campo() As String
        Property CampoPai() As String
        Property Tabela() As String
        Property TabelaPai() As String
    End Interface
End Namespace
