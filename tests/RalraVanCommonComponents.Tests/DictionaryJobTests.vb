''' <summary>Dictionary jobs of part 004: translating screens after sign-in, the dictionary maintenance control and field translations.</summary>
Public Class DictionaryJobTests

    <Fact>
    Public Sub DictionaryController_TranslatesTheForm_AnUnknownTextStaysAndIsPostedAsUntranslated()
        ' Deleting ID 1410 first lets the insert run again on every test run, so the dictionary
        ' holds exactly this one entry for the button's text.
        Executa("delete from Dictionaries where ID=1410; insert into Dictionaries (ID, [Key], Value, CodeLang) values (1410, 'Gravar registo', 'Save record', 'en-US')")
        ' The dictionary API: a listener on this machine that reads one request and answers 201.
        Dim api As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        ' Port 0 lets the operating system pick a free port. The listener must be started before
        ' LocalEndpoint is read, because the port is known only once the socket is bound.
        api.Start()
        ' The URL carries the listener's port, so the controller's posts arrive here. The path is
        ' checked against the request line further down.
        Configura("Dictionary", "EndpointAddress", $"http://127.0.0.1:{CType(api.LocalEndpoint, Net.IPEndPoint).Port}/api/dictionary")
        Configura("Dictionary", "AuthenticationToken", "Token-14")
        ' With "1", a text the dictionary cannot translate is expected to be posted to the
        ' endpoint. The Finally block sets it back to "0".
        Configura("Dictionary", "PostUntranslatedEntrys", "1")
        Try
            ' Initialize runs before the form is built, so TranslateForm below looks texts up in
            ' en-US, where the row inserted above lives.
            DictionaryController.Initialize(Conexao, 1, Nothing, Nothing, "en-US")
            Using janela As New Form With {.Text = "Texto sem tradução 14"}
                Dim botao As New Button With {.Text = "Gravar registo"}
                Dim painel As New Panel()
                painel.Controls.Add(botao)
                ' The button sits inside a panel, so translation has to reach nested controls and
                ' not only the form's own children.
                janela.Controls.Add(painel)
                janela.Show()
                DictionaryController.Instance.TranslateForm(janela)
                ' The button's text has a dictionary row and changes. The title has none, so it
                ' stays as it is and becomes the key that is posted.
                Assert.Equal("Save record", botao.Text)
                Assert.Equal("Texto sem tradução 14", janela.Text)
            End Using

            ' The dictionary service's loop looks for new keys every 30 seconds.
            Dim ligacao = api.AcceptTcpClientAsync()
            ' Waiting 45 seconds leaves a margin over the 30-second loop. If nothing connects,
            ' Wait returns False and the test fails instead of hanging.
            Assert.True(ligacao.Wait(TimeSpan.FromSeconds(45)))
            Using cliente = ligacao.Result, canal = cliente.GetStream()
                ' With a read timeout, a client that stops sending makes ReadLine throw after 10
                ' seconds instead of blocking the test for ever.
                canal.ReadTimeout = 10000
                Dim leitor As New StreamReader(canal, Text.Encoding.UTF8)
                Dim cabecalhos As New List(Of String)
                ' Header lines are collected up to the first empty line, which ends the HTTP
                ' header block. A Nothing from a closed stream also ends the loop.
                Do
                    Dim linha = leitor.ReadLine()
                    If String.IsNullOrEmpty(linha) Then Exit Do
                    cabecalhos.Add(linha)
                Loop
                Dim escreve = Sub(texto As String)
                                  Dim bytes = Text.Encoding.ASCII.GetBytes(texto)
                                  canal.Write(bytes, 0, bytes.Length)
                              End Sub
                ' A client that sent "Expect: 100-continue" holds its body until this interim
                ' reply arrives. Without the reply, the body loop below would have nothing to
                ' read.
                If cabecalhos.Any(Function(c) c.StartsWith("Expect: 100-continue", StringComparison.OrdinalIgnoreCase)) Then escreve("HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                Dim corpo As New Text.StringBuilder()
                ' Content-Length is not used. Characters are read one at a time until the text
                ' ends with "}", which closes the JSON object.
                Do While Not corpo.ToString().EndsWith("}")
                    corpo.Append(ChrW(leitor.Read()))
                Loop
                ' The 201 is written only after the whole body has been read, so the client sees
                ' the post succeed.
                escreve("HTTP/1.1 201 Created" & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
                ' The first collected line is the request line, for example "POST /api/dictionary
                ' HTTP/1.1". The trailing space checks the exact path, not just a prefix of it.
                Assert.StartsWith("POST /api/dictionary ", cabecalhos(0))
                ' The token is expected as the whole Authorization header value, with no scheme
                ' word in front of it.
                Assert.Contains("Authorization: Token-14", cabecalhos)
                Assert.Contains("""Key"":""Texto sem tradução 14""", corpo.ToString())
                Assert.Contains("""CodeLang"":""en-US""", corpo.ToString())
            End Using
        Finally
            ' Cleanup runs even when an assertion fails: the listener stops, posting is turned off
            ' and the controller goes back to pt-PT, so tests that follow do not see English
            ' translations.
            api.Stop()
            Configura("Dictionary", "PostUntranslatedEntrys", "0")
            DictionaryController.Initialize(Conexao, 0, Nothing, Nothing, "pt-PT")
        End Try
    End Sub

    ''' <summary>
    ''' Drives the Dictionary control against the database: a cell edit, find and replace and
    ''' translation from the row menu, a new row, a language change, saves that are refused and
    ''' saves that succeed, and deletions.
    ''' </summary>
    <Fact>
    Public Sub DictionaryControl_ListsAddsAndEditsEntries_AndFindsAndReplacesFromTheRowMenu()
        ' Every key this test writes starts with "T14 ", so one like pattern clears all rows left
        ' by earlier runs, including the "T14 Abrir" row added below.
        Executa("delete from Dictionaries where [Key] like 'T14 %'")
        ' Languages are inserted only when their code is missing, so a row that already exists is
        ' reused. en-GB is needed later as the target of "Substituir língua".
        Executa("if not exists (select 1 from WLanguages where Code='en-US') insert into WLanguages (ID, Descr, Code) values (9141, 'English (US)', 'en-US')")
        Executa("if not exists (select 1 from WLanguages where Code='en-GB') insert into WLanguages (ID, Descr, Code) values (9131, 'English', 'en-GB')")
        ' The client's dictionary: IDs below 10,000,000. The dates are literals, as database/example.sql writes them.
        Configura("Dictionary", "DictionaryMode", "C")
        ' Takes the next ID in the client range: the range's maximum plus one, or 1 when the range
        ' is empty. For example, a maximum of 57 gives rows 58, 59 and 60.
        Dim id = CInt(Executa("select isnull(max(ID), 0) + 1 from Dictionaries where ID < 10000000"))
        ' The third row's language, xx-XX, is not in WLanguages. It is used to check that
        ' Translate leaves a row alone.
        Executa("insert into Dictionaries (ID, [Key], Value, CodeLang, DataAlteracao) values (@p0, 'T14 Fechar', 'Close', 'en-US', '2026-01-01'), (@p0 + 1, 'T14 Sair', 'Exit T14x', 'en-US', '2026-01-01'), (@p0 + 2, 'T14 Nada', 'Nada', 'xx-XX', '2026-01-01')", id)
        Dim destruido = False
        Using janela As New Form(), controlo As New Dictionary()
            janela.Controls.Add(controlo)
            janela.Show()
            AddHandler controlo.HandleDestroyed, Sub() destruido = True
            ' Inicialize is called once the control is on a shown form.
            controlo.Inicialize(Conexao, 1, Nothing, Nothing, "pt-PT")
            Dim grade = Campo(Of DevExpress.XtraGrid.GridControl)(controlo, "grdDictionaries")
            Dim vista = CType(grade.MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            ' Gravar clicked; the messages it showed.
            Dim grava = Function() Responde(Sub() Campo(Of OkCancelOperation)(controlo, "txtOkCancelOperation").ButtonSave.PerformClick(), DialogResult.OK)
            ' linhaDe finds a row handle by Key. Single fails when the key is missing or repeated,
            ' so handles are looked up again after rows are added or keys change.
            Dim linhaDe = Function(chave As String) Enumerable.Range(0, vista.RowCount).Single(Function(h) CStr(vista.GetRowCellValue(h, "Key")) = chave)
            Dim linha = linhaDe("T14 Fechar")

            ' A cell typed into as soon as the grid shows.
            Dim tabela = grade.Controls.OfType(Of DataGridView)().Single()
            ' Editing through the DataGridView hosted in the grid shows that a typed value reaches
            ' the view's row values.
            tabela.CurrentCell = tabela.Rows(linha).Cells("Value")
            ' BeginEdit returns False when the cell cannot be edited, so the assertion catches a
            ' read-only cell before any text is typed.
            Assert.True(tabela.BeginEdit(True))
            tabela.EditingControl.Text = "Close window"
            tabela.EndEdit()
            Assert.Equal("Close window", vista.GetRowCellValue(linha, "Value"))

            ' The row's menu (right-click on the cell), its "Localizar e substituir": Substituir tudo, then Localizar.
            Dim menu As DevExpress.Utils.Menu.DXPopupMenu = Nothing
            ' The handler keeps the row menu and sets Allow to False, so no popup ever appears.
            ' The kept menu is used again for Translate, and once more after the second
            ' right-click.
            AddHandler vista.PopupMenuShowing, Sub(o, e)
                                                   menu = e.Menu
                                                   e.Allow = False
                                               End Sub
            Dim celula = tabela.GetCellDisplayRectangle(tabela.CurrentCell.ColumnIndex, linha, False)
            ' OnMouseUp is protected, so Chama16 calls it by name. The point is 3 pixels inside
            ' the cell, so the click lands on that row.
            Chama16(tabela, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, celula.X + 3, celula.Y + 3, 0))
            ' The right-click moves the focus to the row under the pointer.
            Assert.Equal(linha, vista.FocusedRowHandle)
            Assert.Equal(3, menu.Items.Count)
            ' The menu item is found by the operation value in its Tag, not by its caption.
            menu.Items.Single(Function(i) Dictionary.MenuColumnInfo.EnumOperation.FindAndReplace.Equals(i.Tag)).GenerateClickEvent()
            ' The menu item opened the find form, which is looked up among the open forms. Using
            ' disposes it afterwards.
            Using procura = Application.OpenForms.OfType(Of FindAndReplaceForm)().Single()
                Membro16(procura, "textLocalizar").EditValue = "T14x"
                Membro16(procura, "textSubstituir").EditValue = "T14y"
                ' Replace All turns "Exit T14x" into "Exit T14y". Find then focuses the row that
                ' holds the new text, which shows the replacement was written to the view.
                Membro16(procura, "buttonReplaceAll").PerformClick()
                Membro16(procura, "textLocalizar").EditValue = "T14y"
                Membro16(procura, "buttonFind").PerformClick()
                Assert.Equal("Exit T14y", vista.GetFocusedRowCellValue("Value"))
                ' After find and replace, the wait form controller holds no window.
                Assert.Null(Membro16(WaitFormController.Instance, "janela"))
            End Using
            ' "Traduzir" on a row whose language is not in the list leaves it as it was.
            Dim nada = linhaDe("T14 Nada")
            ' Clearing the selection first means only the "T14 Nada" row is selected when
            ' Translate is clicked.
            vista.ClearSelection()
            vista.SelectRow(nada)
            menu.Items.Single(Function(i) Dictionary.MenuColumnInfo.EnumOperation.Translate.Equals(i.Tag)).GenerateClickEvent()
            ' The row's language has no entry in the language list, so its value stays as it was.
            Assert.Equal("Nada", vista.GetRowCellValue(nada, "Value"))

            vista.AddNewRow()
            vista.SetRowCellValue(vista.FocusedRowHandle, "Key", "T14 Abrir")
            vista.SetRowCellValue(vista.FocusedRowHandle, "Value", "Open")
            vista.SetRowCellValue(vista.FocusedRowHandle, "CodeLang", "en-US")
            ' UpdateCurrentRow commits the new row, so the save that follows includes it.
            vista.UpdateCurrentRow()
            Dim mensagens = grava()

            ' Assert.Single also fails when the save showed no message or more than one.
            Assert.Contains("Gravado com sucesso.", Assert.Single(mensagens))
            ' One save wrote the cell edit, the find-and-replace result and the new row together.
            Assert.Equal("Close window", CStr(Executa("select Value from Dictionaries where ID=@p0", id)))
            Assert.Equal("Exit T14y", CStr(Executa("select Value from Dictionaries where ID=@p0", id + 1)))
            Assert.Equal("Open", CStr(Executa("select Value from Dictionaries where [Key]='T14 Abrir' and CodeLang='en-US'")))
            Assert.Contains("T14 Abrir", Enumerable.Range(0, vista.RowCount).Select(Function(h) CStr(vista.GetRowCellValue(h, "Key"))))

            ' The row chosen, its menu, "Substituir língua", English (en-GB); then Gravar saves the new language.
            linha = linhaDe("T14 Fechar")
            vista.ClearSelection()
            vista.SelectRow(linha)
            celula = tabela.GetCellDisplayRectangle(tabela.Columns("Value").Index, linha, False)
            Chama16(tabela, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, celula.X + 3, celula.Y + 3, 0))
            Dim linguas = DirectCast(menu.Items.Single(Function(i) Dictionary.MenuColumnInfo.EnumOperation.ReplaceLanguage.Equals(i.Tag)), DevExpress.Utils.Menu.DXSubMenuItem)
            ' Each language item's Tag ends with "|" and the language code, so the suffix picks
            ' en-GB.
            linguas.Items.Single(Function(i) CStr(i.Tag).EndsWith("|en-GB")).GenerateClickEvent()
            mensagens = grava()
            Assert.Contains("Gravado com sucesso.", Assert.Single(mensagens))
            Assert.Equal("en-GB", CStr(Executa("select CodeLang from Dictionaries where ID=@p0", id)))

            ' A save refused (two rows with one key and language); the key put back, the next save also writes the other edit.
            vista.SetRowCellValue(linhaDe("T14 Abrir"), "Value", "Open T14")
            ' Now two rows have key "T14 Abrir" with language en-US, so the save is refused.
            vista.SetRowCellValue(linhaDe("T14 Sair"), "Key", "T14 Abrir")
            mensagens = grava()
            Assert.Contains("Existem valores repetidos.", Assert.Single(mensagens))
            ' Two rows now share the key, so the row is found by its ID, id + 1, and its key is
            ' put back.
            vista.SetRowCellValue(Enumerable.Range(0, vista.RowCount).Single(Function(h) CInt(vista.GetRowCellValue(h, "ID")) = id + 1), "Key", "T14 Sair")
            Assert.Contains("Gravado com sucesso.", Assert.Single(grava()))
            ' The value edited before the refused save is written by this later save, so the
            ' refusal kept the pending edit.
            Assert.Equal("Open T14", CStr(Executa("select Value from Dictionaries where [Key]='T14 Abrir' and CodeLang='en-US'")))

            ' Refused again, then both rows deleted: a save of deletions alone, which succeeds.
            vista.SetRowCellValue(linhaDe("T14 Abrir"), "Value", "Open T14b")
            vista.SetRowCellValue(linhaDe("T14 Sair"), "Key", "T14 Abrir")
            Assert.Contains("Existem valores repetidos.", Assert.Single(grava()))
            vista.ClearSelection()
            ' ToList fixes the handles before selecting, so both rows with the repeated key are
            ' selected.
            For Each h In Enumerable.Range(0, vista.RowCount).Where(Function(r) CStr(vista.GetRowCellValue(r, "Key")) = "T14 Abrir").ToList()
                vista.SelectRow(h)
            Next
            ' The Delete key, sent through the protected OnKeyUp, removes the selected rows. The
            ' save then holds only deletions.
            Chama16(tabela, "OnKeyUp", New KeyEventArgs(Keys.Delete))
            mensagens = grava()
            Assert.Contains("Gravado com sucesso.", Assert.Single(mensagens))
            Assert.Equal(0, CInt(Executa("select count(*) from Dictionaries where ID=@p0", id + 1)))
        End Using
        ' Closed, the control still raises HandleDestroyed.
        Assert.True(destruido)
    End Sub

    <Fact>
    Public Sub TranslateSingleFieldForm_StoresAndReadsAFieldsTranslationPerLanguage_AndTheRecordsAreDeleted()
        Executa("delete from AMS_Descricao_Lingua where Modulo='T14Modulo'")
        Executa("if not exists (select 1 from WLanguages where Code='en-GB') insert into WLanguages (ID, Descr, Code) values (9131, 'English', 'en-GB')")
        ' fr-FR is created fresh each run with a fixed ID, so the list must show it with its
        ' description even though it has no translation.
        Executa("delete from WLanguages where ID=9142; insert into WLanguages (ID, Descr, Code) values (9142, 'Français', 'fr-FR')")
        ' Saved first with nothing typed: nothing to write, no error.
        For Each texto In {Nothing, "Blue", "Navy"}
            Using janela As New TranslateSingleFieldForm()
                Assert.False(janela.Inicia(Conexao, "14", "T14Modulo", "Descricao").HasErrors)
                janela.Show()
                ' The grid's data source is the list itself, so setting Text on an item changes
                ' what Save reads.
                Dim traducoes = CType(Campo(Of DevExpress.XtraGrid.GridControl)(janela, "dgTraducoes").DataSource, List(Of TranslationBLL.TranslatedValues))
                Assert.Contains(traducoes, Function(t) t.LanguageCode = "fr-FR" AndAlso t.LanguageDescr = "Français")
                If texto IsNot Nothing Then traducoes.Single(Function(t) t.LanguageCode = "en-GB").Text = texto
                ' An empty list means Save showed no message box, even when nothing was typed.
                Assert.Empty(Responde(Sub() Campo(Of DevExpress.XtraEditors.SimpleButton)(janela, "btnSave").PerformClick(), DialogResult.OK))
                Assert.Equal(DialogResult.OK, janela.DialogResult)
            End Using
            Dim lido = TranslationBLL.GetTranslatedField(Conexao, "14", "T14Modulo", "Descricao")
            ' Each translation is read back as code:text:description. After "Navy" there is one
            ' en-GB entry, and its description comes from WLanguages.
            Assert.Equal(If(texto Is Nothing, New String() {}, {"en-GB:" & texto & ":English"}), lido.Translations.Select(Function(t) $"{t.LanguageCode}:{t.Text}:{t.LanguageDescr}"))
        Next

        ' ApagaRegisto shows at least one dialog, answered Yes, and the deletion goes ahead
        ' without errors.
        Assert.False(Responde(Sub() Assert.False(TranslationBLL.ApagaRegisto(Conexao, "14", "T14Modulo").HasErrors), DialogResult.Yes).Count = 0)
        Assert.Empty(TranslationBLL.GetTranslatedField(Conexao, "14", "T14Modulo", "Descricao").Translations)
        ' Only fr-FR is removed. en-GB may belong to other tests or data, so it stays.
        Executa("delete from WLanguages where ID=9142")
    End Sub

End Class
