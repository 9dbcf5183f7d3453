Namespace Logs
''' <summary>
''' Single front of the log: every call goes to one FileLog, at the level of its LogType.
''' </summary>
Public Class Logger

    Public Enum LogType
        [Error]
        Info
        Debug
        Warn
        Success
    End Enum

    ''' <summary>
    ''' Lazy creates the Logger and its FileLog on the first use of Instance, so every caller shares
    ''' that one FileLog.
    ''' </summary>
    Private Shared ReadOnly _Instance As New Lazy(Of Logger)(Function() New Logger(New FileLog()))

    Private ReadOnly fileLog As ILog

    Private Sub New(log As ILog)
        Me.fileLog = log
    End Sub

    Public Shared ReadOnly Property Instance As Logger
        Get
            Return _Instance.Value
        End Get
    End Property

    ''' <summary>
    ''' Without a type, the message is logged as an error. Case Else also sends LogType.Error, and
    ''' any value outside the enum, to fileLog.Error.
    ''' </summary>
    Public Sub Log(message As String, Optional type As LogType = LogType.Error)
        Select Case type
            Case LogType.Info
                fileLog.Info(message)
            Case LogType.Debug
                fileLog.Debug(message)
            Case LogType.Warn
                fileLog.Warn(message)
            Case LogType.Success
                fileLog.Success(message)
            Case Else
                fileLog.Error(message)
        End Select
    End Sub

    ''' <summary>
    ''' The exception itself, not only its message, is passed to the log.
    ''' </summary>
    Public Sub Log(ex As Exception)
        fileLog.Error(ex)
    End Sub

End Class
End Namespace
