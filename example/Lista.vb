''' <summary>
''' The example's one window after sign-in: part 004's dialogs and controls by name. A double-click (or Enter) opens the chosen
''' one as a caller does, with the connection string and the signed-in user; a control is shown in the part's dialog base, APopUpForm.
''' </summary>
Public Class Lista
    Inherits Form

    ''' <summary>
    ''' Connection string handed to every entry that reaches the database; Colaboradores queries
    ''' through it too, so each entry reads the database chosen at sign-in.
    ''' </summary>
    Private ReadOnly Conexao As String
    ''' <summary>
    ''' Signed-in user: the constructor reads Name and Database.Descricao for the title, and the
    ''' entries read UserId, UnitId, EntID and EmployeeId from it when they run.
    ''' </summary>
    Private ReadOnly Perfil As IProfile
    ''' <summary>
    ''' Language code passed on unchanged to Dictionary.Inicialize and to
    ''' NotificationForm.LanguageCode.
    ''' </summary>
    Private ReadOnly Lingua As String
    ''' <summary>
    ''' One DefinicoesScanner for the window's lifetime: the scanner entry uses it to read the saved
    ''' settings and then hands the same instance to DefinicoesScannerForm.
    ''' </summary>
    Private ReadOnly Scanner As New DefinicoesScanner
    ''' <summary>
    ''' Entry name to the action that opens it; the case-insensitive sorted dictionary gives the
    ''' list its alphabetical order and lets Abre("mydxgrid") find "MyDXGrid", while Add throws on a
    ''' key already present, so two names differing only in case would make the constructor fail.
    ''' </summary>
    Private ReadOnly Entradas As New SortedDictionary(Of String, Action)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' IntegralHeight off lets the docked list fill the window exactly instead of shrinking to a
    ''' whole number of rows.
    ''' </summary>
    Private ReadOnly lstEntradas As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}

    ''' <summary>
    ''' Only builds closures: nothing is created or queried until Abre runs an entry, and because
    ''' the lambdas capture Me, each one reads Conexao, Perfil and Lingua at that moment.
    ''' </summary>
    Public Sub New(conexao As String, perfil As IProfile, lingua As String)
        Me.Conexao = conexao
        Me.Perfil = perfil
        Me.Lingua = lingua
        ' This title is also the caption some entries pass to MessageController and
        ' WaitFormController through Text.
        Text = $"{perfil.Name} - {perfil.Database.Descricao}"
        ClientSize = New Size(360, 560)

        ' Sign-in and session
        Entradas.Add("AdministrationCheck", Sub() Call New AdministrationCheck(Me).CheckPermission())
        ' Shown modally with this window as owner; the dialog result is dropped, so this entry
        ' only shows the sign-in dialog.
        Entradas.Add("PedeLogin", Sub() Call New PedeLogin(Me, Perfil).ShowDialog())
        ' Mostra shows the form modally and disposes it when it closes, so each run of an entry
        ' builds a new instance.
        Entradas.Add("frmAcerca", Sub() Mostra(New frmAcerca(Perfil)))
        Entradas.Add("frmAcercaEvreDex", Sub() Mostra(New frmAcercaEvreDex(Perfil)))
        Entradas.Add("LoginController.ExecutaLogout", Sub() LoginController.ExecutaLogout())
        Entradas.Add("MessageController (informação)", Sub() MessageController.Instance.ShowMessage("Mensagem de exemplo.", MessageController.enumIcon.Information))
        Entradas.Add("MessageController (pergunta)", Sub()
                                                          ' The Yes/No answer comes back as a value and is
                                                          ' shown again through ToString, so the button
                                                          ' pressed can be read in the second message.
                                                          Dim resposta = MessageController.Instance.ShowMessage("Continuar?", MessageController.enumIcon.Question, MessageController.enumButtons.YesNo)
                                                          MessageController.Instance.ShowMessage(resposta.ToString(), MessageController.enumIcon.Information)
                                                      End Sub)
        ' Uses the four-argument form that MostraErro also uses: caption, message, then details,
        ' here the current stack trace.
        Entradas.Add("MessageController (erro)", Sub() MessageController.Instance.ShowMessage(Text, "Erro de exemplo.", Environment.StackTrace, MessageController.enumIcon.Error))
        Entradas.Add("MessageController (situação inesperada)", Sub()
                                                                       ' A BError filled as a system-type error is passed
                                                                       ' whole, so MessageController picks the text and
                                                                       ' icon from the error itself.
                                                                       Dim erro As New BError
                                                                       erro.SetError("Erro de exemplo.", BError.enumErrorType.System)
                                                                       MessageController.Instance.ShowMessage(erro)
                                                                   End Sub)
        ' Asks for Desktop mode on this one call instead of the MessageBox mode MessageController
        ' is initialised with at start-up.
        Entradas.Add("MessageController (alerta)", Sub() MessageController.Instance.ShowMessage("Alerta de exemplo.", MessageController.enumIcon.Information, MessageController.enumMessageMode.Desktop))
        Entradas.Add("OverlayFormController", Sub()
                                                   ' The overlay covers this window while the modal
                                                   ' message is open and is closed only after
                                                   ' ShowMessage returns.
                                                   RalraVan.CommonComponents.Overlay.OverlayFormController.Instance.ShowOverlay(Me, "Overlay")
                                                   MessageController.Instance.ShowMessage("Overlay", MessageController.enumIcon.Information)
                                                   RalraVan.CommonComponents.Overlay.OverlayFormController.Instance.CloseOverlay()
                                               End Sub)
        Entradas.Add("WaitFormController", Sub()
                                                ' Same order as the overlay: shown, then a modal
                                                ' message, then closed once the message returns.
                                                WaitFormController.Instance.ShowWaitForm(Text, "WaitForm")
                                                MessageController.Instance.ShowMessage("WaitForm", MessageController.enumIcon.Information)
                                                WaitFormController.Instance.CloseWaitForm()
                                            End Sub)
        Entradas.Add("Dictionary", Sub()
                                       Dim dicionario As New RalraVan.CommonComponents.Dictionary()
                                       ' Same arguments DictionaryController is initialised with
                                       ' at start-up, so the hosted control works on the same
                                       ' user, unit, entity and language.
                                       dicionario.Inicialize(Conexao, Perfil.UserId, Perfil.UnitId, Perfil.EntID, Lingua)
                                       Aloja(dicionario, "Dictionary")
                                   End Sub)
        Entradas.Add("TranslateSingleFieldForm", Sub()
                                                     Dim traducao As New TranslateSingleFieldForm()
                                                     ' The employee id, converted to a string, is the
                                                     ' record key; "Colab" and "Nome" name the table and
                                                     ' the field being translated.
                                                     traducao.Inicia(Conexao, CStr(Perfil.EmployeeId), "Colab", "Nome")
                                                     Mostra(traducao)
                                                 End Sub)

        ' Grids, layouts, field editors and small controls
        Entradas.Add("MyDXGrid", Sub()
                                     ' Colaboradores runs its query again on each call, so every
                                     ' entry gets its own DataTable and edits in one control never
                                     ' reach another.
                                     Dim grelha As New MyDXGrid With {.DataSource = Colaboradores()}
                                     ' Layouts are keyed by the entry's name and the user id, the
                                     ' same call the tree list, Gantt and search look-up make.
                                     grelha.AtivaConfiguracaoLayouts(Conexao, "MyDXGrid", "", Perfil.UserId)
                                     Aloja(grelha, "MyDXGrid")
                                 End Sub)
        Entradas.Add("MyTreeList", Sub()
                                       ' Only the key field is set; the collaborator rows are
                                       ' bound as they come from the query.
                                       Dim arvore As New MyTreeList With {.KeyFieldName = "ID", .DataSource = Colaboradores()}
                                       arvore.AtivaConfiguracaoLayouts(Conexao, "MyTreeList", "", Perfil.UserId)
                                       Aloja(arvore, "MyTreeList")
                                   End Sub)
        Entradas.Add("MyGanttControl", Sub()
                                           ' Tasks as a caller gives them, in the Gantt's default fields: key, parent, caption, start and finish.
                                           Dim tarefas As New DataTable
                                           tarefas.Columns.Add("ID", GetType(Integer))
                                           tarefas.Columns.Add("ParentID", GetType(Integer))
                                           tarefas.Columns.Add("Text")
                                           tarefas.Columns.Add("StartDate", GetType(Date))
                                           tarefas.Columns.Add("FinishDate", GetType(Date))
                                           ' Root task: its DBNull parent puts it at the top level
                                           ' and it spans Today to Today+10, covering both
                                           ' children.
                                           tarefas.Rows.Add(1, DBNull.Value, "Projeto de exemplo", Today, Today.AddDays(10))
                                           ' Rows 2 and 3 name row 1 as parent; Análise runs days
                                           ' 0 to 3 and Desenvolvimento days 3 to 10, so the
                                           ' second starts where the first ends.
                                           tarefas.Rows.Add(2, 1, "Análise", Today, Today.AddDays(3))
                                           tarefas.Rows.Add(3, 1, "Desenvolvimento", Today.AddDays(3), Today.AddDays(10))
                                           Dim gantt As New MyGanttControl With {.DataSource = tarefas}
                                           gantt.AtivaConfiguracaoLayouts(Conexao, "MyGanttControl", "", Perfil.UserId)
                                           Aloja(gantt, "MyGanttControl")
                                       End Sub)
        Entradas.Add("Totalizador", Sub()
                                        Dim total As New Totalizador()
                                        ' Nothing is cast to Image so the argument has that type
                                        ' when the call is bound; the total shown is the row count
                                        ' of a fresh collaborator query.
                                        total.Initialize("Colab", CType(Nothing, Image), Colaboradores().Rows.Count, Color.SteelBlue)
                                        Aloja(total, "Totalizador")
                                    End Sub)
        Entradas.Add("OkCancelOperation", Sub() Aloja(New OkCancelOperation(), "OkCancelOperation"))
        Entradas.Add("MyTextEdit", Sub() Aloja(New MyTextEdit(), "MyTextEdit"))
        Entradas.Add("MyMemoEdit", Sub() Aloja(New MyMemoEdit(), "MyMemoEdit"))
        Entradas.Add("MyCheckEdit", Sub() Aloja(New MyCheckEdit(), "MyCheckEdit"))
        Entradas.Add("MyDateEdit", Sub() Aloja(New MyDateEdit(), "MyDateEdit"))
        Entradas.Add("MyTimeEdit", Sub() Aloja(New MyTimeEdit(), "MyTimeEdit"))
        Entradas.Add("MyLookUpEdit", Sub()
                                         Dim lookup As New MyLookUpEdit()
                                         ' Binds the collaborator table with ID as the value field
                                         ' and Nome as the display field.
                                         lookup.Inicia(Colaboradores(), "ID", "Nome")
                                         Aloja(lookup, "MyLookUpEdit")
                                     End Sub)
        Entradas.Add("MySearchlookUpEdit", Sub()
                                               Dim pesquisa As New MySearchlookUpEdit()
                                               ' The search look-up takes its value and display
                                               ' fields plus its layout name and user in Inicia,
                                               ' and layouts are then turned on with the same name.
                                               pesquisa.Inicia(Colaboradores(), "ID", "Nome", "ID", "Nome", Conexao, "MySearchlookUpEdit", Perfil.UserId)
                                               pesquisa.AtivaConfiguracaoLayouts(Conexao, "MySearchlookUpEdit", "", Perfil.UserId)
                                               Aloja(pesquisa, "MySearchlookUpEdit")
                                           End Sub)
        Entradas.Add("MyCheckedComboBoxEdit", Sub()
                                                  Dim combo As New MyCheckedComboBoxEdit()
                                                  ' "," is passed as the separator between the checked
                                                  ' values.
                                                  combo.Inicia(Colaboradores(), ",", "ID", "Nome")
                                                  Aloja(combo, "MyCheckedComboBoxEdit")
                                              End Sub)
        Entradas.Add("MyTileLayout", Sub()
                                         ' One group of tiles, one a collaborator: numeric Key and TagTypeName "LINK", as the control reads them.
                                         Dim mosaico As New MyTileLayout()
                                         ' Each collaborator row becomes one wide tile keyed by
                                         ' its ID and captioned by its Nome; a row with a NULL
                                         ' Nome makes CStr throw, which Abre catches and shows.
                                         Dim tiles = Colaboradores().Rows.Cast(Of DataRow).Select(Function(r) New MyTileLayout.MyTile(CStr(r("ID")), CStr(r("Nome")), DevExpress.XtraEditors.TileItemSize.Wide) With {.TagTypeName = "LINK"}).ToList()
                                         ' All tiles go into a single group keyed "1".
                                         mosaico.Inicia(Conexao, New List(Of MyTileLayout.MyTileGroup) From {New MyTileLayout.MyTileGroup("1", "Colaboradores", tiles)})
                                         Aloja(mosaico, "MyTileLayout")
                                     End Sub)
        Entradas.Add("ColabGrid", Sub()
                                      ' StConnection is set in the initialiser so it is already in
                                      ' place when Inicia and ShowAllColabs run.
                                      Dim colab As New ColabGrid With {.StConnection = Conexao}
                                      colab.Inicia()
                                      colab.ShowAllColabs()
                                      Aloja(colab, "ColabGrid")
                                  End Sub)
        Entradas.Add("myIGGrid", Sub() Aloja(New myIGGrid With {.DataSource = Colaboradores()}, "myIGGrid"))
        Entradas.Add("MyUltraGrid", Sub() Aloja(New MyUltraGrid With {.DataSource = Colaboradores()}, "MyUltraGrid"))
        Entradas.Add("myIGCombobox", Sub() Aloja(New myIGCombobox With {.DataSource = Colaboradores()}, "myIGCombobox"))
        Entradas.Add("myIGTextbox", Sub() Aloja(New myIGTextbox(), "myIGTextbox"))
        Entradas.Add("picSignature", Sub() Mostra(New picSignature()))
        Entradas.Add("MyRating", Sub() Aloja(New MyRating(), "MyRating"))
        Entradas.Add("uclFoto", Sub() Aloja(New uclFoto(), "uclFoto"))
        Entradas.Add("FormularioQuadrado", Sub() Mostra(New FormularioQuadrado()))
        Entradas.Add("MyRichTextEditor", Sub() Aloja(New MyRichTextEditor(), "MyRichTextEditor"))
        ' Opens an empty editor, told to read its input as RTF.
        Entradas.Add("EditorTexto", Sub() Mostra(New EditorTexto(String.Empty, EditorTexto.TipoInput.Rtf)))
        Entradas.Add("MyTemplateEditor", Sub()
                                             ' Started once shown: its fields come through Invoke, which needs the control's window.
                                             Dim modelo As New MyTemplateEditor With {.TemplateName = "ProfileNotification"}
                                             ' The handler is attached before Aloja creates the
                                             ' dialog, so it is in place when the control first
                                             ' loads inside it.
                                             AddHandler modelo.Load, Sub() modelo.Inicia()
                                             Aloja(modelo, "MyTemplateEditor")
                                         End Sub)

        ' Audit, notifications, scheduler, PDF
        Entradas.Add("AuditHistory", Sub()
                                         ' The first audited module, its filter, and the search a caller runs when the control asks (on load and Pesquisar).
                                         Dim configuracao = Lanletia.Shared.Libraries.AuditLog.GetConfigurations(Conexao, Perfil.UserId, New Lanletia.Shared.Libraries.AuditLog.Configuration.Filter).First()
                                         ' The initial filter is limited to the module and entry
                                         ' of that first configuration.
                                         Dim historico As New AuditHistory With {.StConnection = Conexao, .CurrentUser = Perfil.UserId, .AllowSearch = True, .ShowSearchButton = True, .Configuration = configuracao,
                                             .AuditFilter = New Lanletia.Shared.Libraries.AuditLog.Audit.Filter With {.ModuleName = configuracao.ModuleName, .ModuleEntry = configuracao.ModuleEntry}}
                                         ' A new filter is built on each request from the
                                         ' control's current key, reason and accesses choices plus
                                         ' the configuration's SearchPrefix, and the result
                                         ' replaces historico.Audits.
                                         AddHandler historico.FilterEvent, Sub() historico.Audits = Lanletia.Shared.Libraries.AuditLog.GetAudits(Conexao, Perfil.UserId, New Lanletia.Shared.Libraries.AuditLog.Audit.Filter With {
                                             .ModuleName = configuracao.ModuleName, .ModuleEntry = configuracao.ModuleEntry, .KeyFilter = historico.KeyFilter, .ReasonFilter = historico.ReasonFilter, .ShowAccesses = historico.ShowAccesses, .SearchPrefix = configuracao.SearchPrefix})
                                         Aloja(historico, "AuditHistory")
                                     End Sub)
        Entradas.Add("AuditHistoryForm", Sub()
                                             Dim historico As New AuditHistoryForm With {.StConnection = Conexao, .CurrentUser = Perfil.UserId, .AllowSearch = True}
                                             ' FirstOrDefault hands Nothing to LoadAuditLogs when
                                             ' no configuration exists, together with an empty key
                                             ' list.
                                             historico.LoadAuditLogs(Lanletia.Shared.Libraries.AuditLog.GetConfigurations(Conexao, Perfil.UserId, New Lanletia.Shared.Libraries.AuditLog.Configuration.Filter).FirstOrDefault(), New List(Of Lanletia.Shared.Libraries.AuditLog.Configuration.Key))
                                             Mostra(historico)
                                         End Sub)
        Entradas.Add("AuditConfigurationForm", Sub()
                                                   Dim configuracao As New AuditConfigurationForm With {
                                                       .Configuration = If(Lanletia.Shared.Libraries.AuditLog.GetConfigurations(Conexao, Perfil.UserId, New Lanletia.Shared.Libraries.AuditLog.Configuration.Filter).FirstOrDefault(), New Lanletia.Shared.Libraries.AuditLog.Configuration)}
                                                   ' A save that SetConfiguration reports with errors
                                                   ' sets e.Cancel, cancelling the event.
                                                   AddHandler configuracao.SaveEvent, Sub(s, e) e.Cancel = Lanletia.Shared.Libraries.AuditLog.SetConfiguration(Conexao, Perfil.UserId, configuracao.Configuration).HasErrors
                                                   Mostra(configuracao)
                                               End Sub)
        Entradas.Add("AuditReasonForm", Sub() Mostra(New AuditReasonForm With {.Configuration = New Lanletia.Shared.Libraries.AuditLog.Configuration(), .Audit = New Lanletia.Shared.Libraries.AuditLog.Audit()}))
        Entradas.Add("ReasonForm", Sub() Mostra(New RalraVan.CommonComponents.Forms.ReasonForm()))
        ' Starts from an empty Notification with the same "ProfileNotification" template type the
        ' template-editor entry uses.
        Entradas.Add("NotificationForm", Sub() Mostra(New NotificationForm With {.ConnectionString = Conexao, .TemplateType = "ProfileNotification", .LanguageCode = Lingua, .Notification = New Lanletia.GalveTor.Shared.Libraries.Notifications.Notification()}))
        Entradas.Add("TemplatesForm", Sub() Mostra(New TemplatesForm With {.ConnectionString = Conexao}))
        Entradas.Add("AccountsForm", Sub() Mostra(New AccountsForm With {.ConnectionString = Conexao}))
        Entradas.Add("AddContactsForm", Sub() Mostra(New AddContactsForm(Conexao)))
        Entradas.Add("AdicionarDestinatarioForm", Sub() Mostra(New AdicionarDestinatarioForm With {.ConString = Conexao}))
        Entradas.Add("Schedule", Sub()
                                     ' The control starts once its form is shown.
                                     Dim agenda As New RalraVan.CommonComponents.Scheduler.Schedule("Agenda") With {.StConnection = Conexao, .UserId = Perfil.UserId, .EmployeeId = Perfil.EmployeeId, .Dock = DockStyle.Fill}
                                     ' The dialog is built here rather than in Aloja because the
                                     ' Shown handler must be attached to the form, and Aloja
                                     ' creates its form internally.
                                     Using formulario As New APopUpForm With {.Text = "Schedule", .ClientSize = New Size(900, 600)}
                                         formulario.Controls.Add(agenda)
                                         AddHandler formulario.Shown, Sub() agenda.Initialize()
                                         formulario.ShowDialog(Me)
                                     End Using
                                 End Sub)
        Entradas.Add("DefinicoesScannerForm", Sub()
                                                  ' The settings the host keeps for the user, or the host's defaults the first time.
                                                  Dim atuais = If(Scanner.GetDefinicoesScanners(Conexao, Perfil.UserId, 0, "Scanner").FirstOrDefault(), Scanner.NovasDefinicoesScanner(Perfil.UserId, Environment.MachineName, 0, 300, 1))
                                                  ' A zoom of 0 is treated as unset: settings saved
                                                  ' with Zoom 0 open at 100.
                                                  If atuais.Zoom = 0 Then atuais.Zoom = 100
                                                  Mostra(New DefinicoesScannerForm(Conexao, Perfil.UserId, Environment.MachineName, 0, "Scanner", Scanner, atuais))
                                              End Sub)
        Entradas.Add("PDFViewer", Sub()
                                      Using escolha As New OpenFileDialog With {.Filter = "PDF|*.pdf"}
                                          ' Cancelling the file dialog opens nothing; the Using
                                          ' block disposes the file dialog either way.
                                          If escolha.ShowDialog(Me) = DialogResult.OK Then Mostra(New PDFViewer With {.OpenAs = PDFViewer.PDFFileFormat.File, .FileName = escolha.FileName, .AllowSave = True, .AllowPrint = True})
                                      End Using
                                  End Sub)

        ' Additional attributes
        Entradas.Add("Extensibility", Sub()
                                          ' The additional attributes of one record: the signed-in user's collaborator row.
                                          Dim controlador As New ExtensibilityController With {.ConnectionString = Conexao, .ModuleName = "Colab", .UserId = Perfil.UserId, .EmployeeId = Perfil.EmployeeId}
                                          Dim atributos As New RalraVan.CommonComponents.Extensibility.Extensibility With {.AllowDelete = True}
                                          ' The view is given the controller before any attributes
                                          ' are loaded into it.
                                          atributos.Initialize(controlador)
                                          Dim chave = CStr(Perfil.EmployeeId)
                                          ' Values are read for the collaborator table and the
                                          ' signed-in user's employee id as the record key.
                                          controlador.Attributes = Lanletia.Shared.Libraries.Extensibility.GetAttributesValues(Conexao, controlador.ModuleName, chave)
                                          controlador.LoadFixed()
                                          ' Runs after LoadFixed, so every attribute in the list,
                                          ' loaded or added by LoadFixed, is stamped with the
                                          ' record key.
                                          controlador.Attributes.ForEach(Sub(a) a.Key = chave)
                                          Aloja(atributos, "Extensibility")
                                      End Sub)
        Entradas.Add("ExtensibilitySQL", Sub()
                                             Dim sql As New ExtensibilitySQL()
                                             ' Only needs the connection string to start.
                                             sql.Initialize(Conexao)
                                             Aloja(sql, "ExtensibilitySQL")
                                         End Sub)
        ' Starts with an empty list of columns.
        Entradas.Add("AdicionarColunaSQLForm", Sub() Mostra(New AdicionarColunaSQLForm(Conexao, New List(Of Lanletia.Shared.Libraries.Helpers.StringHelper))))
        Entradas.Add("ConfiguraNovaColunaForm", Sub() Mostra(New ConfiguraNovaColunaForm()))
        Entradas.Add("ListagemVariablesEditForm", Sub() Mostra(New ListagemVariablesEditForm()))
        ' The mask helper edits the Properties of a MyTextEdit created only for this call.
        Entradas.Add("MaskHelperForm", Sub() Mostra(New MaskHelperForm With {.RepositoryItem = New MyTextEdit().Properties}))
        Entradas.Add("AdicionarImagemDeUrlForm", Sub() Mostra(New AdicionarImagemDeUrlForm()))
        ' A dialog of the part with a text field: right-click gives the AI helpers and spell check, Ctrl+Alt+Y dictates.
        Entradas.Add("APopUpForm", Sub()
                                       Dim formulario As New APopUpForm With {.Text = "APopUpForm"}
                                       Dim texto As New MyMemoEdit With {.Dock = DockStyle.Fill, .Text = "Um texto para reescrever, verificar e ler."}
                                       Dim ler As New Button With {.Dock = DockStyle.Bottom, .Text = "Ler em voz alta"}
                                       ' The handler is Async Sub, so an exception from the
                                       ' awaited call surfaces on the UI thread after Abre's Try
                                       ' has already finished.
                                       AddHandler ler.Click, Async Sub() Await AzureServices.Instance.IniciarAudio(texto.Text)
                                       ' The Fill control is added before the Bottom one: WinForms
                                       ' docks from the last-added control back, so the button
                                       ' takes the bottom strip first and the memo fills the rest.
                                       formulario.Controls.Add(texto)
                                       formulario.Controls.Add(ler)
                                       Mostra(formulario)
                                   End Sub)

        ' Keys come already sorted by the dictionary's comparer; the list is filled once, so an
        ' entry added after this line would never appear in it.
        lstEntradas.Items.AddRange(Entradas.Keys.ToArray())
        Controls.Add(lstEntradas)
        ' With nothing selected, SelectedItem is Nothing, CStr keeps it Nothing and Abre returns
        ' at once.
        AddHandler lstEntradas.DoubleClick, Sub() Abre(CStr(lstEntradas.SelectedItem))
        ' Enter opens the selection the same way a double-click does.
        AddHandler lstEntradas.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then Abre(CStr(lstEntradas.SelectedItem))
    End Sub

    ''' <summary>Opens the entry of that name; an error on the way is shown as the part shows errors.</summary>
    Public Sub Abre(nome As String)
        Dim abrir As Action = Nothing
        ' Nothing or an unknown name, such as a mistyped "--open" argument, is ignored silently
        ' instead of raising an error.
        If nome Is Nothing OrElse Not Entradas.TryGetValue(nome, abrir) Then Return
        Try
            ' The Try covers building the entry and the ShowDialog call itself; exceptions raised
            ' inside an open dialog's handlers are routed through Application.ThreadException to
            ' MostraErro instead.
            abrir()
        Catch ex As Exception
            MostraErro(nome, ex)
        End Try
    End Sub

    ''' <summary>Logs the error and shows it as the part shows errors (also for an error raised later in an open dialog).</summary>
    Public Sub MostraErro(titulo As String, ex As Exception)
        ' Logged before the message is shown, because ShowMessage here is modal.
        BError.LogSystemError(ex)
        ' The title is the entry name or form caption, the message is ex.Message, and the full
        ' ex.ToString() goes to the details.
        MessageController.Instance.ShowMessage(titulo, ex.Message, ex.ToString(), MessageController.enumIcon.Error)
    End Sub

    Private Function Colaboradores() As DataTable
        ' Runs a new query on each call and returns the first table of the result; an entry with a
        ' failed query ends in Abre's error handling.
        Return DBHelper.ExecuteDataSet(Conexao, "select ID, Nome, Email from Colab").Tables(0)
    End Function

    Private Sub Mostra(formulario As Form)
        ' Takes ownership of the form: a form shown with ShowDialog is not disposed on close, so
        ' Using disposes it once the dialog returns.
        Using formulario
            formulario.ShowDialog(Me)
        End Using
    End Sub

    Private Sub Aloja(controlo As Control, nome As String)
        ' Dock is set before the control is added, so it fills the 900×600 client area from the
        ' start.
        controlo.Dock = DockStyle.Fill
        ' Disposing the dialog also disposes its child controls, so the hosted control is disposed
        ' after use and must not be reused.
        Using formulario As New APopUpForm With {.Text = nome, .ClientSize = New Size(900, 600)}
            formulario.Controls.Add(controlo)
            formulario.ShowDialog(Me)
        End Using
    End Sub

End Class
