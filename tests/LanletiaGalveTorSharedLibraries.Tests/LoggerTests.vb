Imports System.IO
Imports Lanletia.GalveTor.Shared.Libraries.Logs

Public Class LoggerTests

    <Fact>
    Public Sub Log_WritesTheMessageToTheFileOfItsLevel()
        Dim mensagem = "teste " & Guid.NewGuid().ToString()

        Logger.Instance.Log(mensagem, Logger.LogType.Warn)

        ' Every .log file under the working directory is searched. The GUID makes the message
        ' unique, so exactly one file may hold it, and that file's name must contain 'warn'.
        Dim ficheiros = Directory.GetFiles(Environment.CurrentDirectory, "*.log", SearchOption.AllDirectories)
        Dim comMensagem = ficheiros.Where(Function(f) File.ReadAllText(f).Contains(mensagem)).ToList()
        Assert.Single(comMensagem)
        Assert.Contains("warn", Path.GetFileName(comMensagem(0)))
    End Sub

End Class
