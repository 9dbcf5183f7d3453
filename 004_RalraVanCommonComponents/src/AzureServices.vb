Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports Microsoft.CognitiveServices.Speech
Imports Microsoft.CognitiveServices.Speech.Audio
Imports Timer = System.Timers.Timer

Public Class AzureServices

    ' Variáveis de configuração da classe
    Private Property CodeLang As String = String.Empty
    Private Property ConnectionString As String = String.Empty

    ' Instância singleton da classe
    Private Shared _instance As AzureServices

    ' Objetos de sincronização
    Private Shared timerElapsedLock As Object = New Object()
    Private Shared _lockObject As Object = New Object()

    ' Variáveis de trabalho da classe
    Private Property configuracao As SpeechConfig
    Private Property synthesizer As SpeechSynthesizer
    Private Property recognizer As SpeechRecognizer
    Private Property temporizador As Timer
    ''' <summary>
    ''' 300000 ms is five minutes.
    ''' </summary>
    Private ReadOnly Property temporizadorTempo As Integer = 300000
    Private Property controloAtual As Windows.Forms.Control
    Private Property formularioAtual As Windows.Forms.Control
    Private Property transcricaoPorClickAtiva As Boolean = False
    Private Property isJanelaComandoAberta As Boolean = False

    ' Configurções de comando (configura os comandos e os seus principais textos associados)
    Public Property Comandos As New Dictionary(Of EnumComando, List(Of String))

    ' Assinatura do Evento para o MainForm atualizar o botão de Transcição na toolbar
    Public Event AtualizaBotao()
    Public Event AbreModulo(nomeModulo As String, acao As Integer, parametrosModulo() As Object)
    Public Event ExecutaOperacao(operacao As Integer, nomeModulo As String)
    Public Event EnviaParaJanela(texto As String)

    ''' <summary>
    ''' ParaAtivar and ParaDesativar get entries in Comandos only in voice mode; every other value
    ''' is always added. Most commands use only the first phrase in their list.
    ''' </summary>
    Enum EnumComando
        ParaAtivar
        ParaDesativar
        ParaAbrirModulo
        ParaConsultarAmostras
        ParaConsultarBoletim
        ParaNovo
        ParaAlterar
        ParaGravar
        ParaEliminar
        ParaCancelar
        AbrirIssue
        RegistarTempos
    End Enum

    Enum EnumTipoTranscricao
        AtivarPorClick
        AtivarPorVoz
        ''' <summary>Dictation started and stopped with the keyboard shortcut (APopUpForm, Ctrl+Alt+Y).</summary>
        IniciarComAF9
    End Enum


    ''' <summary>
    ''' Entries are compared with full type names, so a subclass is accepted only if its own name is
    ''' listed, or its parent's is.
    ''' </summary>
    Private Shared ReadOnly Property listaTiposCamposTexto As New List(Of String) From {
        "RalraVan.CommonComponents.MyRichTextEditor",
        "RalraVan.CommonComponents.myIGTextbox",
        "RalraVan.CommonComponents.ComponentesVisuais.MyTextEdit",
        "Lanletia.FrameWork.ComponentesVisuais.MyTextBox",
        "DevExpress.XtraRichEdit.RichEditControl",
        "DevExpress.XtraEditors.ButtonEdit",
        "DevExpress.XtraEditors.TextEdit",
        "DevExpress.XtraEditors.TextBoxMaskBox",
        "DevExpress.XtraEditors.MemoEdit",
        "AMS_Framework.myIGTextbox",
        "System.Windows.Forms.RichTextBox",
        "Infragistics.Win.EmbeddableTextBoxWithUIPermissions"
    }

    ' Propriedade que expoem se o AzureServices foi inicializado com sucesso.
    Public Shared ReadOnly Property Instance As AzureServices
        Get
            ' This is Nothing until Initialize runs, and each Initialize call replaces the
            ' instance.
            Return _instance
        End Get
    End Property

    Private Property _isConfigurado As Boolean = False
    Public ReadOnly Property Configurado As Boolean
        Get
            Return _isConfigurado
        End Get
    End Property

    Private Property _tipoTranscricao As EnumTipoTranscricao = EnumTipoTranscricao.AtivarPorClick
    Public ReadOnly Property TipoTranscricao As EnumTipoTranscricao
        Get
            Return _tipoTranscricao
        End Get
    End Property

    Private Property _sitetizacaoAtiva As Boolean = False
    Public ReadOnly Property SitetizacaoAtiva As Boolean
        Get
            Return _sitetizacaoAtiva
        End Get
    End Property

    ' Construtor da classe
    Private Sub New(connectionString As String, codeLang As String)
        Me.ConnectionString = connectionString
        Me.CodeLang = codeLang
        _isConfigurado = ConfigurarServicoAzure()
    End Sub

    '  Método que insere o objecto singleton
    Public Shared Sub Initialize(connectionString As String, codeLang As String)
        SyncLock _lockObject
            ' The constructor runs the whole configuration inside the lock, including copying the
            ' DLLs and, in voice mode, starting to listen.
            _instance = New AzureServices(connectionString, codeLang)
        End SyncLock
    End Sub

    ' Método que realiza a configuração da classe
    Public Function ConfigurarServicoAzure() As Boolean
        ' Variáveis de acesso
        Dim serviceRegion As String = BUtils.ACStr(Configurations.GetValorChave(ConnectionString, "Azure", "RegiaoVozParaTexto"))
        Dim subscriptionKey As String = BUtils.ACStr(Configurations.GetValorChave(ConnectionString, "Azure", "ChaveVozParaTexto"))

        ' Verificar se os valores estão preenchidos
        If String.IsNullOrEmpty(serviceRegion) OrElse String.IsNullOrEmpty(subscriptionKey) Then
            ' A missing region or key leaves the instance unconfigured without raising, so
            ' Configurado stays False.
            Return False
        End If

        ' Copiar run-times
        If CopiaRuntimes() = False Then Return False

        Try
            ' Criar comandos
            Comandos.Add(EnumComando.ParaAbrirModulo, {DictionaryController.Instance.GetDictionaryValue("Abrir Módulo")}.ToList)
            Comandos.Add(EnumComando.ParaConsultarAmostras, {DictionaryController.Instance.GetDictionaryValue("Consultar Amostra")}.ToList)
            Comandos.Add(EnumComando.ParaConsultarBoletim, {DictionaryController.Instance.GetDictionaryValue("Consultar Boletim")}.ToList)
            Comandos.Add(EnumComando.ParaAlterar, {DictionaryController.Instance.GetDictionaryValue("Executa Alterar")}.ToList)
            Comandos.Add(EnumComando.ParaCancelar, {DictionaryController.Instance.GetDictionaryValue("Executa Cancelar")}.ToList)
            Comandos.Add(EnumComando.ParaEliminar, {DictionaryController.Instance.GetDictionaryValue("Executa Eliminar")}.ToList)
            Comandos.Add(EnumComando.ParaGravar, {DictionaryController.Instance.GetDictionaryValue("Executa Gravar")}.ToList)
            Comandos.Add(EnumComando.ParaNovo, {DictionaryController.Instance.GetDictionaryValue("Executa Novo")}.ToList)
            Comandos.Add(EnumComando.AbrirIssue, {
                                         String.Format(DictionaryController.Instance.GetDictionaryValue("Abrir {0}"), "Issue"),
                                         String.Format(DictionaryController.Instance.GetDictionaryValue("Abrir {0}"), "Echo"),
                                         String.Format(DictionaryController.Instance.GetDictionaryValue("Abrir {0}"), "Isso")
                                         }.ToList)
            Comandos.Add(EnumComando.RegistarTempos, {
                                         DictionaryController.Instance.GetDictionaryValue("Registar")
                                         }.ToList)

            ' Configura o reconhecimento por fala
            configuracao = SpeechConfig.FromSubscription(subscriptionKey, serviceRegion)
            configuracao.SpeechRecognitionLanguage = CodeLang
            configuracao.SpeechSynthesisLanguage = CodeLang
            configuracao.EnableDictation()

            ' Define a textoRecebido do temporizador
            ' The mode is read here, so the check below sees the configured one.
            _tipoTranscricao = BUtils.ACInt(Configurations.GetValorChave(ConnectionString, "Azure", "TipoTranscricao"))
            If TipoTranscricao = EnumTipoTranscricao.AtivarPorVoz Then
                temporizador = New Timer(temporizadorTempo)
                AddHandler temporizador.Elapsed, Sub(source As Object, e As Timers.ElapsedEventArgs)
                                                     SyncLock timerElapsedLock
                                                         If transcricaoPorVozAtiva Then
                                                             transcricaoPorVozAtiva = False
                                                             MessageController.Instance.ShowMessage(
                                                             "Trancrição por Voz desligada por inatividade",
                                                             MessageController.enumIcon.Information)
                                                         End If

                                                     End SyncLock
                                                 End Sub
            End If
        Catch ex As Exception
            BError.LogSystemError("Ocorreu um erro ao inicializar os Serviços Cognitivos: " & ex.Message)
            Return False
        End Try

        ' Inicia a trancrição caso esteja parametrizado por voz
        If TipoTranscricao = EnumTipoTranscricao.AtivarPorVoz Then
            ' Unlike Add, indexer assignment replaces an existing entry.
            Comandos(EnumComando.ParaAtivar) = {DictionaryController.Instance.GetDictionaryValue(BUtils.ACStr(Configurations.GetValorChave(ConnectionString, "Azure", "TextoParaAtivar")))}.ToList
            Comandos(EnumComando.ParaDesativar) = {DictionaryController.Instance.GetDictionaryValue(BUtils.ACStr(Configurations.GetValorChave(ConnectionString, "Azure", "TextoParaDesativar")))}.ToList
            ' Listening starts with no target control. The task is not awaited, so this method
            ' returns before the recognizer is running.
            IniciarTranscricao(Nothing)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Método que copia os Runtimes da DLL Vozes, como é um Assembly de Terceiros, os run-times não são copiados na Compilação.
    ''' </summary>
    Private Function CopiaRuntimes() As Boolean
        Try
            ' The native Speech core and audio DLLs are copied from runtimes\win-x64 or
            ' runtimes\win-x86 next to the executable, overwriting any copy already there. The
            ' caller does this before SpeechConfig is first used.
            If Environment.Is64BitProcess Then
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "runtimes", "win-x64", "native", "Microsoft.CognitiveServices.Speech.core.dll"), System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Microsoft.CognitiveServices.Speech.core.dll"), True)
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "runtimes", "win-x64", "native", "Microsoft.CognitiveServices.Speech.extension.audio.sys.dll"), System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Microsoft.CognitiveServices.Speech.extension.audio.sys.dll"), True)
            Else
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "runtimes", "win-x86", "native", "Microsoft.CognitiveServices.Speech.core.dll"), System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Microsoft.CognitiveServices.Speech.core.dll"), True)
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "runtimes", "win-x86", "native", "Microsoft.CognitiveServices.Speech.extension.audio.sys.dll"), System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Microsoft.CognitiveServices.Speech.extension.audio.sys.dll"), True)
            End If
            Return True
        Catch ex As Exception
            ' Any failure, such as a missing source file, returns False, and configuration stops
            ' before the commands are built.
            BError.LogSystemError("Ocorreu um erro ao obter dll's dos Serviços Cognitivos.")
            Return False
        End Try
    End Function

    ' Método que recebe a resposta proveniente dos Servidores MCS e trata a resposta
    Private Sub ReconhecimentoRecebido(sender As Object, e As SpeechRecognitionEventArgs)
        ' Verificar se o reconhecimento foi bem-sucedido
        If e.Result.Reason <> ResultReason.RecognizedSpeech Then Return

        ' Only RecognizedSpeech results reach this point; NoMatch and other reasons are ignored.
        ' This caller does not use the command flag.
        Dim textoRecebido As String = BUtils.ACStr(e.Result.Text)
        Dim executouComando = False

        ' Trata o texto detetado (envia mensagem, marca no campo ativo, executa comando, ...)
        TrataTextoDetatado(textoRecebido, False, executouComando)
    End Sub

    ''' <summary>
    ''' Método que trata o tesxto recebido, ou seja, envia mensagem, marca no campo ativo ou aciona um comando.
    ''' </summary>
    Public Sub TrataTextoDetatado(textoDetetado As String, forcaTranscricao As Boolean, ByRef executouComando As Boolean)
        ' Limpa a string do Resultado do Reconhecimento e verifica se é vazia
        Dim textoRecebido As String = textoDetetado
        If String.IsNullOrEmpty(textoRecebido) Then Return

        ' Callback para enviar o texto detetado para quem esta a ouvir
        If TipoTranscricao = EnumTipoTranscricao.AtivarPorClick AndAlso forcaTranscricao = False AndAlso isJanelaComandoAberta = True Then
            RaiseEvent EnviaParaJanela(textoRecebido)
            Return
        End If

        ' Verifica se isto é 'Ativar' Transcrição, Transcrição por Voz tem que estar desligada
        If TipoTranscricao = EnumTipoTranscricao.AtivarPorVoz OrElse forcaTranscricao Then
            If TipoTranscricao = EnumTipoTranscricao.AtivarPorVoz Then
                ' ParaAtivar and ParaDesativar exist in Comandos only in voice mode, which the
                ' enclosing check guarantees; otherwise the indexer would throw
                ' KeyNotFoundException. The whole utterance must equal the phrase, ignoring case.
                If textoRecebido.ToLower().Equals(Comandos(AzureServices.EnumComando.ParaAtivar)?.FirstOrDefault()?.ToLower()) Then
                    IniciaTranscricaoVoz()
                    executouComando = True
                    Return
                End If
            End If

            ' Verifica se isto é 'Desativar' Transcrição, Transcrição por Voz tem que estar ligado
            If TipoTranscricao = EnumTipoTranscricao.AtivarPorVoz Then
                If textoRecebido.ToLower().Equals(Comandos(AzureServices.EnumComando.ParaDesativar)?.FirstOrDefault()?.ToLower()) Then
                    PararTranscricaoVoz()
                    executouComando = True
                    Return
                End If
            End If

            ' In voice mode, commands are read only while dictation is off. Once dictation is on,
            ' speech goes to the command window or to the field. A forced call reads commands
            ' either way.
            If transcricaoPorVozAtiva = False OrElse forcaTranscricao Then
                ' This needs at least three words. After the phrase is removed, the remainder
                ' keeps its leading space. Example: if the phrase is "abrir módulo", then "abrir
                ' módulo clientes" raises " clientes".
                If textoRecebido.ToLower().Contains(Comandos(EnumComando.ParaAbrirModulo)?.FirstOrDefault()?.ToLower()) AndAlso textoRecebido.Split(" "c).Count >= 3 Then
                    ' New Object(3) {} holds four empty slots, indexes 0 to 3.
                    RaiseEvent AbreModulo(textoRecebido.ToLower().Replace(Comandos(EnumComando.ParaAbrirModulo)?.FirstOrDefault()?.ToLower(), ""), -1, New Object(3) {})
                    executouComando = True
                    Return

                ElseIf textoRecebido.ToLower().StartsWith(Comandos(EnumComando.ParaConsultarAmostras)?.FirstOrDefault()?.ToLower()) AndAlso textoRecebido.Trim.Split(" "c).Count >= 3 AndAlso IsNumeric(textoRecebido.Trim.Split(" "c).LastOrDefault()) Then
                    ' Dim param(3) gives four slots, 0 to 3; only slot 0 carries the sample
                    ' number.
                    Dim param(3) As Object
                    param(0) = BUtils.ACInt(textoRecebido.Trim.Split(" "c).LastOrDefault())
                    RaiseEvent AbreModulo("ams_amostras.frmamostras", 2, param)
                    executouComando = True
                    Return

                ElseIf textoRecebido.ToLower().StartsWith(Comandos(EnumComando.ParaConsultarBoletim)?.FirstOrDefault()?.ToLower()) AndAlso textoRecebido.Trim.Split(" "c).Count >= 3 Then
                    Dim param(3) As Object
                    param(0) = BUtils.ACInt(textoRecebido.ToLower().Replace(Comandos(EnumComando.ParaConsultarBoletim)?.FirstOrDefault()?.ToLower(), ""))
                    RaiseEvent AbreModulo("ams_amostras.frmboletins", 1, param)
                    executouComando = True
                    Return

                ElseIf textoRecebido.ToLower().Contains(Comandos(EnumComando.ParaAlterar)?.FirstOrDefault()?.ToLower()) Then
                    RaiseEvent ExecutaOperacao(3, formularioAtual?.Name)
                    executouComando = True
                    Return

                ElseIf textoRecebido.ToLower().Contains(Comandos(EnumComando.ParaNovo)?.FirstOrDefault()?.ToLower()) Then
                    RaiseEvent ExecutaOperacao(0, formularioAtual?.Name)
                    executouComando = True
                    Return

                ElseIf textoRecebido.ToLower().Contains(Comandos(EnumComando.ParaCancelar)?.FirstOrDefault()?.ToLower()) Then
                    RaiseEvent ExecutaOperacao(2, formularioAtual?.Name)
                    executouComando = True
                    Return

                ElseIf textoRecebido.ToLower().Contains(Comandos(EnumComando.ParaGravar)?.FirstOrDefault()?.ToLower()) Then
                    RaiseEvent ExecutaOperacao(1, formularioAtual?.Name)
                    executouComando = True
                    Return

                ElseIf textoRecebido.ToLower().Contains(Comandos(EnumComando.ParaEliminar)?.FirstOrDefault()?.ToLower()) Then
                    RaiseEvent ExecutaOperacao(4, formularioAtual?.Name)
                    executouComando = True
                    Return

                ElseIf Comandos(EnumComando.AbrirIssue)?.Exists(Function(c) textoRecebido.ToLower().StartsWith(c.ToLower())) Then
                    executouComando = ExecutaComandoAbrirIssue(textoRecebido)
                    Return

                ElseIf Comandos(EnumComando.RegistarTempos)?.Exists(Function(c) textoRecebido.ToLower().StartsWith(c.ToLower())) Then
                    ' Without the description word nothing is raised, and the text is still not
                    ' typed into the field.
                    If textoRecebido.ToLower().Contains(DictionaryController.Instance.GetDictionaryValue("Descrição").ToLower()) Then
                        executouComando = ExecutaComandoRegistoTempo(textoRecebido)
                    End If

                    Return
                Else
                    ' Text in this block that matches no command is dropped here and never typed.
                    Return
                End If
            ElseIf transcricaoPorVozAtiva Then
                ' Sendo a Transcrição Voz Ativa, verifica se é para enviar para Janela de Comando
                If isJanelaComandoAberta Then
                    RaiseEvent EnviaParaJanela(textoRecebido)
                    Return
                End If

                ' Validar Campo
                If formularioAtual IsNot Nothing Then
                    controloAtual = ValidaCampo(formularioAtual)
                    If controloAtual Is Nothing Then Return
                End If
            End If
        End If

        ' Atualiza / Marca Texto no Campo
        SetValorCampo(textoRecebido)
    End Sub

    Private Function ExecutaComandoAbrirIssue(textoDetetado As String) As Boolean
        ' Only the shape is checked here: two words, then digits. The caller has already matched
        ' the words. Example: "abrir issue 57" yields 57. If the number is not the third word, the
        ' method returns False.
        Dim pattern As String = "^\w+\s+\w+\s+(\d+)"
        Dim match As Match = Regex.Match(textoDetetado.ToLower, pattern)

        If match.Success Then
            Dim number = match.Groups(1).Value
            Dim param(1) As Object
            Select Case number
                Case number
                    If IsNumeric(number) Then
                        param(0) = BUtils.ACInt(number)
                        RaiseEvent AbreModulo("Lanletia.QuavaTia.QMS.Modulo.GestorIssuesFormulario", 2, param)
                        Return True
                    End If
            End Select
        End If

        Return False
    End Function

    Private Function ExecutaComandoRegistoTempo(textoDetetado As String) As Boolean
        Try
            ' The match runs on lower-cased text. Example, with the phrases "registar" and
            ' "descrição": "registar 30 min na issue 12 descrição rever lote" gives timeValue 30,
            ' timeUnit "min", issueNumber 12 and description "rever lote". Only the unit's prefix
            ' must match, so "2 horas" reads as 2 h.
            Dim pattern As String = $"{DictionaryController.Instance.GetDictionaryValue("Registar").ToLower()}\s(?<timeValue>\d+)\s(?<timeUnit>min|h).*?\S+\s(?<issueNumber>\d+).*?{DictionaryController.Instance.GetDictionaryValue("Descrição").ToLower()}\s(?<description>.+)$"
            Dim match As Match = Regex.Match(textoDetetado.ToLower, pattern)

            If match.Success Then
                ' A time value or issue number of zero, or one that does not parse, returns False.
                If BUtils.ACInt(match.Groups("timeValue").Value) > 0 AndAlso BUtils.ACInt(match.Groups("issueNumber").Value) > 0 Then
                    ' Dim param(10) gives eleven slots, 0 to 10. Only 0, 1, 7, 8 and 9 are filled;
                    ' the rest stay Nothing.
                    Dim param(10) As Object
                    param(0) = BUtils.ACInt(match.Groups("issueNumber").Value) ' numero
                    ' The value is "t" when the task word appears anywhere in the text, otherwise
                    ' "i".
                    If textoDetetado.ToLower.Contains(DictionaryController.Instance.GetDictionaryValue("Tarefa").ToLower()) Then
                        param(1) = "t"
                    Else
                        param(1) = "i"
                    End If
                    If BUtils.ACStr(match.Groups("timeUnit").Value) = "h" Then
                        param(8) = BUtils.ACInt(match.Groups("timeValue").Value)
                        param(9) = "h"
                    Else
                        param(8) = BUtils.ACInt(match.Groups("timeValue").Value)
                        param(9) = "m"
                    End If

                    ' The description comes from the lower-cased copy, so its original casing is
                    ' lost.
                    param(7) = BUtils.ACStr(match.Groups("description").Value)
                    RaiseEvent AbreModulo("Lanletia.QuavaTia.QMS.Modulo.GestorIssuesFormulario", 1, param)
                    Return True
                End If
            End If
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Método que gere a TextoRecebido de inicialização das Transcrição por Voz
    ''' </summary>
    Public Sub IniciaTranscricaoVoz()
        ' Despoleta alteração de estado da Transcrição por Voz
        If Not TranscricaoPorVozAtiva Then
            ' Só inicia o contador para ver se o serviço é automaticamente desligado
            ' The count starts again on the timer that voice mode set up with its handler.
            temporizador?.Stop()
            temporizador?.Start()
            transcricaoPorVozAtiva = True
        End If

        ' Atualiza o MainForm para Atualizar o Botão
        RaiseEvent AtualizaBotao()
    End Sub

    ''' <summary>
    ''' Método que gere a TextoRecebido de paragem das Transcrição por Voz
    ''' </summary>
    Public Sub PararTranscricaoVoz()
        If transcricaoPorVozAtiva Then
            transcricaoPorVozAtiva = False
        End If

        ' Atualiza o MainForm para Atualizar o Botão
        RaiseEvent AtualizaBotao()
    End Sub

    ''' <summary>
    ''' Método que permite validar se o controlo ativo é um campo válido para inserir texto
    ''' </summary>
    Public Function ValidaCampo(controlo As Windows.Forms.Control) As Windows.Forms.Control
        Try
            ' This walks down through the ActiveControl of nested containers until it finds a text
            ' field. A read-only field, a control that is neither container nor text field, or
            ' Nothing gives Nothing.
            If controlo IsNot Nothing Then
                If IsCampoTexto(controlo) Then
                    If IsReadOnly(controlo) Then
                        Return Nothing
                    Else
                        Return controlo
                    End If
                ElseIf TypeOf controlo Is Windows.Forms.ContainerControl Then
                    Return ValidaCampo(DirectCast(controlo, Windows.Forms.ContainerControl).ActiveControl)
                End If
            End If
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Método que permite parar o serviço de Sintetização da Voz.
    ''' </summary>
    Public Sub CancelarSintese()
        ' The flag is cleared first so that IniciarAudio stops before its next sentence.
        ' StopSpeakingAsync is not awaited.
        If SitetizacaoAtiva = True Then
            _sitetizacaoAtiva = False
            synthesizer.StopSpeakingAsync()
            MessageController.Instance.ShowMessage(DictionaryController.Instance.GetDictionaryValue("Serviço de Transcrição Texto - Voz Terminado"), MessageController.enumIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Método que permite detetar se um campo é válido para inserir texto.
    ''' </summary>
    Private Shared Function IsCampoTexto(control As Windows.Forms.Control) As Boolean
        ' A control that is not listed is still accepted when its parent's type is listed. A
        ' control with no parent yields False.
        If Not listaTiposCamposTexto.Contains(control.GetType().ToString()) Then Return listaTiposCamposTexto.Contains(control.Parent?.GetType().ToString())
        Return True
    End Function

    ''' <summary>
    ''' Método que permite detetar se um campo é editável
    ''' </summary>
    Private Shared Function IsReadOnly(control As Windows.Forms.Control) As Boolean
        ' ReadOnly is read by reflection, so any control with a public ReadOnly property is
        ' covered. A control without one is treated as editable.
        Dim readOnlyProperty = control.GetType().GetProperty("ReadOnly")

        If readOnlyProperty IsNot Nothing Then
            Return CBool(readOnlyProperty.GetValue(control))
        End If

        Return False
    End Function

    ''' <summary>
    ''' Método que permite inserir o texto no controlo com o foco.
    ''' </summary>
    Private Function SetValorCampo(textoDetetado As String) As Boolean
        Try
            ' Atualiza Texto no Campo
            If controloAtual IsNot Nothing Then
                ' The Recognized event arrives on a Speech SDK worker thread, so every read and
                ' write of the control goes through Invoke onto the control's UI thread.
                controloAtual.Invoke(Function()
                                         If Not String.IsNullOrEmpty(textoDetetado) Then
                                             ' Verifica se já foi ditado texto
                                             If Not String.IsNullOrEmpty(controloAtual.Text) Then
                                                 ' A trailing space is added only when the field
                                                 ' already holds text. Example: with the caret at the
                                                 ' end of "abc", dictating "ola" gives "abcola ", and
                                                 ' the space is ready for the next phrase.
                                                 textoDetetado = $"{textoDetetado} "
                                             End If

                                             ' Massaja Controlos RichEdit
                                             Select Case controloAtual.GetType.ToString
                                                 Case "RalraVan.CommonComponents.MyRichTextEditor"
                                                     With TryCast(controloAtual, MyRichTextEditor)
                                                         ' When txtEditText is Nothing, the control falls
                                                         ' through to the next Select Case and ends in Case
                                                         ' Else.
                                                         If .txtEditText IsNot Nothing Then
                                                             ' Obtém a posição actual do cursor
                                                             Dim cursorPosition As DevExpress.XtraRichEdit.API.Native.DocumentPosition = .txtEditText.Document.CaretPosition

                                                             ' Inicia operação de edição
                                                             Dim sub_doc As DevExpress.XtraRichEdit.API.Native.SubDocument = cursorPosition.BeginUpdateDocument()

                                                             ' Insere o texto na posição actual do cursor
                                                             sub_doc.InsertText(cursorPosition, textoDetetado)

                                                             ' Termina operação de edição
                                                             cursorPosition.EndUpdateDocument(sub_doc)

                                                             Return True
                                                         End If
                                                     End With
                                                 Case "DevExpress.XtraRichEdit.RichEditControl"
                                                     With TryCast(controloAtual, DevExpress.XtraRichEdit.RichEditControl)
                                                         ' Obtém a posição actual do cursor
                                                         Dim cursorPosition As DevExpress.XtraRichEdit.API.Native.DocumentPosition = .Document.CaretPosition

                                                         ' Inicia operação de edição
                                                         Dim sub_doc As DevExpress.XtraRichEdit.API.Native.SubDocument = cursorPosition.BeginUpdateDocument()

                                                         ' Insere o texto na posição actual do cursor
                                                         sub_doc.InsertText(cursorPosition, textoDetetado)

                                                         ' Termina operação de edição
                                                         cursorPosition.EndUpdateDocument(sub_doc)

                                                         Return True
                                                     End With
                                             End Select

                                             ' Massaja Controlos RichTextBox
                                             Select Case controloAtual.GetType().ToString
                                                 ' This control's text is read from EditText and its
                                                 ' caret from MaskBoxSelectionStart, not from Text
                                                 ' and SelectionStart.
                                                 Case "DevExpress.XtraEditors.TextBoxMaskBox" ' Editor de Texto
                                                     With TryCast(controloAtual, DevExpress.XtraEditors.TextBoxMaskBox)
                                                         ' Obtém a posição actual do cursor
                                                         Dim selStart As Integer = .MaskBoxSelectionStart

                                                         ' Insere o texto no controlo
                                                         controloAtual.Text = .EditText.Insert(selStart, textoDetetado)

                                                         ' Atualiza a posição do cursor para o fim da palavra inserida
                                                         .MaskBoxSelectionStart = selStart + textoDetetado.Length

                                                         Return True
                                                     End With
                                                 ' Assigning Text moves the caret, so each case saves
                                                 ' the selection start first and then puts the caret
                                                 ' after the inserted text.
                                                 Case "DevExpress.XtraEditors.MemoEdit" ' Caixa de Texto
                                                     With TryCast(controloAtual, DevExpress.XtraEditors.MemoEdit)
                                                         ' Obtém a posição actual do cursor
                                                         Dim selStart As Integer = .SelectionStart

                                                         ' Insere o texto no controlo
                                                         controloAtual.Text = controloAtual.Text.Insert(selStart, textoDetetado)

                                                         ' Atualiza a posição do cursor para o fim da palavra inserida
                                                         .SelectionStart = selStart + textoDetetado.Length

                                                         Return True
                                                     End With
                                                 Case "DevExpress.XtraEditors.ButtonEdit" ' Obteção de Cliente
                                                     With TryCast(controloAtual, DevExpress.XtraEditors.ButtonEdit)
                                                         ' Obtém a posição actual do cursor
                                                         Dim selStart As Integer = .SelectionStart

                                                         ' Insere o texto no controlo
                                                         controloAtual.Text = .Text.Insert(selStart, textoDetetado)

                                                         ' Atualiza a posição do cursor para o fim da palavra inserida
                                                         .SelectionStart = selStart + textoDetetado.Length

                                                         Return True
                                                     End With
                                                 Case "DevExpress.XtraEditors.TextEdit" ' Caixa de Texto
                                                     With TryCast(controloAtual, DevExpress.XtraEditors.TextEdit)
                                                         ' Obtém a posição actual do cursor
                                                         Dim selStart As Integer = .SelectionStart

                                                         ' Insere o texto no controlo
                                                         controloAtual.Text = controloAtual.Text.Insert(selStart, textoDetetado)

                                                         ' Atualiza a posição do cursor para o fim da palavra inserida
                                                         .SelectionStart = selStart + textoDetetado.Length

                                                         Return True
                                                     End With
                                                 Case "RalraVan.CommonComponents.ComponentesVisuais.MyTextEdit"
                                                     With TryCast(controloAtual, RalraVan.CommonComponents.ComponentesVisuais.MyTextEdit)
                                                         ' Obtém a posição actual do cursor
                                                         Dim selStart As Integer = .SelectionStart

                                                         ' Insere o texto no controlo
                                                         controloAtual.Text = controloAtual.Text.Insert(selStart, textoDetetado)

                                                         ' Atualiza a posição do cursor para o fim da palavra inserida
                                                         .SelectionStart = selStart + textoDetetado.Length

                                                         Return True
                                                     End With
                                                 Case "RalraVan.CommonComponents.myIGTextbox"
                                                     With TryCast(controloAtual, myIGTextbox)
                                                         ' Obtém a posição actual do cursor
                                                         Dim selStart As Integer = .SelectionStart

                                                         ' Insere o texto no controlo
                                                         controloAtual.Text = controloAtual.Text.Insert(selStart, textoDetetado)

                                                         ' Atualiza a posição do cursor para o fim da palavra inserida
                                                         .SelectionStart = selStart + textoDetetado.Length

                                                         Return True
                                                     End With
                                                 Case "System.Windows.Forms.RichTextBox"
                                                     With TryCast(controloAtual, System.Windows.Forms.RichTextBox)
                                                         ' Obtém a posição actual do cursor
                                                         Dim selStart As Integer = .SelectionStart

                                                         ' Insere o texto no controlo
                                                         controloAtual.Text = controloAtual.Text.Insert(selStart, textoDetetado)

                                                         ' Atualiza a posição do cursor para o fim da palavra inserida
                                                         .SelectionStart = selStart + textoDetetado.Length

                                                         Return True
                                                     End With
                                                 Case "Infragistics.Win.EmbeddableTextBoxWithUIPermissions"
                                                     With TryCast(controloAtual, Infragistics.Win.EmbeddableTextBoxWithUIPermissions)
                                                         ' Obtém a posição actual do cursor
                                                         Dim selStart As Integer = .SelectionStart

                                                         ' Insere o texto no controlo
                                                         controloAtual.Text = controloAtual.Text.Insert(selStart, textoDetetado)

                                                         ' Atualiza a posição do cursor para o fim da palavra inserida
                                                         .SelectionStart = selStart + textoDetetado.Length

                                                         Return True
                                                     End With
                                                 ' Types with no case of their own append at the end
                                                 ' with a leading space and ignore the caret.
                                                 ' Example: "abc" plus "ola" gives "abc ola ", and an
                                                 ' empty field gives " ola". This branch also takes
                                                 ' MyRichTextEditor when txtEditText is Nothing, and
                                                 ' listed types without a case, such as
                                                 ' Lanletia.FrameWork.ComponentesVisuais.MyTextBox.
                                                 Case Else
                                                     ' Insere o texto no final
                                                     controloAtual.Text = $"{BUtils.ACStr(controloAtual.Text)} {textoDetetado}"

                                                     ' Atualiza o foco no controlo
                                                     controloAtual.Select()

                                                     Return True
                                             End Select
                                         End If
                                     End Function)
            End If
            ' This returns True also when there is no current control, and when the Invoke body
            ' inserted nothing.
            Return True
        Catch ex As Exception
            BError.LogSystemError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Método que permite atualizar o formulárioAtual ativo.
    ''' </summary>
    Public Sub AtualizaFormularioAtual(form As Windows.Forms.Control)
        formularioAtual = form
    End Sub

    ''' <summary>
    ''' Propriedade que permite obter e atualizar a TextoRecebido da captação de voz.
    ''' </summary>
    Public Property isTranscricaoIniciada As Boolean
        Get
            Return transcricaoPorClickAtiva
        End Get
        Set(value As Boolean)
            If transcricaoPorClickAtiva <> value Then
                transcricaoPorClickAtiva = value
                ' Messages appear here only in click mode; voice mode reports through
                ' transcricaoPorVozAtiva.
                If TipoTranscricao = EnumTipoTranscricao.AtivarPorClick Then
                    If transcricaoPorClickAtiva Then
                        MessageController.Instance.ShowMessage(DictionaryController.Instance.GetDictionaryValue("Serviço de Transcrição Voz-Texto Iniciado"), MessageController.enumIcon.Information)
                    Else
                        MessageController.Instance.ShowMessage(DictionaryController.Instance.GetDictionaryValue("Serviço de Transcrição Voz-Texto Terminado"), MessageController.enumIcon.Information)
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que permite obter e atualizar a TextoRecebido da captação de voz.
    ''' </summary>
    Private Property _transcricaoPorVozAtiva As Boolean = False
    Public Property transcricaoPorVozAtiva As Boolean
        Get
            Return _transcricaoPorVozAtiva
        End Get
        Set(value As Boolean)
            ' A message is shown only on a real change, so repeated sets are silent.
            If _transcricaoPorVozAtiva <> value Then
                _transcricaoPorVozAtiva = value
                If _transcricaoPorVozAtiva Then
                    MessageController.Instance.ShowMessage(DictionaryController.Instance.GetDictionaryValue("Serviço de Transcrição Voz-Texto Iniciado"), MessageController.enumIcon.Information)
                Else
                    MessageController.Instance.ShowMessage(DictionaryController.Instance.GetDictionaryValue("Serviço de Transcrição Voz-Texto Terminado"), MessageController.enumIcon.Information)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Método que verifica se um campo é válido para introduzir o texto.
    ''' </summary>
    Public Function CampoValido(campo As Windows.Forms.Control) As Boolean
        If campo Is Nothing Then
            MessageController.Instance.ShowMessage(DictionaryController.Instance.GetDictionaryValue("O campo Selecionado não permite a Transcição Voz-Texto"), MessageController.enumIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Método que permite atualizar o estado da janela de Comando e atualiza o click (caso seja click).
    ''' </summary>
    Public Sub AtualizaEstadoJanela(estado As Boolean)
        isJanelaComandoAberta = estado

        ' Verifica se esta por click e para a transcrição
        If TipoTranscricao = EnumTipoTranscricao.AtivarPorClick AndAlso estado = False AndAlso transcricaoPorClickAtiva = True Then
            ' The backing field is cleared here so that the setter in PararTranscricao finds no
            ' change, and no stop message is shown.
            transcricaoPorClickAtiva = False
            ' Stopping runs on a pool thread and is not awaited, so AtualizaBotao is raised before
            ' the recognizer has actually stopped.
            Task.Run(Function() PararTranscricao())
            RaiseEvent AtualizaBotao()
        End If
    End Sub

    Public Function GetEstadoJanela() As Boolean
        Return isJanelaComandoAberta
    End Function

    ''' <summary>
    ''' Método que permite iniciar o Servico de Transcrição
    ''' </summary>
    Public Async Function IniciarTranscricao(controlo As Windows.Forms.Control) As Task
        ' Carrega Campo
        controloAtual = controlo
        formularioAtual = controlo

        ' Só deve avançar se ainda não estiver aberto
        If isTranscricaoIniciada = True AndAlso TipoTranscricao <> EnumTipoTranscricao.AtivarPorClick Then Return

        ' Executa a Tarefa
        Try
            ' Cria a instância do recognizer
            recognizer = New SpeechRecognizer(configuracao, AudioConfig.FromDefaultMicrophoneInput())

            ' Adiciona o evento de tratamento de reconhecimento
            AddHandler recognizer.Recognized, AddressOf Me.ReconhecimentoRecebido

            ' Gravação iniciada
            Await recognizer.StartContinuousRecognitionAsync()

            ' Gravação iniciada
            isTranscricaoIniciada = True
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Método que permite parar o Servico de Transcrição
    ''' </summary>
    Public Async Function PararTranscricao() As Task
        ' Executa a Tarefa
        Try
            ' Without a recognizer the exception is logged, and the flag still goes False.
            Await recognizer.StopContinuousRecognitionAsync()
            RemoveHandler recognizer.Recognized, AddressOf Me.ReconhecimentoRecebido
        Catch ex As Exception
            BError.LogSystemError(ex)
        Finally
            ' Gravação iniciada
            isTranscricaoIniciada = False
        End Try
    End Function

    ''' <summary>
    ''' Método que permite ouvir um Texto
    ''' </summary>
    Public Async Function IniciarAudio(textoRecebido As String) As Task
        Try
            ' This reads the shared instance, so Initialize must have run.
            If Instance.Configurado Then
                ' Liga serviço
                _sitetizacaoAtiva = True
                MessageController.Instance.ShowMessage(DictionaryController.Instance.GetDictionaryValue("Serviço de Transcrição Texto - Voz Iniciado"), MessageController.enumIcon.Information)

                ' Inicia a síntese de voz
                synthesizer = New SpeechSynthesizer(configuracao, AudioConfig.FromDefaultSpeakerOutput)
                textoRecebido = textoRecebido.Replace(vbCrLf, " ")
                ' Example: "Olá. Tudo bem?" splits into "Olá", " Tudo bem" and "".
                Dim frases = textoRecebido.Split(New String() {".", "!", "?", ";"}, StringSplitOptions.None)

                For Each frase In frases.ToList
                    ' The flag is checked before each fragment, so CancelarSintese takes effect at
                    ' a sentence boundary.
                    If _sitetizacaoAtiva Then
                        Await synthesizer.StartSpeakingTextAsync(frase)
                    End If
                Next
            End If
        Catch ex As Exception
            BError.LogSystemError(ex)
        Finally
            ' The flag is reset even after an error, so SitetizacaoAtiva is False once this
            ' returns.
            _sitetizacaoAtiva = False
        End Try


    End Function

End Class
