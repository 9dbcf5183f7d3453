' Sets up AI text assistance for DevExpress controls from settings stored in the database. Inicia
' must run first: it reads the provider type, builds a chat client through GetChatClient, and
' registers that client, the authored-style extension and the behavior types with the DevExpress
' AI container. If no client can be built, ServicoDisponivel becomes False and each public attach
' method below then does nothing. PercorreControlos, AtivaPesquisaIA and AtivaColarAvancado attach
' behaviors to the controls they are given. They read settings through lazily cached shared
' properties.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports DevExpress.AIIntegration
Imports DevExpress.AIIntegration.Extensions
Imports DevExpress.AIIntegration.Internal
Imports DevExpress.AIIntegration.WinForms
Imports DevExpress.Utils
Imports DevExpress.Utils.Behaviors
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraRichEdit
Imports Microsoft.Extensions.AI
Imports OpenAI

Public Class InteligenciaArtificialServico

    ''' <summary>
    ''' Backing field for AutoresConfiguracao; Nothing means the setting has not been read yet.
    ''' </summary>
    Private Shared Property _AutoresConfiguracao As String = Nothing
    Private Shared ReadOnly Property AutoresConfiguracao As String
        Get
            ' The setting is read on first access; once a non-null value is stored it is reused
            ' for the rest of the process, so later changes in the database are not seen.
            If _AutoresConfiguracao Is Nothing Then
                _AutoresConfiguracao = BUtils.ACStr(Lanletia.Shared.Libraries.Configurations.GetValorChave(ConfigurationController.ConnectionString, "Global", "ServicoLLM_AutoresReescrita"))
            End If

            Return _AutoresConfiguracao
        End Get
    End Property


    Private Shared Property _LinguasDisponiveis As List(Of String) = Nothing
    Private Shared ReadOnly Property LinguasDisponiveis As List(Of String)
        Get
            If _LinguasDisponiveis Is Nothing Then
                ' Runs the distinct-language query once; the cached list feeds the language
                ' choices of every TranslateBehavior attached later.
                Dim tabelaResul = Lanletia.GalveTor.Shared.Libraries.DBHelper.ExecuteDataSet(ConfigurationController.ConnectionString, "select DISTINCT Code from WLanguages")

                ' Only the first result table is read, and each Code value is converted to a
                ' string.
                _LinguasDisponiveis = tabelaResul.Tables(0).AsEnumerable().Select(Function(linha) BUtils.ACStr(linha("Code"))).ToList()

            End If

            Return _LinguasDisponiveis
        End Get
    End Property

    Private Shared Property _ToolTip As String = Nothing
    Private Shared ReadOnly Property ToolTip As String
        Get
            ' Translated once and then reused as the tooltip for the controls that receive AI
            ' behaviors.
            If _ToolTip Is Nothing Then
                _ToolTip = DictionaryController.Instance.GetDictionaryValue("Este controlo possui comportamentos de IA para melhorar a sua experiência.")
            End If

            Return _ToolTip
        End Get
    End Property

    ''' <summary>
    ''' Indica que o serviço está ativo para funcionar
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Property ServicoDisponivel As Boolean = True

    ''' <summary>
    ''' Função que inicia o serviço, configurando as integrações disponíveis
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub Inicia()
        ' The number selects a TipoChatIA provider, for example 3 for Ollama; when it yields
        ' Nothing the service is switched off and no client is built.
        Dim configTipoChatIA = BUtils.ACIntNullable(Lanletia.Shared.Libraries.Configurations.GetValorChave(ConfigurationController.ConnectionString, "Global", "ServicoLLM"))

        If configTipoChatIA IsNot Nothing Then
            ' Registered before GetChatClient so the provider assemblies it loads can be found by
            ' CurrentDomain_AssemblyResolve, once however often Inicia runs.
            RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve

            ' Nothing here covers an unknown provider number, missing required settings,
            ' SemanticKernel and any error while building the client; in each case nothing is
            ' registered.
            Dim chatClient = GetChatClient(configTipoChatIA)
            If chatClient IsNot Nothing Then
                ServicoDisponivel = True

                BehaviorInitializer.Initialize()

                ' The authored-style behavior is registered for RichEditControl and MemoEdit only
                ' when authors are configured, the same condition PercorreControlos checks before
                ' attaching it.
                If Not String.IsNullOrEmpty(AutoresConfiguracao) Then
                    BehaviorManager.Register(Of RichEditControl, AuthoredStyleBehavior,
                        AuthoredStyleBehaviorSource)(Function(source) New AuthoredStyleBehaviorSource(source))

                    BehaviorManager.Register(Of MemoEdit, AuthoredStyleBehavior,
                        AuthoredStyleMemoBehaviorSource)(Function(source) New AuthoredStyleMemoBehaviorSource(source))
                End If

                ' The grid prompt behavior is registered whether or not authors are configured.
                BehaviorManager.Register(Of GridControl, CustomPromptGrelhaBehavior,
                        CustomPromptGrelhaBehaviorSource)(Function(source) New CustomPromptGrelhaBehaviorSource(source))

                ' The client goes into the shared default container, so behaviors attached
                ' afterwards send their requests through it.
                AIExtensionsContainerDesktop.RegisterChatClient(AIExtensionsContainerDesktop.Default, chatClient)
                ' Maps AuthoredStyleRequest to AuthoredStyleExtension, so requests of that type
                ' get the author-specific system prompt.
                CType(AIExtensionsContainerDesktop.Default, AIExtensionsStorage).Register(Of AuthoredStyleRequest, AuthoredStyleExtension)(Nothing)

                ' Errors raised by AI calls are routed to AIExceptionHandler.
                AIExtensionsContainerDesktop.RegisterAIExceptionHandler(AIExtensionsContainerDesktop.Default, New AIExceptionHandler())

                ' Library-wide defaults: up to 2000 tokens per reply and a temperature of 0.5.
                AIIntegration.ChatMaxTokensDefault = 2000
                AIIntegration.ChatTemperatureDefault = 0.5F
            Else
                ServicoDisponivel = False
            End If
        Else
            ServicoDisponivel = False
        End If
    End Sub

    ''' <summary>
    ''' Loads assemblies that the runtime could not find from the application folder; returning
    ''' Nothing lets the runtime report the load failure as usual.
    ''' </summary>
    Public Shared Function CurrentDomain_AssemblyResolve(sender As Object, args As System.ResolveEventArgs) As System.Reflection.Assembly
        Dim objExecutingAssemblies As System.Reflection.Assembly
        Dim strTempAssmbPath As String = ""
        Dim an As Reflection.AssemblyName = New Reflection.AssemblyName(args.Name)
        ' The name tests are case-sensitive, and resource assemblies that are not AIIntegration
        ' ones are never resolved here. Example: with UI culture pt-PT, a request for
        ' X.AIIntegration.resources is looked for as
        ' BaseDirectory\pt\X.AIIntegration.resources.dll.
        If an.Name.Contains(".resources") Then
            If an.Name.Contains("AIIntegration") Then
                ' Resources are language-specific
                strTempAssmbPath = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName, $"{an.Name}.dll")
                If System.IO.File.Exists(strTempAssmbPath) Then
                    objExecutingAssemblies = Reflection.Assembly.LoadFrom(strTempAssmbPath)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Else
            ' All other files are in root
            strTempAssmbPath = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, $"{an.Name}.dll")
            If Not System.IO.File.Exists(strTempAssmbPath) Then
                Return Nothing
            End If
            ' Only the file name is matched; the loaded assembly's identity is not compared with
            ' the requested name.
            objExecutingAssemblies = Reflection.Assembly.LoadFrom(strTempAssmbPath)
        End If
        Return objExecutingAssemblies
    End Function


    ''' <summary>
    ''' Values match the numeric ServicoLLM setting read in Inicia.
    ''' </summary>
    Private Enum TipoChatIA
        OpenAI = 0
        AzureOpenAI = 1
        SemanticKernel = 2
        Ollama = 3
    End Enum

    ''' <summary>
    ''' Builds the client for the configured provider from the URL, key and model settings. Which of
    ''' these settings are required differs per provider.
    ''' </summary>
    Private Shared Function GetChatClient(configTipoChatIA As Integer) As IChatClient
        Try
            Dim endpoint As String = BUtils.ACStr(Lanletia.Shared.Libraries.Configurations.GetValorChave(ConfigurationController.ConnectionString, "Global", "ServicoLLM_Url"))
            Dim apiKey As String = BUtils.ACStr(Lanletia.Shared.Libraries.Configurations.GetValorChave(ConfigurationController.ConnectionString, "Global", "ServicoLLM_Chave"))
            Dim model As String = BUtils.ACStr(Lanletia.Shared.Libraries.Configurations.GetValorChave(ConfigurationController.ConnectionString, "Global", "ServicoLLM_Modelo"))
            Dim chatClient As IChatClient = Nothing

            ' The integer setting is compared with the enum values; a number outside 0 to 3
            ' matches no case, so chatClient stays Nothing.
            Select Case configTipoChatIA
                Case TipoChatIA.OpenAI
                    ' OpenAI needs the key and the model; the URL is not used.
                    If Not String.IsNullOrEmpty(apiKey) AndAlso Not String.IsNullOrEmpty(model) Then
                        chatClient = New OpenAIClient(apiKey).GetChatClient(model).AsIChatClient()
                    End If
                    Exit Select

                Case TipoChatIA.AzureOpenAI
                    ' Azure OpenAI needs all three settings.
                    If Not String.IsNullOrEmpty(endpoint) AndAlso Not String.IsNullOrEmpty(apiKey) AndAlso Not String.IsNullOrEmpty(model) Then
                        chatClient = (New Azure.AI.OpenAI.AzureOpenAIClient(
                                New Uri(endpoint),
                                New System.ClientModel.ApiKeyCredential(apiKey))).GetChatClient(model).AsIChatClient()
                    End If
                    Exit Select

                Case TipoChatIA.SemanticKernel
                    ' SemanticKernel builds no client, so choosing it disables the service.
                    chatClient = Nothing
                    Exit Select

                Case TipoChatIA.Ollama
                    ' Ollama needs the URL and the model; no key is used.
                    If Not String.IsNullOrEmpty(endpoint) AndAlso Not String.IsNullOrEmpty(model) Then
                        chatClient = New OllamaSharp.OllamaApiClient(New Uri(endpoint), model)
                    End If
                    Exit Select
            End Select

            Return chatClient
        Catch ex As Exception
            ' Any failure, such as a malformed URL passed to New Uri, is logged and becomes
            ' Nothing, so Inicia disables the service instead of throwing.
            BError.LogSystemError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Função que percorre os controlos e inicia o serviço nos controlos compatíveis
    ''' </summary>
    ''' <param name="BehaviorManager1">Componente com os controlos de IA</param>
    ''' <param name="control">Controlo a percorrer</param>
    ''' <remarks></remarks>
    Public Shared Sub PercorreControlos(BehaviorManager1 As BehaviorManager, control As Windows.Forms.Control)
        ' When the service is off, neither this control nor any of its descendants is visited.
        If ServicoDisponivel Then
            Try

                ' Matching uses the exact runtime type name, so subclasses of these types under
                ' other names are not handled unless they are listed here.
                Select Case control.GetType().ToString()
                    Case "DevExpress.XtraEditors.MemoEdit", "RalraVan.CommonComponents.ComponentesVisuais.MyTextEdit",
                         "RalraVan.CommonComponents.ComponentesVisuais.MyMemoEdit"
                        ' If the control does not derive from TextEdit, TryCast yields Nothing and
                        ' the control gets no behaviors.
                        Dim textEdit = TryCast(control, TextEdit)
                        If textEdit IsNot Nothing Then
                            BehaviorManager1.Attach(Of ChangeStyleBehavior)(textEdit)
                            BehaviorManager1.Attach(Of ExplainBehavior)(textEdit)
                            BehaviorManager1.Attach(Of ChangeToneBehavior)(textEdit)
                            BehaviorManager1.Attach(Of ExpandBehavior)(textEdit)
                            BehaviorManager1.Attach(Of ProofreadBehavior)(textEdit)
                            BehaviorManager1.Attach(Of ShortenBehavior)(textEdit)
                            ' Summaries take sentences from the original text (extractive) rather
                            ' than writing new wording.
                            BehaviorManager1.Attach(Of SummarizeBehavior)(textEdit, Sub(behavior) behavior.Properties.SummarizationMode = SummarizationMode.Extractive)
                            ' Each cached language code becomes a LanguageInfo; the language query
                            ' runs here on first use if it has not run already.
                            BehaviorManager1.Attach(Of TranslateBehavior)(textEdit, Sub(behavior) behavior.Properties.Languages = LinguasDisponiveis.Select(Function(codigoLingua) New LanguageInfo(codigoLingua)))
                            BehaviorManager1.Attach(Of CustomRequestBehavior)(textEdit)


                            If Not String.IsNullOrEmpty(AutoresConfiguracao) Then
                                ' The configured setting string is passed unchanged to the
                                ' behavior's AutoresReescrita.
                                BehaviorManager1.Attach(Of AuthoredStyleBehavior)(textEdit, Sub(behavior) behavior.AutoresReescrita = AutoresConfiguracao)
                            End If

                            ToolTipController.DefaultController.SetToolTip(textEdit, ToolTip)
                        End If
                    Case "DevExpress.XtraRichEdit.RichEditControl"
                        BehaviorManager1.Attach(Of ChangeStyleBehavior)(control)
                        BehaviorManager1.Attach(Of ExplainBehavior)(control)
                        BehaviorManager1.Attach(Of ChangeToneBehavior)(control)
                        BehaviorManager1.Attach(Of ExpandBehavior)(control)
                        BehaviorManager1.Attach(Of ProofreadBehavior)(control)
                        BehaviorManager1.Attach(Of ShortenBehavior)(control)
                        BehaviorManager1.Attach(Of SummarizeBehavior)(control, Sub(behavior) behavior.Properties.SummarizationMode = SummarizationMode.Extractive)
                        BehaviorManager1.Attach(Of TranslateBehavior)(control, Sub(behavior) behavior.Properties.Languages = LinguasDisponiveis.Select(Function(codigoLingua) New LanguageInfo(codigoLingua)))
                        BehaviorManager1.Attach(Of CustomRequestBehavior)(control)
                        ' Only rich edit controls also get image descriptions.
                        BehaviorManager1.Attach(Of GenerateImageDescriptionBehavior)(control)

                        If Not String.IsNullOrEmpty(AutoresConfiguracao) Then
                            BehaviorManager1.Attach(Of AuthoredStyleBehavior)(control, Sub(behavior) behavior.AutoresReescrita = AutoresConfiguracao)
                        End If

                        ToolTipController.DefaultController.SetToolTip(control, ToolTip)
                    ' MyDXGrid needs its own case because matching is by exact type name; its
                    ' handling mirrors the GridControl case.
                    Case "RalraVan.CommonComponents.MyDXGrid"
                        Dim grid = DirectCast(control, MyDXGrid)

                        BehaviorManager1.Attach(Of CustomPromptGrelhaBehavior)(grid)

                        ' Smart paste is attached to each view separately, and only editable views
                        ' get it.
                        For Each item In DirectCast(control, MyDXGrid).ViewCollection
                            If CType(item, DevExpress.XtraGrid.Views.Base.BaseView).Editable Then
                                BehaviorManager1.Attach(Of SmartPasteBehavior)(item)
                                ToolTipController.DefaultController.SetToolTip(grid, ToolTip)
                            End If
                        Next
                    Case "DevExpress.XtraGrid.GridControl"
                        Dim grid = DirectCast(control, GridControl)

                        BehaviorManager1.Attach(Of CustomPromptGrelhaBehavior)(grid)

                        For Each item In DirectCast(control, GridControl).ViewCollection
                            If CType(item, DevExpress.XtraGrid.Views.Base.BaseView).Editable Then
                                BehaviorManager1.Attach(Of SmartPasteBehavior)(item)
                                ToolTipController.DefaultController.SetToolTip(grid, ToolTip)
                            End If
                        Next
                End Select

            Catch ex As Exception
                ' A failure on one control is logged, and the walk still continues into that
                ' control's children.
                BError.LogSystemError(ex)
            End Try

            ' Depth-first recursion over the whole control tree below the starting control.
            For Each controlChild As Windows.Forms.Control In control.Controls
                PercorreControlos(BehaviorManager1, controlChild)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Ativa pesquisa com inteligência artificial num controlo
    ''' </summary>
    ''' <param name="behaviorManager1">Componente com os controlos de IA</param>
    ''' <param name="ribbonControl">Controlo onde ativar a pesquisa com inteligência artificial (não tem que ser obrigatoriamente um ribbon)</param>
    ''' <remarks></remarks>
    Public Shared Sub AtivaPesquisaIA(behaviorManager1 As BehaviorManager, ribbonControl As DevExpress.XtraBars.Navigation.AccordionControl)
        ' Both overloads attach AI search only while Inicia has left the service on.
        If ServicoDisponivel Then
            behaviorManager1.Attach(Of SmartSearchBehavior)(ribbonControl)
        End If
    End Sub

    Public Shared Sub AtivaPesquisaIA(behaviorManager1 As BehaviorManager, ribbonControl As RibbonControl)
        If ServicoDisponivel Then
            behaviorManager1.Attach(Of SmartSearchBehavior)(ribbonControl)
        End If
    End Sub

    Public Shared Sub AtivaColarAvancado(behaviorManager1 As BehaviorManager, layoutControl As LayoutControl)
        ' Smart paste on a layout control, again attached only while the service is on.
        If ServicoDisponivel Then
            behaviorManager1.Attach(Of SmartPasteBehavior)(layoutControl)
        End If
    End Sub

End Class
