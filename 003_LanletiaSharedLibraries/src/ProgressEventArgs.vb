''' <summary>
''' Event arguments with two strings and four nullable values, so a publisher can leave any of them
''' unset.
''' </summary>
Public Class ProgressEventArgs
    Inherits EventArgs

    Public Property Caption As String
    Public Property Message As String
    Public Property Count As Integer?
    Public Property Total As Integer?
    Public Property Percentage As Integer?
    Public Property CloseProgress As Boolean?

End Class
