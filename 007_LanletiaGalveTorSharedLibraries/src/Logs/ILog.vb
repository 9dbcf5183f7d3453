' Declares a logger with Error, Debug, Info and Warn levels, each taking an exception or a
' message. Success takes only a message.
Namespace Logs
Public Interface ILog
    Sub [Error](ByVal exception As Exception)
    Sub [Error](ByVal message As String)
    Sub Debug(ByVal exception As Exception)
    Sub Debug(ByVal message As String)
    Sub Info(ByVal exception As Exception)
    Sub Info(ByVal message As String)
    Sub Warn(ByVal exception As Exception)
    Sub Warn(ByVal message As String)
    Sub Success(ByVal message As String)
End Interface
End Namespace
