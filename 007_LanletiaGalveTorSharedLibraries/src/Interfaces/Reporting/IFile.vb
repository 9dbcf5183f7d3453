' Contract pairing a file's bytes and name with a BError value.
Namespace Interfaces.Reporting
    Public Interface IFile
        Property BError() As BError
        Property File() As Byte()
        Property Name() As String
    End Interface
End Namespace
