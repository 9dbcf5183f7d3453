' Contract for a query string bound to a ListagemId and a table name.
Namespace Interfaces.Reporting
    Public Interface IConsulta
        Property ListagemId() As Integer
        Property Query() As String
        Property Tabela() As String
    End Interface
End Namespace
