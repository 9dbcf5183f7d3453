' Reports whether a record allows adding, removing and updating; IRegrasBase requires it.
Namespace Interfaces

    Public Interface IUpdatable

        ReadOnly Property AllowNew As Boolean
        ReadOnly Property AllowRemove As Boolean
        ReadOnly Property AllowUpdate As Boolean

    End Interface

End Namespace
