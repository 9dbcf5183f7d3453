Namespace Interfaces
    ''' <summary>
    ''' A row that the user can put in order: Sequencia is its place, Order the order it was loaded in.
    ''' </summary>
    Public Interface ISequencia
        Property Sequencia As Integer
        Property Order As Integer?
    End Interface
End Namespace
