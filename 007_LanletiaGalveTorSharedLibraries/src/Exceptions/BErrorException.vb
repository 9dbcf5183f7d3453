Namespace Exceptions
''' <summary>
''' Exception that carries a BError to the caller: the one given, or one recorded from the exception caught.
''' </summary>
Public Class BErrorException
    Inherits Exception

    Public ReadOnly Property BError As BError

    Public Sub New(ex As Exception)
        MyBase.New(ex.Message, ex)
        Me.BError = New BError(ex)
    End Sub

    Public Sub New(err As BError)
        MyBase.New(String.Join(Environment.NewLine, err.GetErrorsAsList()))
        Me.BError = err
    End Sub

End Class
End Namespace
