''' <summary>
''' Dictation and read-aloud (AzureServices) through the speech stand-in: the recognizer hears the lines of SPEECH_STANDIN_INPUT,
''' the synthesizer writes what it says to SPEECH_STANDIN_OUTPUT. Messages go to alerts of a parent form (no modal box).
''' </summary>
Public Class SpeechTests

    ''' <summary>The Azure rows (region and key given or empty, the transcription mode, the activation phrases), then Initialize.</summary>
    Private Shared Sub IniciaServico(tipo As Integer, Optional configurado As Boolean = True, Optional ouvido As String() = Nothing)
        Dim entrada = Path.GetTempFileName()
        File.WriteAllLines(entrada, If(ouvido, {}))
        Environment.SetEnvironmentVariable("SPEECH_STANDIN_INPUT", entrada)
        Configura("Azure", "RegiaoVozParaTexto", If(configurado, "westeurope", ""))
        Configura("Azure", "ChaveVozParaTexto", If(configurado, "chave-teste", ""))
        Configura("Azure", "TipoTranscricao", tipo.ToString())
        Configura("Azure", "TextoParaAtivar", "ligar ditado")
        Configura("Azure", "TextoParaDesativar", "desligar ditado")
        AzureServices.Initialize(Conexao, "pt-PT")
    End Sub

    Private Shared Sub Ouve(ParamArray linhas As String())
        File.WriteAllLines(Environment.GetEnvironmentVariable("SPEECH_STANDIN_INPUT"), linhas)
    End Sub

    Private Shared Sub EsperaAte(condicao As Func(Of Boolean))
        Dim fim = DateTime.Now.AddSeconds(20)
        While Not condicao() AndAlso DateTime.Now < fim
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Private Shared Function FormComCampo(form As Form) As DevExpress.XtraEditors.TextEdit
        Dim campo As New DevExpress.XtraEditors.TextEdit
        form.Controls.Add(campo)
        form.Show()
        form.ActiveControl = campo
        MessageController.Initialize(String.Empty, MessageController.enumMessageMode.Desktop, form)
        Return campo
    End Function

    <Fact>
    Public Sub Dictation_TypesWhatIsHeardIntoTheField_AndReadAloudSpeaksEachSentence()
        Using form As New Form
            IniciaServico(0)
            Dim campo = FormComCampo(form)
            Assert.True(AzureServices.Instance.Configurado)
            ' The speech SDK's native libraries were copied beside the program.
            Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Microsoft.CognitiveServices.Speech.core.dll")))

            Ouve("olá mundo", "segunda frase")
            AzureServices.Instance.IniciarTranscricao(campo).Wait()
            ' The second phrase goes in at the caret, with a space after it.
            EsperaAte(Function() campo.Text.Contains("segunda"))
            Assert.Equal("olá mundosegunda frase ", campo.Text)
            Assert.True(AzureServices.Instance.isTranscricaoIniciada)
            AzureServices.Instance.PararTranscricao().Wait()
            Assert.False(AzureServices.Instance.isTranscricaoIniciada)

            Dim saida = Path.GetTempFileName()
            Environment.SetEnvironmentVariable("SPEECH_STANDIN_OUTPUT", saida)
            AzureServices.Instance.IniciarAudio("Olá. Tudo bem?").Wait()
            Assert.Equal({"Olá", " Tudo bem", ""}, File.ReadAllLines(saida))
            Assert.False(AzureServices.Instance.SitetizacaoAtiva)
        End Using
    End Sub

    <Fact>
    Public Sub VoiceMode_ActivationWordsTurnDictationOnAndOff()
        Using form As New Form
            IniciaServico(1)
            Dim campo = FormComCampo(form)
            Assert.Equal(AzureServices.EnumTipoTranscricao.AtivarPorVoz, AzureServices.Instance.TipoTranscricao)
            Dim botao = 0
            AddHandler AzureServices.Instance.AtualizaBotao, Sub() botao += 1
            ' Voice mode starts listening at Initialize; it listens again with this form as the one in use.
            AzureServices.Instance.PararTranscricao().Wait()
            Ouve("texto antes", "Ligar Ditado", "texto ditado", "desligar ditado", "texto depois")
            AzureServices.Instance.IniciarTranscricao(form).Wait()
            EsperaAte(Function() botao = 2)
            Application.DoEvents()
            Assert.Equal("texto ditado", campo.Text)
            Assert.False(AzureServices.Instance.transcricaoPorVozAtiva)
            ' Turned on again, dictation goes off by itself when the idle time (shortened here) runs out.
            AzureServices.Instance.IniciaTranscricaoVoz()
            Assert.True(AzureServices.Instance.transcricaoPorVozAtiva)
            DirectCast(Membro16(AzureServices.Instance, "temporizador"), Timers.Timer).Interval = 50
            EsperaAte(Function() Not AzureServices.Instance.transcricaoPorVozAtiva)
            Assert.False(AzureServices.Instance.transcricaoPorVozAtiva)
            ' Listening with no form in use, a spoken save still reaches the host.
            Dim operacao = -1
            AddHandler AzureServices.Instance.ExecutaOperacao, Sub(o, nome) operacao = o
            AzureServices.Instance.PararTranscricao().Wait()
            Ouve(AzureServices.Instance.Comandos(AzureServices.EnumComando.ParaGravar).First())
            AzureServices.Instance.IniciarTranscricao(Nothing).Wait()
            EsperaAte(Function() operacao = 1)
            Assert.Equal(1, operacao)
        End Using
    End Sub

    <Fact>
    Public Sub HotkeyMode_CtrlAltY_OnAPopUpForm_DictatesIntoTheFocusedField()
        Using form As New APopUpForm
            IniciaServico(2)
            Dim campo = FormComCampo(form)
            Dim titulo = form.Text
            Ouve("ditado por tecla")
            form.APopUpForm_KeyUp(form, New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.Y))
            EsperaAte(Function() campo.Text <> "")
            Assert.Equal("ditado por tecla", campo.Text)
            Assert.True(AzureServices.Instance.isTranscricaoIniciada)
            Assert.Contains("A ouvir ...", form.Text)

            form.APopUpForm_KeyUp(form, New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.Y))
            EsperaAte(Function() Not AzureServices.Instance.isTranscricaoIniciada)
            Assert.Equal(titulo, form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub NotConfigured_WithoutRegionAndKey_NothingIsHeardOrSpoken()
        Using form As New Form
            IniciaServico(0, configurado:=False, ouvido:={"não ouvido"})
            FormComCampo(form)
            Assert.False(AzureServices.Instance.Configurado)
            Dim saida = Path.GetTempFileName()
            Environment.SetEnvironmentVariable("SPEECH_STANDIN_OUTPUT", saida)
            AzureServices.Instance.IniciarAudio("nada").Wait()
            Assert.Equal("", File.ReadAllText(saida))
        End Using
    End Sub

End Class
