' Times a unit of work with a stopwatch that starts at construction, and keeps the instance Guid
' and the log-everything flag for subclasses. Log is the record shape that SQLMonitor sends.
Namespace Performance
Public Class Log
    Public Property LogDate As DateTime
    Public Property Instance As String
    Public Property LogHash As Long
    Public Property TotalMemory As Integer
    Public Property TotalMilliseconds As Integer
    Public Property Query As String
    Public Property LogType As Integer
End Class

Public Class Monitor

    Private ReadOnly watch As Stopwatch

    Protected ReadOnly instance As Guid
    Protected ReadOnly logAllQueries As Boolean

    Public Sub New(instance As Guid, logAllQueries As Boolean)
        Me.watch = Stopwatch.StartNew()

        Me.instance = instance
        Me.logAllQueries = logAllQueries
    End Sub

    Public Sub [Stop]()
        Me.watch.[Stop]()
    End Sub

    Public ReadOnly Property ElapsedMilliseconds As Integer
        Get
            ' The Long millisecond count is narrowed with CInt, which overflows past
            ' Integer.MaxValue, about 24.8 days.
            Return CInt(Me.watch.ElapsedMilliseconds)
        End Get
    End Property

End Class
End Namespace
