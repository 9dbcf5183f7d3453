' A plain list of profile databases that adds no members of its own.
Namespace Authentication
Public Class LoginDatabases
    Inherits List(Of IProfileDatabase)
End Class
End Namespace
