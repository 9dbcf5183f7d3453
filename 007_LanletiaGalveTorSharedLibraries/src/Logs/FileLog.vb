Imports System.Text
Imports log4net
Imports log4net.Config
Imports log4net.Core

Namespace Logs
Public Class FileLog
    Implements ILog
    Private ReadOnly logger As log4net.ILog = Nothing
    Private Shared ReadOnly setupLock As New Object()
    Private Shared isConfigured As Boolean = False

    Sub New()
        logger = LogManager.GetLogger("Lanletia")
        SyncLock setupLock
            If Not isConfigured Then
                Setup()
                isConfigured = True
            End If
        End SyncLock
    End Sub

    Private Sub Setup()
        ' Carrega a configuração de cada logger de acordo com o seu LEVEL
        BasicConfigurator.Configure(GetFileAppender(Level.[Error]))
        BasicConfigurator.Configure(GetFileAppender(Level.Info))
        BasicConfigurator.Configure(GetFileAppender(Level.Debug))
        BasicConfigurator.Configure(GetFileAppender(Level.Warn))

        ' Configuração do Default LEVEL
        TryCast(LogManager.GetRepository(), log4net.Repository.Hierarchy.Hierarchy).Root.Level = Level.Debug
    End Sub

    Private Function GetFileAppender(level As Level) As log4net.Appender.IAppender
        ' Layout associado ao Log
        Dim layout = New log4net.Layout.PatternLayout("--%date{dd'-'MM'-'yyyy HH':'mm':'ss} : %message%newline")
        layout.ActivateOptions()

        Dim fileAppender As New log4net.Appender.RollingFileAppender()

        fileAppender.File = "Logs\" & level.ToString().ToLower() & ".log"
        fileAppender.Encoding = Encoding.UTF8

        fileAppender.Threshold = level
        fileAppender.Layout = layout

        fileAppender.AppendToFile = True
        fileAppender.PreserveLogFileNameExtension = True ' Mantem a extensão no fim do nome do ficheiro: Log.log -> Log.23.04.2020.log
        fileAppender.StaticLogFileName = False 'Não mantem um estático o nome do ficheiro por causa do DatePattern
        fileAppender.MaxSizeRollBackups = 5 'Quantidade máxima de ficheiros que se guarda para trás
        fileAppender.LockingModel = New log4net.Appender.FileAppender.MinimalLock() 'Mantem um único handle com o appender
        fileAppender.DatePattern = ".dd.MM.yyyy"
        fileAppender.MaximumFileSize = "1GB"
        fileAppender.RollingStyle = log4net.Appender.RollingFileAppender.RollingMode.[Composite]

        'Escreve no log o nivel especifico indicado apenas
        Dim filterLevel As New log4net.Filter.LevelRangeFilter()
        filterLevel.LevelMin = level
        filterLevel.LevelMax = level
        fileAppender.AddFilter(filterLevel)

        fileAppender.ActivateOptions()

        Return fileAppender
    End Function
    ''' <summary> Métodos de log disponíveis </summary>
    ''' <param name="message">String</param>
    Public Sub [Error](message As String) Implements ILog.Error
        logger.[Error](message)
    End Sub

    Public Sub [Error](exception As Exception) Implements ILog.Error
        logger.[Error](exception)
    End Sub

    Public Sub Info(message As String) Implements ILog.Info
        logger.Info(message)
    End Sub

    Public Sub Info(exception As Exception) Implements ILog.Info
        logger.Info(exception)
    End Sub

    Public Sub Debug(message As String) Implements ILog.Debug
        logger.Debug(message)
    End Sub

    Public Sub Debug(exception As Exception) Implements ILog.Debug
        logger.Debug(exception)
    End Sub

    Public Sub Warn(message As String) Implements ILog.Warn
        logger.Warn(message)
    End Sub

    Public Sub Warn(exception As Exception) Implements ILog.Warn
        logger.Warn(exception)
    End Sub

    Public Sub [Success](message As String) Implements ILog.Success

    End Sub
End Class
End Namespace
