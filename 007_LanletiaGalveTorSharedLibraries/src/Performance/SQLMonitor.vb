' Times one SQL command and writes a formatted report of it to the shared logger through BError,
' either when every query is to be logged or when the command ran past a warning threshold. When
' enabled at construction, the same report is also posted as JSON to a performance endpoint.
' StopAndLog is called once the command finishes. It stops the inherited stopwatch before reading
' the elapsed time, so later reads keep that value.
Imports System.Data.SqlClient
Imports System.Net
Imports Newtonsoft

Namespace Performance
Public Class SQLMonitor
    Inherits Monitor

    ''' <summary>
    ''' Threshold in milliseconds: a command taking 1600 ms is over it and is logged at Warn level,
    ''' while exactly 1500 ms is not.
    ''' </summary>
    Private warnLimit As Integer = 1500

#Region " WARNING: Alterar estas configurações acarreta em aumento no numero de consultas, pois como cada Middleware possui uma porção de usuários logados em seu processo separadamente, isso aumentará o número de logs "

    Private logToPerformanceAPI As Boolean = False
    Private Const URL As String = "http://performancelogging.example/api/logs"

#End Region

    Public Sub New(instance As Guid, logAllQueries As Boolean, logToPerformanceAPI As Boolean)
        MyBase.New(instance, logAllQueries)
        Me.logToPerformanceAPI = logToPerformanceAPI
    End Sub

    Public Sub StopAndLog(command As String, parms As Object())
        Me.Stop()

        Dim log = logAllQueries
        Dim warn As Boolean = (Me.ElapsedMilliseconds > warnLimit)

        If log OrElse warn Then
            Dim message As String = GetLogMessage(command, parms, Me.ElapsedMilliseconds)
            If log Then BError.LogDebug(message)
            If warn Then BError.LogWarn(message)

            If logToPerformanceAPI Then
                If log OrElse warn Then
                    Dim _logType As Integer
                    ' The posted type is 1 whenever logAllQueries is on, even if the warning limit
                    ' was also passed. It is 2 only for commands logged solely for being slow.
                    If log Then
                        _logType = 1 'HigherThanOne
                    Else
                        _logType = 2 'HigherThanWarnValue
                    End If
                    SetLogToPerformanceAPI(command, parms, Me.ElapsedMilliseconds, _logType)
                End If
            End If
        End If
    End Sub

    Private Sub SetLogToPerformanceAPI(command As String, parms As Object(), milliseconds As Integer, type As Integer)
        ' Despite the name, this is the process working set converted to MiB; for example,
        ' 524288000 bytes gives 500.
        Dim cpuTime As Long = CLng((Process.GetCurrentProcess().WorkingSet64 / (1024 * 1024)))

        Dim sInstanceLog As String = "--INSTANCE: " & instance.ToString()
        Dim sCommandHash As String = "--HASH: " & command.GetHashCode().ToString()
        Dim sCPUTime As String = "--TOTAL MEMORY: " & cpuTime.ToString()
        Dim sElapsedTime As String = "--TOTAL MILLISECONDS: " & milliseconds.ToString()

        Try
            Dim oLog As New Libraries.Performance.Log
            oLog.Instance = instance.ToString()
            oLog.LogHash = command.GetHashCode()
            oLog.LogDate = DateTime.Now
            oLog.TotalMemory = CInt(cpuTime)
            oLog.TotalMilliseconds = milliseconds
            ' The Query text uses the same layout as GetLogMessage: a header, then the instance,
            ' hash, memory and time lines, the parameters, and finally the command.
            oLog.Query = String.Format(
                                       "--#### SQL QUERY ####{0}{1}{0}{2}{0}{3}{0}{4}{0}{0}{5}{0}{6}{0}{0}--#### END SQL QUERY ####{0}",
                                       (vbCrLf), sInstanceLog, sCommandHash, sCPUTime, sElapsedTime, DBHelper.ParametersToString(parms),
                                       command)
            oLog.LogType = type

            Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(oLog, Newtonsoft.Json.Formatting.Indented)
            Using client = New WebClient()
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers.Add("Authorization", "<PERFORMANCE_API_KEY>")
                ' The upload starts asynchronously and the method does not wait for it. Any
                ' exception raised while preparing or starting it is swallowed by the empty Catch,
                ' so monitoring never fails the query.
                client.UploadStringAsync(New Uri(URL), "POST", json)
            End Using
        Catch ex As Exception

        End Try

    End Sub

    Private Function GetLogMessage(command As String, parms As Object(), milliseconds As Integer?) As String
        If parms Is Nothing Then Call DBHelper.LimpaParametros(parms)

        Dim cpuTime As Long = CLng((Process.GetCurrentProcess().WorkingSet64 / (1024 * 1024)))

        Dim sInstanceLog As String = "--INSTANCE: " & instance.ToString()
        Dim sCommandHash As String = "--HASH: " & command.GetHashCode().ToString()
        Dim sCPUTime As String = "--TOTAL MEMORY: " & cpuTime.ToString()
        Dim sElapsedTime As String = "--TOTAL MILLISECONDS: " & milliseconds.ToString()

        Return String.Format("--#### SQL QUERY ####{0}{1}{0}{2}{0}{3}{0}{4}{0}{0}{5}{0}{6}{0}{0}--#### END SQL QUERY ####{0}",
                             (vbCrLf), sInstanceLog, sCommandHash, sCPUTime, sElapsedTime,
                             DBHelper.ParametersToString(parms), command)
    End Function

End Class
End Namespace
