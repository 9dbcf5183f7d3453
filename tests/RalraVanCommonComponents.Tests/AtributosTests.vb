Imports System.Reflection
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports Lanletia.Shared.Libraries.Extensibility
Imports Dados = Lanletia.Shared.Libraries.Extensibility
Imports Painel17 = RalraVan.CommonComponents.Extensibility.Extensibility

''' <summary>Part 004's additional-attributes control and its dialogs, on the SQL Server stand-in (rows written by each test).</summary>
Public Class AtributosTests

    ''' <summary>An attribute of the type (its one-letter code), fixed in the module so LoadFixed shows it.</summary>
    Private Shared Function Atributo(id As Integer, tipo As String, descricao As String, modulo As String, Optional obrigatorio As String = "N", Optional sql As String = Nothing, Optional grupo As Integer? = Nothing, Optional ordem As Integer = 1, Optional fixo As Boolean = True) As Attribute
        ' Clears every row tied to the code, dependants first, so a rerun starts from nothing.
        Executa("delete from DL_Extensibility_Fields where AttributeId=@p0; delete from DL_Extensibility_FieldsHistory where AttributeId=@p0; delete from AMS_AtributosModulo where CodAtributo=@p0; delete from AMS_Atributos where CodAtributo=@p0", id)
        ' Parameters bind by position: id, descricao, tipo, obrigatorio, sql, modulo, grupo,
        ' ordem, fixo are @p0 to @p8. The value and display members are fixed to the columns of
        ' the list query on AMS_AtribTiposModulos.
        Executa("insert into AMS_Atributos (CodAtributo, Descricao, TipoAtributo, Obrigatorio, [SQL], SQLValueMember, SQLDisplayMember, GrupoAtributosId) values (@p0, @p1, @p2, @p3, @p4, 'Modulo', 'Description', @p6); insert into AMS_AtributosModulo (CodAtributo, CodModulo, Fixo, Ordem, Ln) values (@p0, @p5, @p8, @p7, 1)",
                id, descricao, tipo, obrigatorio, sql, modulo, grupo, ordem, fixo)
        ' Returns the attribute as the library reads it back from the database.
        Return Dados.GetAttribute(Conexao, id)
    End Function

    ''' <summary>The editor the control gives the value cell of the row.</summary>
    Private Shared Function Editor(painel As Painel17, linha As Integer) As RepositoryItem
        ' Builds the CustomRowCellEdit event for the row's Valor cell and calls the panel's
        ' private handler directly. The handler puts the editor in e.RepositoryItem, which stays
        ' Nothing when it assigns none, as for the separator row.
        Dim vista = DirectCast(painel.Grelha.MainView, GridView)
        Dim e As New CustomRowCellEditEventArgs(linha, vista.Columns("Valor"), Nothing)
        Chama16(painel, "grdViewExtensibility_CustomRowCellEdit", vista, e)
        Return e.RepositoryItem
    End Function

    Private Shared Sub Limpa(modulo As String)
        ' Clears the module's attribute links, values and history, but leaves the attribute
        ' definitions.
        Executa("delete from AMS_AtributosModulo where CodModulo=@p0; delete from DL_Extensibility_Fields where Module=@p0; delete from DL_Extensibility_FieldsHistory where Module=@p0", modulo)
    End Sub

    ''' <summary>Runs the menu operation of the panel on the row (as its context menu does).</summary>
    Private Shared Sub Menu(painel As Painel17, operacao As Painel17.ExtensibilityMenuColumnInfo.enumOperation, Optional linha As Integer = 0)
        ' Row 0 is the default; GetRow gives the attribute bound to that row.
        Dim atributo As Attribute = DirectCast(painel.Grelha.MainView, GridView).GetRow(linha)
        ' Builds the same menu item the context menu would, then raises its click handler with it.
        painel.OnExtensibilityMenuItemClick(painel.CreateExtensibilityMenuItem("", atributo, Nothing, operacao, False), EventArgs.Empty)
    End Sub

    ''' <summary>The panel for the module's record K1, in a shown form, with the fixed attributes added.</summary>
    Private Shared Function AbrePainel(janela As Form, modulo As String, Optional chave As String = "K1") As Painel17
        Dim painel As New Painel17 With {.Dock = DockStyle.Fill}
        janela.Controls.Add(painel)
        janela.Show()
        Dim controlador = Controlador17(modulo)
        ' Initialize comes after the form is shown, and before the values are loaded.
        painel.Initialize(controlador)
        ' Saved values of the record are loaded first; LoadFixed then adds the module's fixed
        ' attributes.
        controlador.Attributes = Dados.GetAttributesValues(Conexao, modulo, chave)
        controlador.LoadFixed()
        ' Every attribute, including those LoadFixed added, gets the record key before any save.
        controlador.Attributes.ForEach(Sub(a) a.Key = chave)
        Return painel
    End Function

    Private Shared Function Linha(painel As Painel17, tipo As Attribute.enumType) As Integer
        Dim vista = DirectCast(painel.Grelha.MainView, GridView)
        ' Returns the first row of the given type; First throws when the panel has no such row.
        Return Enumerable.Range(0, vista.RowCount).First(Function(h) CType(vista.GetRow(h), AttributeValue).Type = tipo)
    End Function

    Private Shared Function Controlador(painel As Painel17) As ExtensibilityController
        ' The controller is a non-public member of the panel, so it is read by name.
        Return DirectCast(Membro16(painel, "Controller"), ExtensibilityController)
    End Function

    Private Shared Sub SemErros(resultado As BError)
        ' The failure message lists the errors.
        Assert.False(resultado.HasErrors(), resultado.GetErrorsAsString())
    End Sub

    <Fact>
    Public Sub Painel_EachTypeGetsItsEditor_AndTheValuesAreSavedAndReadBack()
        ' Two active entries make up the list attribute's choices. The asserts below expect their
        ' descriptions, Alfa and Beta.
        Executa("delete from AMS_AtribTiposModulos where Modulo like 'T17%'; insert into AMS_AtribTiposModulos (Modulo, Ativo, [Description]) values ('T17A', 1, 'Alfa'), ('T17B', 1, 'Beta')")
        Limpa("T17P")
        ' Eight one-letter types, one row each. The assertions below find each row by its enum
        ' type.
        Dim tipos = {("T", "Texto"), ("N", "Numero"), ("D", "Data"), ("H", "Hora"), ("B", "Sim/Nao"), ("S", "Lista"), ("W", "HTML"), ("X", "Titulo")}
        For i = 0 To tipos.Length - 1
            ' Codes 171001 to 171008. Only the list type gets a query, and ordem i keeps the rows
            ' in this order.
            Atributo(171001 + i, tipos(i).Item1, tipos(i).Item2, "T17P", sql:=If(tipos(i).Item1 = "S", "select Modulo, [Description] from AMS_AtribTiposModulos where Modulo like 'T17%'", Nothing), ordem:=i)
        Next
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17P")
            Dim vista = DirectCast(painel.Grelha.MainView, GridView)
            ' One grid row per attribute: 8.
            Assert.Equal(tipos.Length, vista.RowCount)
            Assert.IsType(Of RepositoryItemCheckEdit)(Editor(painel, Linha(painel, Attribute.enumType.Boolean)))
            Assert.IsType(Of RepositoryItemDateEdit)(Editor(painel, Linha(painel, Attribute.enumType.Date)))
            Assert.IsType(Of RepositoryItemTimeEdit)(Editor(painel, Linha(painel, Attribute.enumType.Time)))
            ' Numbers get a button editor masked with "F20".
            Assert.Equal("F20", DirectCast(Editor(painel, Linha(painel, Attribute.enumType.Number)), RepositoryItemButtonEdit).Mask.EditMask)
            ' Text gets a button editor with a single button captioned "W".
            Assert.Equal({"W"}, DirectCast(Editor(painel, Linha(painel, Attribute.enumType.Text)), RepositoryItemButtonEdit).Buttons.Cast(Of DevExpress.XtraEditors.Controls.EditorButton).Select(Function(b) b.Caption))
            Dim lista = DirectCast(Editor(painel, Linha(painel, Attribute.enumType.List)), RepositoryItemSearchLookUpEdit)
            ' The list editor's source is the query's result, two rows in order.
            Assert.Equal({"Alfa", "Beta"}, DirectCast(lista.DataSource, DataTable).AsEnumerable().Select(Function(r) CStr(r("Description"))))
            ' The separator row has no editor.
            Assert.Null(Editor(painel, Linha(painel, Attribute.enumType.Separator)))

            ' Values are set as strings; the date is in yyyy-MM-dd so it can be compared after the
            ' read-back.
            Dim valores As New Dictionary(Of Attribute.enumType, String) From {
                {Attribute.enumType.Text, "azul"}, {Attribute.enumType.Number, "12.5"}, {Attribute.enumType.Date, "2026-03-01"},
                {Attribute.enumType.Time, "14:30"}, {Attribute.enumType.Boolean, "True"}, {Attribute.enumType.List, "T17B"}}
            For Each v In valores
                vista.SetRowCellValue(Linha(painel, v.Key), "Valor", v.Value)
            Next
            ' The HTML value is edited in the popup editor that its button opens.
            Dim html = DirectCast(Editor(painel, Linha(painel, Attribute.enumType.HTML)), RepositoryItemButtonEdit)
            ' The HTML row is focused before its button is clicked, and the popup's text later
            ' lands on that row's attribute.
            vista.FocusedRowHandle = Linha(painel, Attribute.enumType.HTML)
            Respondendo16(Sub() DirectCast(html.CreateEditor(), DevExpress.XtraEditors.ButtonEdit).PerformClick(html.Buttons(0)),
                          Sub(f)
                              ' The test answers the popup by setting the rich editor's HTML text
                              ' and closing it.
                              f.Controls.OfType(Of MyRichTextEditor).Single().HtmlText = "<p>ola</p>"
                              f.Close()
                          End Sub)
            ' The stored value wraps the text in HTML, so only containment is checked.
            Assert.Contains("ola", Controlador(painel).Attributes.Single(Function(a) a.Type = Attribute.enumType.HTML).Valor)

            ' Saves under user 1 for record K1, then reads the values back from the database.
            SemErros(Dados.SetAttributesValues(Conexao, 1, "T17P", "K1", Controlador(painel).Attributes))
            Dim lidos = Dados.GetAttributesValues(Conexao, "T17P", "K1")
            For Each v In valores
                Dim lido = lidos.Single(Function(a) a.Type = v.Key).Valor
                ' The date comes back in another text form, so it is parsed and reformatted; the
                ' others must match exactly, for example "12.5" back as "12.5".
                Assert.Equal(v.Value, If(v.Key = Attribute.enumType.Date, CDate(lido).ToString("yyyy-MM-dd"), lido))
            Next
            Assert.Contains("ola", lidos.Single(Function(a) a.Type = Attribute.enumType.HTML).Valor)
        End Using
    End Sub

    <Fact>
    Public Sub Historico_ShowsEachSavedValueOfTheRow()
        Limpa("T17H")
        Dim cor = Atributo(171101, "T", "Cor", "T17H")
        For Each valor In {"azul", "verde"}
            ' Two saves of the same attribute make two history entries, "azul" and then "verde".
            SemErros(Dados.SetAttributesValues(Conexao, 1, "T17H", "K1", {New AttributeValue(cor) With {.Valor = valor}}.ToList()))
        Next
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17H")
            Dim vistos As New List(Of String)
            Respondendo16(Sub() Menu(painel, Painel17.ExtensibilityMenuColumnInfo.enumOperation.History),
                          Sub(f)
                              Dim grelha = DirectCast(Membro16(f, "grdExtensibility"), MyDXGrid)
                              ' The history dialog's grid is bound to AttributeChange items; their
                              ' values are collected in grid order.
                              vistos.AddRange(DirectCast(grelha.DataSource, IEnumerable(Of AttributeChange)).Select(Function(h) h.Value))
                              f.Close()
                          End Sub)
            Assert.Equal({"azul", "verde"}, vistos)
        End Using
    End Sub

    <Fact>
    Public Sub AdicionarAtributosEGrupo_AddTheChosenRows_AndLoadFixedTheFixedOnes()
        Limpa("T17G")
        ' Group 17101 holds only attribute 171203.
        Executa("delete from AMS_AtributosGrupo where IDGrupo=17101; delete from AMS_GruposAtributos where IDGrupo=17101; insert into AMS_GruposAtributos (IDGrupo, Descricao, TipoGrupo) values (17101, 'Medidas', 'T17G'); insert into AMS_AtributosGrupo (IDGrupo, Ln, CodAtributo, Sequencia) values (17101, 1, 171203, 1)")
        Atributo(171201, "T", "Fixo", "T17G")
        Atributo(171202, "T", "Opcional", "T17G", fixo:=False)
        ' One fixed attribute and two that are not fixed; only the fixed one is there when the
        ' panel opens.
        Atributo(171203, "N", "Peso", "T17G", fixo:=False)
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17G")
            ' The codes are sorted, so the checks do not depend on the order in which rows were
            ' added.
            Dim codigos = Function() Controlador(painel).Attributes.Select(Function(a) a.CodAtributo).OrderBy(Function(c) c).ToList()
            Assert.Equal({171201}, codigos())

            Respondendo16(Sub() Menu(painel, Painel17.ExtensibilityMenuColumnInfo.enumOperation.AddAttribute),
                          Sub(f)
                              ' The add-attribute dialog takes the code as text in txtGroup; OK
                              ' adds that attribute.
                              DirectCast(Membro16(f, "txtGroup"), DevExpress.XtraEditors.BaseEdit).EditValue = "171202"
                              f.DialogResult = DialogResult.OK
                          End Sub)
            Assert.Equal({171201, 171202}, codigos())

            Respondendo16(Sub() Menu(painel, Painel17.ExtensibilityMenuColumnInfo.enumOperation.AddGroup),
                          Sub(f)
                              ' The add-group dialog takes the group id, and OK adds the group's
                              ' members, here 171203.
                              DirectCast(Membro16(f, "txtGroup"), DevExpress.XtraEditors.BaseEdit).EditValue = 17101
                              f.DialogResult = DialogResult.OK
                          End Sub)
            Assert.Equal({171201, 171202, 171203}, codigos())
            Assert.Equal(3, DirectCast(painel.Grelha.MainView, GridView).RowCount)
        End Using
    End Sub

    <Fact>
    Public Sub Apagar_AsksFirst_AndOnYesTheRowLeavesThePanelAndTheRecord()
        Limpa("T17D")
        Dim a = Atributo(171301, "T", "Um", "T17D")
        Dim b = Atributo(171302, "T", "Dois", "T17D")
        ' Both values are saved first, so the later save must remove the deleted one from the
        ' record.
        SemErros(Dados.SetAttributesValues(Conexao, 1, "T17D", "K1", {New AttributeValue(a) With {.Valor = "1"}, New AttributeValue(b) With {.Valor = "2"}}.ToList()))
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17D")
            ' AllowDelete is set so the Delete key is acted on.
            painel.AllowDelete = True
            Dim vista = DirectCast(painel.Grelha.MainView, GridView)
            vista.ClearSelection()
            vista.FocusedRowHandle = 0
            ' Only row 0 ("Um") is selected, so only it is offered for deletion.
            vista.SelectRow(0)
            ' Calls the grid view's KeyUp handler directly with the Delete key.
            Dim tecla = Sub() Chama16(painel, "grdViewExtensibility_KeyUp", vista, New KeyEventArgs(Keys.Delete))

            ' Answering No shows exactly one confirmation and leaves both attributes in place.
            Dim perguntas = Respondendo16(tecla, Sub(f) f.DialogResult = DialogResult.No)
            Assert.NotEmpty(perguntas.Single())
            Assert.Equal(2, Controlador(painel).Attributes.Count)

            ' Answering Yes removes the selected row from the controller's list and from the grid.
            Respondendo16(tecla, Sub(f) f.DialogResult = DialogResult.Yes)
            Assert.Equal({"Dois"}, Controlador(painel).Attributes.Select(Function(x) x.Descricao))
            Assert.Equal(1, vista.RowCount)
            ' Saving the remaining list drops value "1" from the record, so only "2" is read back.
            SemErros(Dados.SetAttributesValues(Conexao, 1, "T17D", "K1", Controlador(painel).Attributes))
            Assert.Equal({"2"}, Dados.GetAttributesValues(Conexao, "T17D", "K1").Select(Function(x) x.Valor))
        End Using
    End Sub

    Private Shared Sub Grava(formulario As Form, nome As String)
        ' Finds the OkCancelOperation member by name and clicks its Save button, as a user would.
        DirectCast(Membro16(formulario, nome), OkCancelOperation).ButtonSave.PerformClick()
    End Sub

    <Fact>
    Public Sub CamposAdicionaisDoAgendamento_AMandatoryValueIsAskedForBeforeTheSave()
        Limpa(AdditionalFieldsForm.ExtensibilityModuleName)
        ' The "S" argument makes Lote mandatory.
        Dim lote = Atributo(171401, "T", "Lote", AdditionalFieldsForm.ExtensibilityModuleName, "S")
        Using formulario As New AdditionalFieldsForm
            formulario.Show()
            ' The appointment's Id A17 becomes the key the values are saved under.
            formulario.Initialize(Controlador17(AdditionalFieldsForm.ExtensibilityModuleName), New Lanletia.Shared.Libraries.Scheduler.Appointment With {.Id = "A17", .Subject = "Visita"})
            Dim painel = DirectCast(Membro16(formulario, "txtExtensibility"), Painel17)
            Dim vista = DirectCast(painel.Grelha.MainView, GridView)
            Assert.Equal({"Lote"}, Controlador(painel).Attributes.Select(Function(a) a.Descricao))

            ' Saving with the mandatory value empty gives exactly one message, and no row is
            ' written for A17.
            Dim mensagens = Respondendo16(Sub() Grava(formulario, "btnSaveCancel"), Sub(f) f.DialogResult = DialogResult.OK)
            Assert.Contains("O atributo Lote é obrigatório.", mensagens.Single())
            Assert.Equal(0, CInt(Executa("select count(1) from DL_Extensibility_Fields where [Key]='A17'")))

            vista.SetRowCellValue(0, "Valor", "L-9")
            ' Once the value is filled in, the save shows no message and stores it.
            Assert.Empty(Respondendo16(Sub() Grava(formulario, "btnSaveCancel"), Sub(f) f.DialogResult = DialogResult.OK))
            Assert.Equal({"L-9"}, Dados.GetAttributesValues(Conexao, AdditionalFieldsForm.ExtensibilityModuleName, "A17").Select(Function(a) a.Valor))
        End Using
    End Sub

    <Fact>
    Public Sub TabelaDeDados_RowsAddedEditedAndDeletedInItsDialog_BecomeTheXmlValue()
        Limpa("T17T")
        ' Group 17201 lists the three column attributes as columns 1 to 3.
        Executa("delete from AMS_AtributosGrupo where IDGrupo=17201; delete from AMS_GruposAtributos where IDGrupo=17201; insert into AMS_GruposAtributos (IDGrupo, Descricao, TipoGrupo) values (17201, 'Leituras', 'T17T'); insert into AMS_AtributosGrupo (IDGrupo, Ln, CodAtributo, Sequencia) values (17201, 1, 171502, 1), (17201, 2, 171503, 2), (17201, 3, 171504, 3)")
        Atributo(171501, "M", "Leituras", "T17T", grupo:=17201)
        ' The table accepts at most 2 rows.
        Executa("update AMS_Atributos set NumeroMaximoLinhasTabela=2 where CodAtributo=171501")
        ' The column attributes belong to another module, so the table attribute is the panel's
        ' only row.
        Atributo(171502, "D", "Dia", "T17X")
        Atributo(171503, "H", "Hora", "T17X")
        Atributo(171504, "T", "Nota", "T17X")
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17T")
            Dim botao = DirectCast(Editor(painel, 0), RepositoryItemButtonEdit)
            Dim mensagens As New List(Of String)
            mensagens.AddRange(Respondendo16(Sub() DirectCast(botao.CreateEditor(), DevExpress.XtraEditors.ButtonEdit).PerformClick(botao.Buttons(0)),
                Sub(f)
                    ' The table dialog names each column CA_ followed by the attribute code.
                    Dim linhas = DirectCast(DirectCast(Membro16(f, "grdTabelaDados"), MyDXGrid).MainView, GridView)
                    Dim dia = linhas.Columns("CA_171502").ColumnEdit
                    ' The date column shows an ISO text as the local short date, and the time
                    ' column shows "14:30" as the local short time.
                    Assert.Equal(New Date(2026, 3, 1).ToString("d"), dia.GetDisplayText("2026-03-01"))
                    Assert.Equal(New Date(2026, 1, 1, 14, 30, 0).ToString("t"), linhas.Columns("CA_171503").ColumnEdit.GetDisplayText("14:30"))
                    For Each nota In {"a", "b", "c"}
                        ' Each new row is focused when added, and its note is set through
                        ' FocusedRowHandle.
                        linhas.AddNewRow()
                        linhas.SetRowCellValue(linhas.FocusedRowHandle, "CA_171504", nota)
                    Next
                    ' Row 0 gets a date, and row 1's note changes from "b" to "B".
                    linhas.SetRowCellValue(0, "CA_171502", "2026-03-01")
                    linhas.SetRowCellValue(1, "CA_171504", "B")
                    ' Three rows exceed the maximum of 2: the save gives one message and the
                    ' dialog stays open.
                    mensagens.AddRange(Respondendo16(Sub() Grava(f, "txtOkCancelOperation"), Sub(m) m.DialogResult = DialogResult.OK))
                    Assert.True(f.Visible)
                    ' With row 2 ("c") gone, two rows remain, and the save closes the dialog
                    ' without a message.
                    linhas.DeleteRow(2)
                    Grava(f, "txtOkCancelOperation")
                End Sub))
            Assert.Equal("Excedeu o número máximo de linhas configurado no atributo", mensagens.Single())
            Dim xml = Controlador(painel).Attributes.Single().Valor
            Dim tabela As New DataSet
            tabela.ReadXml(New IO.StringReader(xml))
            ' The XML rows carry the note, a Sequencia numbered by row order, and the date, for
            ' example "a:1:2026-03-01". Row "B" has no date.
            Assert.Equal({"a:1:2026-03-01", "B:2:"}, tabela.Tables(0).AsEnumerable().Select(Function(r) $"{r("CA_171504")}:{r("Sequencia")}:{r("CA_171502")}"))
        End Using
    End Sub

    <Fact>
    Public Sub Galeria_TheGalleryWindowTheHostSetsGivesTheImages_AndTheyAreSavedUnderTheAttributeKey_AndKeptWhenReadBackAndSavedAgain()
        Limpa("T17M")
        ' The multimedia key joins the attribute code, the module and the record key.
        Executa("delete from AMS_Multimedia where [Key]='171601-T17M-K1'")
        ' Type P, mandatory.
        Atributo(171601, "P", "Fotos", "T17M", "S")
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17M")
            Dim botao = DirectCast(Editor(painel, 0), RepositoryItemButtonEdit)
            Dim abre = Sub() DirectCast(botao.CreateEditor(), DevExpress.XtraEditors.ButtonEdit).PerformClick(botao.Buttons(0))
            Dim fotos = Function() DirectCast(Controlador(painel).Attributes.Single().ValorObj, IEnumerable(Of Lanletia.Shared.Libraries.Interfaces.Multimedia.IMultimedia))
            ' With no gallery window the images stay as they were.
            abre()
            Assert.Empty(fotos())
            Try
                ' The gallery is a shared setting; the Finally resets it so later tests see none.
                Lanletia.Shared.Libraries.Controladores.ControladorMultimedia.Galeria = New Galeria17
                abre()
            Finally
                Lanletia.Shared.Libraries.Controladores.ControladorMultimedia.Galeria = Nothing
            End Try
            ' Galeria17 added one item under the key the panel passed in.
            Assert.Equal({"171601-T17M-K1"}, fotos().Select(Function(m) m.Key))
            SemErros(Dados.SetAttributesValues(Conexao, 1, "T17M", "K1", Controlador(painel).Attributes))
            ' Read back, the mandatory gallery carries its image and is filled; saved again, the image stays.
            Dim lidos = Dados.GetAttributesValues(Conexao, "T17M", "K1")
            ' The read-back mandatory gallery carries its image, so it reports no error.
            Assert.False(lidos.Single().HasError)
            SemErros(Dados.SetAttributesValues(Conexao, 1, "T17M", "K1", lidos))
            ' After a second save of the read-back list, the stored photo is still the bytes 7 and
            ' 8, under the attributes context.
            Assert.Equal({7, 8}, CType(Executa("select Photo from AMS_Multimedia where ModuloID=@p0 and [Key]='171601-T17M-K1'", CInt(ContextosMultimedia.Attributes)), Byte()).Select(Function(b) CInt(b)))
        End Using
    End Sub

    <Fact>
    Public Sub ImagemDeHiperligacao_AnImageIsTaken_AnotherContentOrAddressIsRefused()
        Dim png As Byte()
        Using imagem As New Bitmap(4, 3), memoria As New IO.MemoryStream
            imagem.Save(memoria, Imaging.ImageFormat.Png)
            png = memoria.ToArray()
        End Using
        ' The local HTTP server: a .png path gets the image, any other path a page.
        Dim servidor As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        servidor.Start()
        ' Port 0 lets the system pick a free port, which is then read back.
        Dim porta = DirectCast(servidor.LocalEndpoint, Net.IPEndPoint).Port
        Dim atende As New Threading.Thread(Sub()
                                               Try
                                                   Do
                                                       Using cliente = servidor.AcceptTcpClient(), canal = cliente.GetStream(), leitor As New IO.StreamReader(canal)
                                                           ' The path is the second word of the request line.
                                                           Dim caminho = leitor.ReadLine().Split(" "c)(1)
                                                           ' Reads header lines until the blank line that ends
                                                           ' them.
                                                           Do While leitor.ReadLine() <> ""
                                                           Loop
                                                           Dim imagemPedida = caminho.EndsWith(".png")
                                                           Dim corpo = If(imagemPedida, png, Text.Encoding.UTF8.GetBytes("<html></html>"))
                                                           ' Content-Length and "Connection: close" let the
                                                           ' client read the body and stop; the Using then
                                                           ' closes the connection.
                                                           Dim cabecalho = Text.Encoding.ASCII.GetBytes($"HTTP/1.1 200 OK{vbCrLf}Content-Type: {If(imagemPedida, "image/png", "text/html")}{vbCrLf}Content-Length: {corpo.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}")
                                                           canal.Write(cabecalho, 0, cabecalho.Length)
                                                           canal.Write(corpo, 0, corpo.Length)
                                                       End Using
                                                   Loop
                                               Catch ex As Exception
                                               End Try
                                           End Sub) With {.IsBackground = True}
        ' servidor.Stop in the Finally makes AcceptTcpClient throw, which the Catch absorbs,
        ' ending the loop. The thread is a background thread.
        atende.Start()
        Try
            Using formulario As New AdicionarImagemDeUrlForm
                formulario.Show()
                Dim endereco = DirectCast(Membro16(formulario, "editHiperligacao"), DevExpress.XtraEditors.TextEdit)
                Dim figura = DirectCast(Membro16(formulario, "PictureEdit1"), DevExpress.XtraEditors.PictureEdit)
                ' Writes the address, answers every window that opens with OK, and returns the
                ' messages shown.
                Dim escreve = Function(url As String) Respondendo16(Sub() endereco.EditValue = url, Sub(f) f.DialogResult = DialogResult.OK)

                ' An HTML page is refused with a message naming its content type, and no image is
                ' loaded.
                Assert.Contains("text/html", escreve($"http://127.0.0.1:{porta}/pagina").Single())
                Assert.Null(figura.Image)
                ' The server on port 1 cannot be reached, which gives one message.
                Assert.Single(escreve($"http://127.0.0.1:1/nada.png"))
                Grava(formulario, "OkCancelOperation1")
                ' Saving with no image leaves UrlImagem Nothing.
                Assert.Null(formulario.UrlImagem)

                ' A PNG is taken without messages and shown at its own 4x3 size; after Save the
                ' address is kept.
                Assert.Empty(escreve($"http://127.0.0.1:{porta}/foto.png"))
                Assert.Equal(New Size(4, 3), figura.Image.Size)
                Grava(formulario, "OkCancelOperation1")
                Assert.Equal($"http://127.0.0.1:{porta}/foto.png", formulario.UrlImagem)
            End Using
        Finally
            servidor.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AtributoSql_TheQueryRunsWithTheTypedParameters_OnTheConnectionPicked()
        ' X17 is added so that the "T17%" filter visibly leaves a row out.
        Executa("delete from AMS_AtribTiposModulos where Modulo like 'T17%' or Modulo='X17'; insert into AMS_AtribTiposModulos (Modulo, Ativo, [Description]) values ('T17A', 1, 'Alfa'), ('T17B', 1, 'Beta'), ('X17', 1, 'Outro')")
        ' Connection 1701 uses the test database. Connection 1702 swaps the port for 1 and sets a
        ' 2-second timeout; the test expects its query to fail.
        Executa("delete from WConnectionStrings where ConnectionId in (1701, 1702); delete from WConnection where Id in (1701, 1702); insert into WConnection (Id, Description) values (1701, 'Base'), (1702, 'Parada'); insert into WConnectionStrings (ConnectionId, Description, ConnectionString, [Current], Active) values (1701, 'Leitura', @p0, 1, 1), (1702, 'Leitura', @p1, 1, 1)",
                Conexao, Conexao.Replace("127.0.0.1," & Porta, "127.0.0.1,1") & ";Connect Timeout=2")
        Using janela As New Form, sql As New ExtensibilitySQL With {.Dock = DockStyle.Fill}
            janela.Controls.Add(sql)
            janela.Show()
            sql.Initialize(Conexao)
            ' A listed connection's description joins the connection and string descriptions with
            ' " - ".
            Assert.Contains(sql.ConnectionStrings, Function(c) c.Identifier = 1701 AndAlso c.Description = "Base - Leitura")
            sql.SQL = "select Modulo, [Description] from AMS_AtribTiposModulos where Modulo like @Prefixo order by Modulo"
            sql.ColunaValor = "Modulo"
            sql.ColunaDescricao = "Nome"
            ' "Modulo" is a column of the query, so the value combo shows no error and keeps it.
            Assert.Equal(("", "Modulo"), (DirectCast(Membro16(sql, "cmbValor"), DevExpress.XtraEditors.BaseEdit).ErrorText, sql.ColunaValor))
            ' "Nome" is not a column of the query, so the description combo's error names it.
            Assert.Contains("(Nome)", DirectCast(Membro16(sql, "cmbDescricao"), DevExpress.XtraEditors.BaseEdit).ErrorText)

            ' Picks the connection and calls the Test handler. The variables dialog gets "T17%"
            ' for the query's parameter and is saved; any other window is answered with OK.
            Dim testa = Function(ligacao As Integer) Respondendo16(Sub()
                                                                      sql.ConnStrID = ligacao
                                                                      Chama16(sql, "btnTestar_Click", Nothing, EventArgs.Empty)
                                                                  End Sub,
                                                                  Sub(f)
                                                                      If TypeOf f Is ListagemVariablesEditForm Then
                                                                          Dim variaveis = DirectCast(Membro16(f, "grdVariables"), MyDXGrid).MainView
                                                                          DirectCast(variaveis, GridView).SetRowCellValue(0, "Value", "T17%")
                                                                          Grava(f, "txtOkCancelOperation")
                                                                      Else
                                                                          f.DialogResult = DialogResult.OK
                                                                      End If
                                                                  End Sub)
            ' The working connection shows no message and fills the results with the two matching
            ' rows, ordered by Modulo.
            Assert.Empty(testa(1701))
            Assert.Equal({"T17A", "T17B"}, DirectCast(sql.Grelha17().DataSource, DataTable).AsEnumerable().Select(Function(r) CStr(r("Modulo"))))
            ' The failing connection shows a message and leaves the results grid unbound.
            Assert.NotEmpty(testa(1702))
            Assert.Null(sql.Grelha17().DataSource)
        End Using
    End Sub

    <Fact>
    Public Sub ColunaSql_AcceptsAOneValueQueryOnTheListedFields_AndRefusesOthers()
        Dim campos = New List(Of Lanletia.Shared.Libraries.Helpers.StringHelper) From {New Lanletia.Shared.Libraries.Helpers.StringHelper("Prefixo", "Prefixo")}
        Using formulario As New AdicionarColunaSQLForm(Conexao, campos)
            formulario.Show()
            Dim tenta = Function(texto As String)
                            DirectCast(Membro16(formulario, "editSqlQuery"), DevExpress.XtraEditors.BaseEdit).EditValue = texto
                            DirectCast(Membro16(formulario, "editNomeColuna"), DevExpress.XtraEditors.BaseEdit).EditValue = "Total"
                            ' The variables dialog is saved as it stands, and each message box is
                            ' answered with OK.
                            Return Respondendo16(Sub() Grava(formulario, "OkCancelOperation1"), Sub(f) If TypeOf f Is ListagemVariablesEditForm Then Grava(f, "txtOkCancelOperation") Else f.DialogResult = DialogResult.OK)
                        End Function
            ' @Outro is not among the listed fields, so the query is refused.
            Assert.Contains(tenta("select count(1) from AMS_AtribTiposModulos where Modulo like @Outro"), Function(m) m.Contains("não pertence à lista de campos"))
            ' Two columns are refused; the query must give one column with one row.
            Assert.Contains(tenta("select 1 as Um, 2 as Dois"), Function(m) m.Contains("1 coluna com 1 linha"))
            ' After the refusals no query has been accepted.
            Assert.Null(formulario.Query)
            Const consulta = "select count(1) from AMS_AtribTiposModulos where Modulo like @Prefixo"
            ' One value, and its only parameter is a listed field, so the query is accepted and
            ' both outputs are set.
            Assert.Empty(tenta(consulta))
            Assert.Equal((consulta, "Total"), (formulario.Query, formulario.NomeColuna))
        End Using
    End Sub

    <Fact>
    Public Sub NovaColuna_NameAndTypeAreRequired_AndTheTypeGivesTheFormat()
        Using formulario As New ConfiguraNovaColunaForm
            formulario.Show()
            Dim guarda = Function() Respondendo16(Sub() Grava(formulario, "txtOkCancelOperation"), Sub(f) f.DialogResult = DialogResult.OK)
            ' With neither a name nor a type, saving shows this one message.
            Assert.Equal({"O nome da coluna e o tipo de dados são obrigatórios!"}, guarda())
            DirectCast(Membro16(formulario, "txtNomeColuna"), DevExpress.XtraEditors.BaseEdit).EditValue = "Total"
            DirectCast(Membro16(formulario, "editTipoDado"), DevExpress.XtraEditors.BaseEdit).EditValue = CInt(DevExpress.Data.UnboundColumnType.Decimal)
            Assert.Empty(guarda())
            ' The Decimal type gives a format of 1 and turns AbreEditor on.
            Assert.Equal(("Total", CInt(DevExpress.Data.UnboundColumnType.Decimal), 1, True), (formulario.NomeColuna, formulario.TipoDados, formulario.Formato, formulario.AbreEditor))
        End Using
    End Sub

    <Fact>
    Public Sub Mascara_ThePickedMaskIsTriedInTheTestBox_AndWrittenBackOnOk()
        Dim item As New RepositoryItemTextEdit
        item.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        item.Mask.EditMask = "n2"
        Using formulario As New MaskHelperForm With {.RepositoryItem = item}
            formulario.Show()
            Dim tipo = DirectCast(Membro16(formulario, "maskTypeCombobox"), DevExpress.XtraEditors.ComboBoxEdit)
            Dim mascara = DirectCast(Membro16(formulario, "editEditMask"), DevExpress.XtraEditors.TextEdit)
            Dim teste = DirectCast(Membro16(formulario, "editTest"), DevExpress.XtraEditors.TextEdit)
            ' The form starts from the item's mask: type Numeric, mask "n2".
            Assert.Equal(("n2", DevExpress.XtraEditors.Mask.MaskType.Numeric), (mascara.Text, formulario.GetSelectedMaskType()))

            ' The combo lists mask types by name. The form's private GetEnumNameByValue, called by
            ' reflection, gives RegEx's name so its index can be found.
            tipo.SelectedIndex = tipo.Properties.Items.IndexOf(formulario.GetType().GetMethod("GetEnumNameByValue", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {DevExpress.XtraEditors.Mask.MaskType.RegEx}))
            ' Choosing the first predefined mask fills the mask box with its expression.
            DirectCast(Membro16(formulario, "listMasks"), DevExpress.XtraEditors.ListBoxControl).SelectedIndex = 0
            Assert.Equal("(0?\d|1\d|2[0-3])\:[0-5]\d", mascara.Text)
            Assert.Equal(DevExpress.XtraEditors.Mask.MaskType.RegEx, teste.Properties.Mask.MaskType)
            ' The test box takes the chosen mask type and stays editable, so the mask can be
            ' tried.
            Assert.False(teste.Properties.ReadOnly)

            formulario.DialogResult = DialogResult.OK
            formulario.Close()
        End Using
        ' OK and Close write the chosen type and mask back into the RepositoryItem.
        Assert.Equal((DevExpress.XtraEditors.Mask.MaskType.RegEx, "(0?\d|1\d|2[0-3])\:[0-5]\d"), (item.Mask.MaskType, item.Mask.EditMask))
    End Sub

    <Fact>
    Public Sub SemOsProgramasDeDocumentosEInqueritos_ThePanelStillWorks_AndTheirButtonsDoNothing()
        Limpa("T17E")
        Atributo(171701, "F", "Contrato", "T17E")
        Atributo(171702, "I", "Satisfacao", "T17E")
        ' Survey id 5 makes the survey attribute point at a survey.
        Executa("update AMS_Atributos set SurveyID=5 where CodAtributo=171702")
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17E")
            ' Without those programs the panel's document, survey and formula helpers stay
            ' Nothing.
            Assert.Null(Membro16(painel, "DocumentHelper"))
            Assert.Null(Membro16(painel, "InqueritoHelper"))
            Assert.Null(Membro16(painel, "FormulaHelper"))
            For Each tipo In {Attribute.enumType.File, Attribute.enumType.Survey}
                Dim h = Linha(painel, tipo)
                DirectCast(painel.Grelha.MainView, GridView).SetRowCellValue(h, "Valor", "12")
                Dim botoes = DirectCast(Editor(painel, h), RepositoryItemButtonEdit)
                ' Button tags 1, 2 and 3 are present among the editor's buttons; tags of 4 and
                ' above are ignored here.
                Assert.Equal({1, 2, 3}, botoes.Buttons.Cast(Of DevExpress.XtraEditors.Controls.EditorButton).Select(Function(b) CInt(b.Tag)).Where(Function(t) t < 4).OrderBy(Function(t) t))
                Dim edicao = DirectCast(botoes.CreateEditor(), DevExpress.XtraEditors.ButtonEdit)
                For Each b In botoes.Buttons.Cast(Of DevExpress.XtraEditors.Controls.EditorButton)
                    ' With no helper, each button click shows no window and no message.
                    Assert.Empty(Respondendo16(Sub() edicao.PerformClick(b), Sub(f) f.DialogResult = DialogResult.OK))
                Next
                ' The value set above is untouched. The row handle doubles as the index into the
                ' controller's list.
                Assert.Equal("12", Controlador(painel).Attributes(h).Valor)
            Next
            ' Recalculating formulas runs without a formula helper and does not throw.
            Menu(painel, Painel17.ExtensibilityMenuColumnInfo.enumOperation.RecalcularFormulas)
        End Using
    End Sub

    ''' <summary>The gallery window a host hands in: it adds one image to those it is given.</summary>
    Private Class Galeria17
        Implements Lanletia.Shared.Libraries.Interfaces.Multimedia.IGaleria
        Property Multimedias As IEnumerable(Of Lanletia.Shared.Libraries.Interfaces.Multimedia.IMultimedia) Implements Lanletia.Shared.Libraries.Interfaces.Multimedia.IGaleria.Multimedias
        Function AbreGaleria(conexao As String, utilizadorId As Integer, moduloId As Integer, soLeitura As Boolean, chave As String, multimedias As IEnumerable(Of Lanletia.Shared.Libraries.Interfaces.Multimedia.IMultimedia), usaAtributos As Boolean, codGrupoAtributosGaleria As Integer?) As IEnumerable(Of Lanletia.Shared.Libraries.Interfaces.Multimedia.IMultimedia) Implements Lanletia.Shared.Libraries.Interfaces.Multimedia.IGaleria.AbreGaleria
            ' Returns the images it was given plus one named "frente" with the bytes 7 and 8,
            ' under the key and module passed in.
            Return multimedias.Concat({New Lanletia.Shared.Libraries.Controladores.Multimedia With {.Nome = "frente", .Key = chave, .ModuloID = moduloId, .Photo = {7, 8}}}).ToList()
        End Function
        Function AbreOuAtulizaGaleriaNaoModal(conexao As String, utilizadorId As Integer, moduloId As Integer, chave As String, multimedias As IEnumerable(Of Lanletia.Shared.Libraries.Interfaces.Multimedia.IMultimedia), usaAtributos As Boolean, codGrupoAtributosGaleria As Integer?) As Lanletia.Shared.Libraries.Interfaces.Multimedia.IGaleria Implements Lanletia.Shared.Libraries.Interfaces.Multimedia.IGaleria.AbreOuAtulizaGaleriaNaoModal
            Return Me
        End Function
        Function GaleriaAberta() As Boolean Implements Lanletia.Shared.Libraries.Interfaces.Multimedia.IGaleria.GaleriaAberta
            Return False
        End Function
    End Class

End Class

''' <summary>The attribute tests' grid and controller of an extensibility module.</summary>
Module Janelas17

    <Runtime.CompilerServices.Extension>
    Public Function Grelha17(sql As ExtensibilitySQL) As MyDXGrid
        ' Reads the non-public results grid of an ExtensibilitySQL by its name.
        Return DirectCast(Membro16(sql, "grdResultados"), MyDXGrid)
    End Function

    Public Function Controlador17(modulo As String) As ExtensibilityController
        ' A controller for the module on the test database, with user and employee 1.
        Return New ExtensibilityController With {.ConnectionString = Conexao, .ModuleName = modulo, .UserId = 1, .EmployeeId = 1}
    End Function

End Module
