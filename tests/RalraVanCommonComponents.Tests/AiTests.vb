''' <summary>
''' The AI text helpers (InteligenciaArtificialServico and its behaviours) through the LLM service stand-in (stubs/LlmService, started
''' here on LLMSTUB_PORT unless it already answers), which answers "[system prompt] USER TEXT".
''' </summary>
Public Class AiTests

    ''' <summary>
    ''' The environment variable picks the port; otherwise the fixed default is used. UrlLlm is the
    ''' endpoint IniciaServico writes into the configuration.
    ''' </summary>
    Private Shared ReadOnly PortaLlm As String = If(Environment.GetEnvironmentVariable("LLMSTUB_PORT"), "14390")
    Private Shared ReadOnly UrlLlm As String = $"http://127.0.0.1:{PortaLlm}/"

    ''' <summary>
    ''' The shared constructor runs once, before the first test. It starts the script only when
    ''' nothing answers on the port, passes the port in the script's environment, and waits for the
    ''' script to exit.
    ''' </summary>
    Shared Sub New()
        If Not Responde(CInt(PortaLlm)) Then
            ' Five directories up from the test output directory is the folder that holds
            ' stubs/LlmService.
            Dim raiz = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
            Dim info As New ProcessStartInfo("bash", $"""{Path.Combine(raiz, "stubs/LlmService/run.sh")}"" start") With {.UseShellExecute = False}
            info.EnvironmentVariables("LLMSTUB_PORT") = PortaLlm
            Using p = Process.Start(info)
                p.WaitForExit()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The port counts as answering when a TCP connection opens. Any failure to connect returns
    ''' False.
    ''' </summary>
    Private Shared Function Responde(porta As Integer) As Boolean
        Try
            Using c As New Net.Sockets.TcpClient("127.0.0.1", porta)
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>The configuration rows the service reads, then Inicia.</summary>
    Private Shared Sub IniciaServico(tipo As String, Optional url As String = Nothing, Optional modelo As String = "modelo-teste")
        ' The controller is initialised on the test database before the rows are written and
        ' Inicia reads them.
        ConfigurationController.Initialize(Conexao)
        ' The service type codes are described in ServiceChoice_ByConfiguration: 0, 1 and 3 choose
        ' a provider, while 2 or an empty value leaves the helpers off.
        Configura("Global", "ServicoLLM", tipo)
        Configura("Global", "ServicoLLM_Url", If(url, UrlLlm))
        Configura("Global", "ServicoLLM_Chave", "chave-teste")
        Configura("Global", "ServicoLLM_Modelo", modelo)
        ' The list holds an empty entry and a trailing space. The menu test expects only the two
        ' trimmed, non-empty names.
        Configura("Global", "ServicoLLM_AutoresReescrita", "Camões; ;Pessoa ")
        ' Each test calls this again, so the registered client always reflects the rows just
        ' written.
        InteligenciaArtificialServico.Inicia()
    End Sub

    ''' <summary>
    ''' Returns the metadata of the IChatClient registered in the desktop AI container. The
    ''' service-choice test reads the provider name, model and URI from it.
    ''' </summary>
    Private Shared Function ClienteRegistado() As Microsoft.Extensions.AI.ChatClientMetadata
        Dim cliente = CType(DevExpress.AIIntegration.AIExtensionsContainerDesktop.Default.GetService(GetType(Microsoft.Extensions.AI.IChatClient)), Microsoft.Extensions.AI.IChatClient)
        Return CType(cliente.GetService(GetType(Microsoft.Extensions.AI.ChatClientMetadata)), Microsoft.Extensions.AI.ChatClientMetadata)
    End Function

    ''' <summary>Keeps the menu an editor would show on a right click.</summary>
    Private Class MenuGuardado
        Implements DevExpress.Utils.Menu.IDXMenuManager
        Public Menu As DevExpress.Utils.Menu.DXPopupMenu
        ''' <summary>
        ''' The menu is stored instead of shown, so a test can find its items and click them without
        ''' a visible popup.
        ''' </summary>
        Public Sub ShowPopupMenu(menu As DevExpress.Utils.Menu.DXPopupMenu, control As Control, pos As Point) Implements DevExpress.Utils.Menu.IDXMenuManager.ShowPopupMenu
            Me.Menu = menu
        End Sub
    End Class

    Private Shared Sub CliqueDireito(controlo As Control)
        ' OnMouseUp is protected, so it is invoked by reflection with a right-button release at
        ' (3, 3). This drives the control's context-menu path without real input.
        GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(controlo, {New MouseEventArgs(MouseButtons.Right, 1, 3, 3, 0)})
    End Sub

    Private Shared Function Item(menu As DevExpress.Utils.Menu.DXSubMenuItem, legenda As String) As DevExpress.Utils.Menu.DXMenuItem
        ' First throws when no item has the caption, so a missing item fails the test here.
        Return menu.Items.First(Function(i) i.Caption = legenda)
    End Function

    ''' <summary>
    ''' Pumps messages every 10 ms until the condition holds or the time runs out (20 s by default).
    ''' This lets asynchronous replies reach the UI thread. With a condition that is always False it
    ''' simply waits the full time.
    ''' </summary>
    Private Shared Sub EsperaAte(condicao As Func(Of Boolean), Optional segundos As Integer = 20)
        Dim fim = DateTime.Now.AddSeconds(segundos)
        While Not condicao() AndAlso DateTime.Now < fim
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>A form's memo with the helpers attached, its right-click menu kept.</summary>
    Private Shared Function MemoComAjudas(form As Form, manager As DevExpress.Utils.Behaviors.BehaviorManager, texto As String) As (memo As DevExpress.XtraEditors.MemoEdit, menu As MenuGuardado)
        ' The menu manager is set before the right click so the popup reaches MenuGuardado.
        Dim memo As New DevExpress.XtraEditors.MemoEdit With {.Text = texto}
        Dim guardado As New MenuGuardado
        memo.MenuManager = guardado
        form.Controls.Add(memo)
        form.Show()
        ' The form is shown first and its controls are then walked, so the helpers attach to the
        ' memo through this manager.
        InteligenciaArtificialServico.PercorreControlos(manager, form)
        Return (memo, guardado)
    End Function

    <Fact>
    Public Sub AuthoredStyle_OnAPopUpFormMemo_RewritesTheTextInTheAuthorsStyle_ThroughOllama()
        IniciaServico("3")
        ' As a host opens it: the form attaches the helpers to its fields when shown.
        Using form As New APopUpForm
            Dim memo As New RalraVan.CommonComponents.ComponentesVisuais.MyMemoEdit With {.Text = "o mar salgado"}
            Dim guardado As New MenuGuardado
            memo.MenuManager = guardado
            form.Controls.Add(memo)
            form.Show()
            ' Lets the form's Shown handling attach the helpers before the right click.
            Application.DoEvents()
            CliqueDireito(memo)
            Dim reescrever = CType(Item(guardado.Menu, "Reescrever como..."), DevExpress.Utils.Menu.DXSubMenuItem)
            ' The rewrite submenu lists the configured authors, trimmed, with the blank entry
            ' dropped.
            Assert.Equal({"Camões", "Pessoa"}, reescrever.Items.Select(Function(i) i.Caption))

            Item(reescrever, "Pessoa").GenerateClickEvent()
            EsperaAte(Function() memo.Text <> "o mar salgado")
            ' The reply has the "[system prompt] USER TEXT" form; the system prompt names the
            ' author that was picked.
            Assert.Equal("[Reescreve o texto apresentado, como se fosses o/um Pessoa] O MAR SALGADO", memo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub BuiltInHelper_ReplacesTheText_ThroughAzureOpenAI()
        ' Type 1 points the Azure OpenAI client at the local URL.
        IniciaServico("1")
        Using form As New Form, manager As New DevExpress.Utils.Behaviors.BehaviorManager
            Dim m = MemoComAjudas(form, manager, "texto com erros")
            CliqueDireito(m.memo)
            Item(m.menu.Menu, "Proofread").GenerateClickEvent()
            EsperaAte(Function() m.memo.Text <> "texto com erros")
            ' The built-in proofread prompt starts with "[Correct the spelling", and the user text
            ' comes back in capitals.
            Assert.EndsWith("] TEXTO COM ERROS", m.memo.Text)
            Assert.StartsWith("[Correct the spelling", m.memo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CustomPrompt_OnAGrid_SendsThePromptWithTheGridAsCsv()
        IniciaServico("3")
        Dim tabela As New DataTable
        tabela.Columns.Add("Nome")
        tabela.Rows.Add("Ana")
        tabela.Rows.Add("Rui")
        Using form As New Form, manager As New DevExpress.Utils.Behaviors.BehaviorManager
            Dim grid As New DevExpress.XtraGrid.GridControl
            Dim view As New DevExpress.XtraGrid.Views.Grid.GridView(grid)
            grid.MainView = view
            grid.DataSource = tabela
            form.Controls.Add(grid)
            form.Show()
            ' Walking the form gives the grid its AI menu entries.
            InteligenciaArtificialServico.PercorreControlos(manager, form)

            ' The menu the grid's AI source filled, kept instead of shown.
            Dim menu As DevExpress.Utils.Menu.DXPopupMenu = Nothing
            AddHandler view.PopupMenuShowing, Sub(s, e)
                                                  menu = e.Menu
                                                  e.Allow = False
                                              End Sub
            ' The right click goes to the grid's first child control rather than the GridControl
            ' itself.
            CliqueDireito(grid.Controls(0))

            ' The request dialog: a prompt typed and sent, its answer read, then closed.
            Dim resposta As String = Nothing
            ' The dialog opened below is modal, so GenerateClickEvent does not return until it
            ' closes. The timer's ticks run inside that dialog's message loop and drive it.
            Dim relogio As New Timer With {.Interval = 50}
            AddHandler relogio.Tick, Sub()
                                         Dim dialogo = Application.OpenForms.OfType(Of DevExpress.AIIntegration.WinForms.Controls.AIRequestDialogForm).FirstOrDefault()
                                         If dialogo Is Nothing Then Return
                                         Dim pedido = dialogo.RequestControl
                                         Dim caixa = pedido.Controls.OfType(Of TextBox).First(Function(t) Not t.ReadOnly)
                                         ' The first tick that finds an empty editable box types
                                         ' the prompt and presses Send. Later ticks wait for
                                         ' ResultText, then stop the timer and close the dialog,
                                         ' which lets the click below return.
                                         If caixa.Text = "" Then
                                             caixa.Text = "Conta os nomes"
                                             pedido.Controls.OfType(Of FlowLayoutPanel).First().Controls.OfType(Of Button).First(Function(b) b.Text = "Send").PerformClick()
                                         ElseIf pedido.ResultText <> "" Then
                                             resposta = pedido.ResultText
                                             relogio.Stop()
                                             dialogo.Close()
                                         End If
                                     End Sub
            relogio.Start()
            Item(menu, "Custom Prompt").GenerateClickEvent()
            relogio.Dispose()

            ' The answer starts with the typed prompt in brackets. The grid rows were sent as
            ' text, capitalised in the reply.
            Assert.StartsWith("[Conta os nomes] ", resposta)
            Assert.Contains("ANA", resposta)
            Assert.Contains("RUI", resposta)
        End Using
    End Sub

    <Fact>
    Public Sub UnreachableService_LogsThroughTheHandler_AndLeavesTheText()
        ' A port nothing listens on.
        Dim livre As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        livre.Start()
        Dim porta = CType(livre.LocalEndpoint, Net.IPEndPoint).Port
        ' The listener is stopped straight after the system picks its port, so the URL points at a
        ' port with nothing behind it.
        livre.Stop()
        IniciaServico("3", $"http://127.0.0.1:{porta}/")
        ' Inicia registers AIExceptionHandler as the container's exception handler, which takes
        ' the failed call.
        Assert.IsType(Of AIExceptionHandler)(DevExpress.AIIntegration.AIExtensionsContainerDesktop.Default.GetService(GetType(DevExpress.AIIntegration.IAIExceptionHandler)))
        Using form As New Form, manager As New DevExpress.Utils.Behaviors.BehaviorManager
            Dim m = MemoComAjudas(form, manager, "sem serviço")
            CliqueDireito(m.memo)
            Item(CType(Item(m.menu.Menu, "Reescrever como..."), DevExpress.Utils.Menu.DXSubMenuItem), "Camões").GenerateClickEvent()
            ' Waits the full 2 seconds for the failed request to play out.
            EsperaAte(Function() False, 2)
            ' After the failure the memo keeps its original text.
            Assert.Equal("sem serviço", m.memo.Text)
        End Using
    End Sub

    ''' <summary>Smart search on a ribbon and smart paste on a layout, attached only while the service is on.</summary>
    Private Shared Sub AtivaPesquisaEColar(manager As DevExpress.Utils.Behaviors.BehaviorManager, ligado As Boolean)
        ' The ribbon and layout exist only for this check and are disposed with it.
        Using ribbon As New DevExpress.XtraBars.Ribbon.RibbonControl, layout As New DevExpress.XtraLayout.LayoutControl
            InteligenciaArtificialServico.AtivaPesquisaIA(manager, ribbon)
            InteligenciaArtificialServico.AtivaColarAvancado(manager, layout)
            ' A behaviour must be present exactly when the service is on, and absent otherwise.
            Assert.Equal(ligado, manager.GetBehavior(Of DevExpress.AIIntegration.WinForms.SmartSearchBehavior)(ribbon) IsNot Nothing)
            Assert.Equal(ligado, manager.GetBehavior(Of DevExpress.AIIntegration.WinForms.SmartPasteBehavior)(layout) IsNot Nothing)
        End Using
    End Sub

    <Fact>
    Public Sub ServiceChoice_ByConfiguration()
        ' 0: OpenAI (its own endpoint; no call is made here), 1: Azure OpenAI, 3: Ollama - each at the configured model.
        IniciaServico("0")
        ' Type 0 gives the OpenAI provider with the configured model; no request is sent.
        Assert.Equal("openai", ClienteRegistado().ProviderName)
        Assert.Equal("modelo-teste", ClienteRegistado().DefaultModelId)
        IniciaServico("1")
        Assert.StartsWith(UrlLlm, ClienteRegistado().ProviderUri.ToString())
        IniciaServico("3")
        Assert.Equal("ollama", ClienteRegistado().ProviderName)
        Assert.StartsWith(UrlLlm, ClienteRegistado().ProviderUri.ToString())

        ' 2 ("none"), a missing model, or no value at all: the helpers stay off.
        For Each caso In {("2", "modelo-teste"), ("3", ""), ("", "modelo-teste")}
            ' Each case is an off configuration; in the ("3", "") case the model alone is missing.
            IniciaServico(caso.Item1, modelo:=caso.Item2)
            Using form As New Form, manager As New DevExpress.Utils.Behaviors.BehaviorManager
                Dim m = MemoComAjudas(form, manager, "texto")
                Assert.Null(manager.GetBehavior(Of DevExpress.AIIntegration.WinForms.ProofreadBehavior)(m.memo))
                Assert.Null(manager.GetBehavior(Of AuthoredStyleBehavior)(m.memo))
                AtivaPesquisaEColar(manager, False)
            End Using
        Next
        ' Back to a working configuration, to show the same calls do attach the helpers when the
        ' service is on.
        IniciaServico("3")
        Using form As New Form, manager As New DevExpress.Utils.Behaviors.BehaviorManager
            Dim m = MemoComAjudas(form, manager, "texto")
            Assert.NotNull(manager.GetBehavior(Of AuthoredStyleBehavior)(m.memo))
            AtivaPesquisaEColar(manager, True)
        End Using
    End Sub

End Class
