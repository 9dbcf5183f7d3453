' Holds an error as a composite format string plus positional arguments. GetErrorAsString fills
' {0}, {1} and so on in order, and arguments that parse as dates are shown as culture short dates
' through BCulture.GetDate. Both constructors reject Nothing.
Namespace Models
Public Class [Error]

    Public Sub New(ByVal message As String)
        If message Is Nothing Then
            Throw New ArgumentNullException("message")
        End If
        Me.Message = message
    End Sub
    Public Sub New(ByVal message As String, ByVal arguments As List(Of ErrorArgument))
        Me.New(message)
        If arguments Is Nothing Then
            Throw New ArgumentNullException("arguments")
        End If
        Me.Arguments = arguments
    End Sub

    Public Property Message() As String = String.Empty
    Public Property Arguments() As List(Of ErrorArgument) = New List(Of ErrorArgument)

    Public Function GetErrorAsString() As String
        Return String.Format(Me.Message, (From x In Me.Arguments Select If(IsDate(x.Argument), BCulture.GetDate(CDate(x.Argument)), x.Argument)).ToArray)
    End Function

End Class
End Namespace
