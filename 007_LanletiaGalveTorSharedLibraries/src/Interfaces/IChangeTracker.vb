' Read-only creation and last-change user IDs and dates, with no setters exposed.
Namespace Interfaces

    Public Interface IChangeTracker
        ReadOnly Property UtCriacao() As Integer
        ReadOnly Property DataCriacao() As Date
        ReadOnly Property UtAlt() As Integer
        ReadOnly Property DataAlt() As Date
    End Interface
End Namespace
