''' <summary>Part 004's notification dialogs on 007's notifications.</summary>
Public Class NotificationFormTests

    ''' <summary>An e-mail account on the SMTP listener and a template of a new type, in Portuguese (default) and English.</summary>
    Private Shared Function NovoModelo(porta As Integer) As Lanletia.GalveTor.Shared.Libraries.Notifications.Template
        ' English is inserted only when missing, with ID 9131, so repeated runs do not duplicate
        ' it. The template's en-GB entry needs this language.
        Executa("if not exists (select 1 from WLanguages where Code='en-GB') insert into WLanguages (ID, Descr, Code) values (9131, 'English', 'en-GB')")
        ' A new Guid in Descr keeps each run's account distinct. Host and port point at the local
        ' SMTP listener, so sent mail can be read back.
        Dim conta As New Lanletia.GalveTor.Shared.Libraries.Notifications.Account With {.Descr = "T16 " & Guid.NewGuid().ToString("N"), .SMTPFrom = "lanletia@example.test", .SMTPHost = "127.0.0.1", .SMTPPort = porta, .SMTPUserName = "lanletia"}
        ' conta.ID is read after SetAccount to become the template's default sending account.
        Assert.False(Lanletia.GalveTor.Shared.Libraries.Notifications.SetAccount(Conexao, conta).HasErrors())
        ' The Portuguese subject and body are the template's own default. English goes in
        ' Languages under en-GB.
        Dim modelo As New Lanletia.GalveTor.Shared.Libraries.Notifications.Template With {.Description = "Encomenda pronta", .Type = "T16" & Guid.NewGuid().ToString("N"), .ContaEnvioDefault = conta.ID,
                                                       .Subject = "Encomenda pronta", .Template = "<p>A encomenda esta pronta.</p>"}
        modelo.Languages.Add(New Lanletia.GalveTor.Shared.Libraries.Notifications.Template.Language With {.LanguageCode = "en-GB", .Subject = "Order ready", .Template = "<p>Your order is ready.</p>"})
        ' The Id that SetTemplate leaves on modelo is what the form's txtTemplateID is set to
        ' later.
        Assert.False(Lanletia.GalveTor.Shared.Libraries.Notifications.SetTemplate(Conexao, 1, modelo).HasErrors())
        Return modelo
    End Function

    <Fact>
    Public Sub NotificationForm_ComposesFromTheTemplateInTheLanguage_AndTheMailIsSent()
        Using smtp As New SmtpStandIn()
            Dim modelo = NovoModelo(smtp.Porta)
            ' LanguageCode en-GB makes the form compose from the English entry; the Notification
            ' starts empty.
            Using form As New NotificationForm With {.ConnectionString = Conexao, .TemplateType = modelo.Type, .LanguageCode = "en-GB", .Notification = New Lanletia.GalveTor.Shared.Libraries.Notifications.Notification()}
                Mostra16(form)
                ' "Order ready" shows that the English entry was picked.
                Assert.Equal("Order ready", Membro16(form, "txtSubject").EditValue)
                ' With no template chosen the attributes have no message to go into.
                form.AtributosNotificacao("Cliente") = "Ana"
                ' Clearing the template and choosing it again means the form composes once more
                ' after Cliente has been set.
                Membro16(form, "txtTemplateID").EditValue = Nothing
                Membro16(form, "txtTemplateID").EditValue = modelo.Id
                Membro16(form, "txtTo").EditValue = "cliente@example.test"
                Membro16(form, "txtCC").EditValue = "gestor@example.test"
                ' Respondendo16 gathers the messages shown during the click. They become the
                ' failure text of the Id assertion, so a failed save shows why.
                Dim mensagens = Respondendo16(Sub() Membro16(form, "btnSave").PerformClick())
                Assert.Equal(DialogResult.OK, form.DialogResult)
                Assert.True(form.NotificationId > 0, String.Join(" ", mensagens))
                ' SendSynchronous sends pending notifications to the listener before the mail is
                ' looked for.
                Assert.False(New BNotif().SendSynchronous(Conexao).HasErrors())
                ' Exactly one received message may have the English subject, and its raw text must
                ' hold the English body and both addresses.
                Dim mail = Assert.Single(smtp.Mensagens, Function(m) m.Contains("Order ready"))
                Assert.Contains("Your order is ready.", mail)
                Assert.Contains("cliente@example.test", mail)
                Assert.Contains("gestor@example.test", mail)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TemplatesForm_CreatesEditsAndDeletesATemplate()
        ' The type gets a new Guid, so ModelosDoTipo sees only this test's templates, which Single
        ' and Empty below rely on.
        Dim tipo = "T16" & Guid.NewGuid().ToString("N")
        Dim ModelosDoTipo = Function() Lanletia.GalveTor.Shared.Libraries.Notifications.GetTemplates(Conexao, New Lanletia.GalveTor.Shared.Libraries.Notifications.Template.Filter With {.Type = tipo})
        Using form As New TemplatesForm With {.ConnectionString = Conexao}
            Mostra16(form)
            ' btnNew starts a blank template before the fields are filled.
            Membro16(form, "btnNew").PerformClick()
            Membro16(form, "txtDescription").EditValue = "Aviso de visita"
            Membro16(form, "txtSubject").EditValue = "Visita marcada"
            Membro16(form, "txtType").EditValue = tipo
            Membro16(form, "txtActive").EditValue = True
            ' The body goes into the RichEditControl's HtmlText. The later check uses Contains
            ' rather than equality on the saved template.
            DirectCast(Membro16(form, "txtTemplate"), DevExpress.XtraRichEdit.RichEditControl).Document.HtmlText = "<p>A visita esta marcada.</p>"
            Membro16(form, "btnSave").PerformClick()
            Assert.Equal(DialogResult.OK, form.DialogResult)
        End Using
        Dim criado = ModelosDoTipo().Single()
        ' The tuple compares description, subject and active state in one assertion.
        Assert.Equal(("Aviso de visita", "Visita marcada", True), (criado.Description, criado.Subject, criado.Active))
        Assert.Contains("A visita esta marcada.", criado.Template)

        Using form As New TemplatesForm With {.ConnectionString = Conexao}
            Mostra16(form)
            ' Picking the template from the form's Templates list by Id loads it into the form's
            ' fields for editing.
            form.Template = form.Templates.Single(Function(t) t.Id = criado.Id)
            Membro16(form, "txtDescription").EditValue = "Aviso de visita (cliente)"
            Membro16(form, "btnSave").PerformClick()
        End Using
        ' Single still holds after the edit, so saving updated the same row instead of adding one.
        Assert.Equal("Aviso de visita (cliente)", ModelosDoTipo().Single().Description)

        Using form As New TemplatesForm With {.ConnectionString = Conexao}
            Mostra16(form)
            form.Template = form.Templates.Single(Function(t) t.Id = criado.Id)
            ' Delete closes the form with OK and leaves no template of the type.
            Membro16(form, "btnDelete").PerformClick()
            Assert.Equal(DialogResult.OK, form.DialogResult)
        End Using
        Assert.Empty(ModelosDoTipo())
    End Sub

    <Fact>
    Public Sub AccountsForm_SavesTestsAndDeletesAnAccount()
        ' The Guid name is how the saved account is found again below.
        Dim nome = "T16 " & Guid.NewGuid().ToString("N")
        Using smtp As New SmtpStandIn()
            Using form As New AccountsForm With {.ConnectionString = Conexao}
                Mostra16(form)
                Membro16(form, "btnNew").PerformClick()
                Membro16(form, "txtDescr").EditValue = nome
                Membro16(form, "txtSMTPFrom").EditValue = "lanletia@example.test"
                Membro16(form, "txtSMTPHost").EditValue = "127.0.0.1"
                ' The port field takes Value rather than EditValue.
                Membro16(form, "txtSMTPPort").Value = smtp.Porta
                Membro16(form, "txtSMTPUserName").EditValue = "lanletia"
                Membro16(form, "btnSave").PerformClick()
                Assert.Equal(DialogResult.OK, form.DialogResult)
            End Using
            Dim conta = Lanletia.GalveTor.Shared.Libraries.Notifications.GetAccounts(Conexao).Single(Function(a) a.Descr = nome)
            ' Host and port come back as entered.
            Assert.Equal(("127.0.0.1", smtp.Porta), (conta.SMTPHost, conta.SMTPPort))

            ' The test runs 007's account checks; the form has no field for the test address (nor does 007 keep one), so it is reported missing.
            Using form As New AccountsForm With {.ConnectionString = Conexao}
                Mostra16(form)
                ' Choosing the account from the form's own list loads it for testing and deleting.
                form.Account = form.Accounts.Single(Function(a) a.ID = conta.ID)
                ' The test click shows exactly one message, and it names the account's missing
                ' e-mail.
                Assert.Contains("email da conta", Respondendo16(Sub() Membro16(form, "btnTest").PerformClick()).Single())
                Membro16(form, "btnDelete").PerformClick()
                Assert.Equal(DialogResult.OK, form.DialogResult)
            End Using
            ' Once deleted, no account with this name remains.
            Assert.DoesNotContain(Lanletia.GalveTor.Shared.Libraries.Notifications.GetAccounts(Conexao), Function(a) a.Descr = nome)
        End Using
    End Sub

    <Fact>
    Public Sub AddContactsForm_AddsTheChosenContactToTheFieldPicked()
        ' The fixed ID 1611 is deleted before the insert so the test can run again.
        Executa("delete from Colab where ID=1611; insert into Colab (ID, Nome, Email, Activo) values (1611, 'Rita T16', 'rita16@example.test', 1)")
        ' A caller-supplied suggestion, listed alongside the collaborators.
        Dim extra As New List(Of Lanletia.GalveTor.Shared.Libraries.Notifications.SuggestedContact) From {New Lanletia.GalveTor.Shared.Libraries.Notifications.SuggestedContact With {.Nome = "Cliente", .Email = "cliente@example.test"}}
        Using form As New AddContactsForm(Conexao, "gestor@example.test", "", "", extra)
            Mostra16(form)
            Dim vista = DirectCast(Membro16(form, "grdContactView"), DevExpress.XtraGrid.Views.Grid.GridView)
            Dim contactos = Enumerable.Range(0, vista.RowCount).Select(Function(i) DirectCast(vista.GetRow(i), Lanletia.GalveTor.Shared.Libraries.Notifications.SuggestedContact).Email).ToList()
            ' The caller's extra contact comes first, ahead of the collaborators from Colab.
            Assert.Equal("cliente@example.test", contactos(0))
            Assert.Contains("rita16@example.test", contactos)

            vista.ClearSelection()
            ' Rita's row is found by her address, since her position among collaborators is not
            ' fixed.
            vista.SelectRow(contactos.IndexOf("rita16@example.test"))
            Membro16(form, "btnTo").PerformClick()
            vista.ClearSelection()
            ' Row 0 is the extra contact, which goes to BCC.
            vista.SelectRow(0)
            Membro16(form, "btnBCC").PerformClick()
            ' Saving through OkCancelOperation fills the three properties; CC stays empty.
            DirectCast(Membro16(form, "txtOkCancelOperation"), OkCancelOperation).ButtonSave.PerformClick()
            Assert.Equal(("gestor@example.test; rita16@example.test", "", "cliente@example.test"), (form.ToContacts, form.CCContacts, form.BCCContacts))
        End Using
    End Sub

    ''' <summary>A notification type a module exports: its properties are the fields a template may hold.</summary>
    <ComponentModel.Composition.Export(GetType(Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes))>
    Public Class EncomendaT16
        Implements Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes
        ''' <summary>
        ''' Identifier is what the editor's TemplateName is matched against. Numero and NomeCliente
        ''' are the fields a template of this type can hold.
        ''' </summary>
        Public Property Identifier As String = "EncomendaT16" Implements Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes.Identifier
        Public Property Name As String = "Encomenda" Implements Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes.Name
        Public Property AditionalFields As Dictionary(Of String, Object) Implements Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes.AditionalFields
        Public Property PropertyDescriptions As Dictionary(Of String, String) Implements Lanletia.GalveTor.Shared.Libraries.Notifications.INotificationAttributes.PropertyDescriptions
        Public Property Numero As Integer
        ''' <summary>
        ''' The DisplayName becomes the node key §Cliente§, while the node text stays the property
        ''' name NomeCliente, as asserted below.
        ''' </summary>
        <ComponentModel.DisplayName("Cliente")>
        Public Property NomeCliente As String
    End Class

    <Fact>
    Public Sub MyTemplateEditor_ListsTheTypesFields_AndInsertsTheChosenOne()
        ' With SemCamposT16 the template has no fields, so the field column collapses to zero
        ' width.
        Using form As New Form, editor As New MyTemplateEditor With {.TemplateName = "SemCamposT16", .Dock = DockStyle.Fill}
            form.Controls.Add(editor)
            Mostra16(form)
            ' First a template with no fields, which hides the field column; then one with fields, which shows it again.
            Dim colunas = DirectCast(Membro16(editor, "Layout"), TableLayoutPanel).ColumnStyles
            ' Inicia gets the assembly name to search. The loop pumps messages for up to 10
            ' seconds until the column collapses; past the limit it stops and the later assertions
            ' fail.
            editor.Inicia("RalraVanCommonComponents.Tests")
            Dim limite = Now.AddSeconds(10)
            Do While colunas(0).Width <> 0 AndAlso Now < limite
                Application.DoEvents()
            Loop
            editor.TemplateName = "EncomendaT16"
            editor.Inicia("RalraVanCommonComponents.Tests")
            Dim arvore = DirectCast(Membro16(editor, "Tree"), Infragistics.Win.UltraWinTree.UltraTree)
            limite = Now.AddSeconds(10)
            ' The same wait covers the field tree being filled for EncomendaT16.
            Do While arvore.Nodes.Count = 0 AndAlso Now < limite
                Application.DoEvents()
            Loop
            ' Each key is the DisplayName (or the property name) between § marks, and each text is
            ' the property name. The result is sorted because node order is not asserted.
            Assert.Equal({"§Cliente§:NomeCliente", "§Numero§:Numero"}, arvore.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).Select(Function(n) n.Key & ":" & n.Text).OrderBy(Function(x) x))
            Assert.NotEqual(0, colunas(0).Width)
            ' A further lookup in the same assembly loads no new copy of it.
            Dim copias = Function() AppDomain.CurrentDomain.GetAssemblies().Count(Function(a) a.GetName().Name = "RalraVanCommonComponents.Tests")
            ' The assembly copies are counted before and after a direct lookup, and the two counts
            ' must match.
            Dim antes = copias()
            Assert.NotEmpty(Lanletia.GalveTor.Shared.Libraries.Notifications.GetNotificationAttributesEspecifico("EncomendaT16", "RalraVanCommonComponents.Tests"))
            Assert.Equal(antes, copias())

            ' The Numero node is selected by its key. The double-click handler then inserts that
            ' key into the editor's HTML.
            arvore.SelectedNode = arvore.Nodes("§Numero§")
            Chama16(editor, "Tree_DoubleClick", arvore, EventArgs.Empty)
            Assert.Contains("§Numero§", editor.HTML)
        End Using
    End Sub

    <Fact>
    Public Sub AdicionarDestinatario_ListsAndFiltersAddressees_AndReturnsTheChosen()
        ' The fixed IDs are deleted first so the test can run again. In the insert, the doubled
        ' quote stores D'Avila.
        Executa("delete from Resp where Id in (1621, 1622); delete from Sector where Id=1621; delete from Colab where ID in (1621, 1622)")
        Executa("insert into Resp (Id, Descr, activo) values (1621, 'Qualidade T16', 1); insert into Resp (Id, Descr, activo) values (1622, 'D''Avila T16', 1);
                 insert into Sector (Id, Descr) values (1621, 'Montagem T16');
                 insert into Colab (ID, Nome, Email, Activo, Externo) values (1621, 'Ana T16', 'ana16@example.test', 1, 0); insert into Colab (ID, Nome, Email, Activo, Externo) values (1622, 'Rui T16', 'rui16@example.test', 1, 0)")
        ' The third argument gives the user an e-mail, which appears in the user node as "name -
        ' <email>".
        NovoUtilizador("t16dest", "x", "t16dest@example.test")
        Dim escolhidos As New List(Of String)
        Using form As New AdicionarDestinatarioForm With {.ConString = Conexao, .MostraUtilizador = True, .MostraEmail = True}
            ' MySecReturnEvent hands back the chosen nodes, and their keys are collected for the
            ' final assertion.
            AddHandler form.MySecReturnEvent, Sub(nos) escolhidos.AddRange(nos.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).Select(Function(n) n.Key))
            Mostra16(form)
            Dim Textos = Function(arvore As String) DirectCast(Membro16(form, arvore), Infragistics.Win.UltraWinTree.UltraTree).Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).Select(Function(n) n.Text).ToList()
            Assert.Contains("Qualidade T16", Textos("TreeResponsabilidades"))
            Assert.Contains("t16dest - <t16dest@example.test>", Textos("TreeUtilizadores"))
            Dim sector = DirectCast(Membro16(form, "TreeSetores"), Infragistics.Win.UltraWinTree.UltraTree).Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).Single(Function(n) n.Text = "Montagem T16")
            ' The sector node has two children, keyed SR§ and SC§ followed by the sector ID.
            Assert.Equal({"SR§1621", "SC§1621"}, sector.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).Select(Function(n) n.Key))

            ' Filters: the typed text (a quote included) narrows each list.
            Membro16(form, "EditResp").Text = "D'Avila"
            ' Only D'Avila T16 remains, so the quote in the filter text does not break the filter.
            Assert.Equal({"D'Avila T16"}, Textos("TreeResponsabilidades"))
            Membro16(form, "EditColaboradores").Text = "Rui T16"
            ' Collaborators appear in the ColabGrid's inner myGrid, where the filter leaves only
            ' ID 1622.
            Dim grelha = DirectCast(Membro16(form, "ColabGrid1"), ColabGrid).myGrid
            Assert.Equal({1622}, grelha.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Select(Function(r) CInt(r.Cells("ID").Value)))

            ' The chosen sector's collaborators go back to the caller on a double-click.
            DirectCast(Membro16(form, "TreeSetores"), TreeView).SelectedNode = sector.Nodes(1)
            ' The handler is run directly, and only the selected SC§1621 key reaches the caller.
            Chama16(form, "TreeSetores_DoubleClick", Membro16(form, "TreeSetores"), EventArgs.Empty)
            Assert.Equal({"SC§1621"}, escolhidos)
        End Using
    End Sub

End Class
