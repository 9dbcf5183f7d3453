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
        Executa("delete from DL_Extensibility_Fields where AttributeId=@p0; delete from DL_Extensibility_FieldsHistory where AttributeId=@p0; delete from AMS_AtributosModulo where CodAtributo=@p0; delete from AMS_Atributos where CodAtributo=@p0", id)
        Executa("insert into AMS_Atributos (CodAtributo, Descricao, TipoAtributo, Obrigatorio, [SQL], SQLValueMember, SQLDisplayMember, GrupoAtributosId) values (@p0, @p1, @p2, @p3, @p4, 'Modulo', 'Description', @p6); insert into AMS_AtributosModulo (CodAtributo, CodModulo, Fixo, Ordem, Ln) values (@p0, @p5, @p8, @p7, 1)",
                id, descricao, tipo, obrigatorio, sql, modulo, grupo, ordem, fixo)
        Return Dados.GetAttribute(Conexao, id)
    End Function

    ''' <summary>The editor the control gives the value cell of the row.</summary>
    Private Shared Function Editor(painel As Painel17, linha As Integer) As RepositoryItem
        Dim vista = DirectCast(painel.Grelha.MainView, GridView)
        Dim e As New CustomRowCellEditEventArgs(linha, vista.Columns("Valor"), Nothing)
        Chama17(painel, "grdViewExtensibility_CustomRowCellEdit", vista, e)
        Return e.RepositoryItem
    End Function

    Private Shared Sub Limpa(modulo As String)
        Executa("delete from AMS_AtributosModulo where CodModulo=@p0; delete from DL_Extensibility_Fields where Module=@p0; delete from DL_Extensibility_FieldsHistory where Module=@p0", modulo)
    End Sub

    ''' <summary>Runs the menu operation of the panel on the row (as its context menu does).</summary>
    Private Shared Sub Menu(painel As Painel17, operacao As Painel17.ExtensibilityMenuColumnInfo.enumOperation, Optional linha As Integer = 0)
        Dim atributo As Attribute = DirectCast(painel.Grelha.MainView, GridView).GetRow(linha)
        painel.OnExtensibilityMenuItemClick(painel.CreateExtensibilityMenuItem("", atributo, Nothing, operacao, False), EventArgs.Empty)
    End Sub

    ''' <summary>The panel for the module's record K1, in a shown form, with the fixed attributes added.</summary>
    Private Shared Function AbrePainel(janela As Form, modulo As String, Optional chave As String = "K1") As Painel17
        Dim painel As New Painel17 With {.Dock = DockStyle.Fill}
        janela.Controls.Add(painel)
        janela.Show()
        Dim controlador = Controlador17(modulo)
        painel.Initialize(controlador)
        controlador.Attributes = Dados.GetAttributesValues(Conexao, modulo, chave)
        controlador.LoadFixed()
        controlador.Attributes.ForEach(Sub(a) a.Key = chave)
        Return painel
    End Function

    Private Shared Function Linha(painel As Painel17, tipo As Attribute.enumType) As Integer
        Dim vista = DirectCast(painel.Grelha.MainView, GridView)
        Return Enumerable.Range(0, vista.RowCount).First(Function(h) CType(vista.GetRow(h), AttributeValue).Type = tipo)
    End Function

    Private Shared Function Controlador(painel As Painel17) As ExtensibilityController
        Return DirectCast(Membro17(painel, "Controller"), ExtensibilityController)
    End Function

    Private Shared Sub SemErros(resultado As BError)
        Assert.False(resultado.HasErrors(), resultado.GetErrorsAsString())
    End Sub

    <Fact>
    Public Sub Painel_EachTypeGetsItsEditor_AndTheValuesAreSavedAndReadBack()
        Executa("delete from AMS_AtribTiposModulos where Modulo like 'T17%'; insert into AMS_AtribTiposModulos (Modulo, Ativo, [Description]) values ('T17A', 1, 'Alfa'), ('T17B', 1, 'Beta')")
        Executa("delete from AMS_AtributosModulo where CodModulo='T17P'; delete from DL_Extensibility_Fields where Module='T17P'")
        Dim tipos = {("T", "Texto"), ("N", "Numero"), ("D", "Data"), ("H", "Hora"), ("B", "Sim/Nao"), ("S", "Lista"), ("W", "HTML"), ("X", "Titulo")}
        For i = 0 To tipos.Length - 1
            Atributo(171001 + i, tipos(i).Item1, tipos(i).Item2, "T17P", sql:=If(tipos(i).Item1 = "S", "select Modulo, [Description] from AMS_AtribTiposModulos where Modulo like 'T17%'", Nothing), ordem:=i)
        Next
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17P")
            Dim vista = DirectCast(painel.Grelha.MainView, GridView)
            Assert.Equal(tipos.Length, vista.RowCount)
            Assert.IsType(Of RepositoryItemCheckEdit)(Editor(painel, Linha(painel, Attribute.enumType.Boolean)))
            Assert.IsType(Of RepositoryItemDateEdit)(Editor(painel, Linha(painel, Attribute.enumType.Date)))
            Assert.IsType(Of RepositoryItemTimeEdit)(Editor(painel, Linha(painel, Attribute.enumType.Time)))
            Assert.Equal("F20", DirectCast(Editor(painel, Linha(painel, Attribute.enumType.Number)), RepositoryItemButtonEdit).Mask.EditMask)
            Assert.Equal({"W"}, DirectCast(Editor(painel, Linha(painel, Attribute.enumType.Text)), RepositoryItemButtonEdit).Buttons.Cast(Of DevExpress.XtraEditors.Controls.EditorButton).Select(Function(b) b.Caption))
            Dim lista = DirectCast(Editor(painel, Linha(painel, Attribute.enumType.List)), RepositoryItemSearchLookUpEdit)
            Assert.Equal({"Alfa", "Beta"}, DirectCast(lista.DataSource, DataTable).AsEnumerable().Select(Function(r) CStr(r("Description"))))
            Assert.Null(Editor(painel, Linha(painel, Attribute.enumType.Separator)))

            Dim valores As New Dictionary(Of Attribute.enumType, String) From {
                {Attribute.enumType.Text, "azul"}, {Attribute.enumType.Number, "12.5"}, {Attribute.enumType.Date, "2026-03-01"},
                {Attribute.enumType.Time, "14:30"}, {Attribute.enumType.Boolean, "True"}, {Attribute.enumType.List, "T17B"}}
            For Each v In valores
                vista.SetRowCellValue(Linha(painel, v.Key), "Valor", v.Value)
            Next
            ' The HTML value is edited in the popup editor that its button opens.
            Dim html = DirectCast(Editor(painel, Linha(painel, Attribute.enumType.HTML)), RepositoryItemButtonEdit)
            vista.FocusedRowHandle = Linha(painel, Attribute.enumType.HTML)
            Respondendo17(Sub() DirectCast(html.CreateEditor(), DevExpress.XtraEditors.ButtonEdit).PerformClick(html.Buttons(0)),
                          Sub(f)
                              f.Controls.OfType(Of MyRichTextEditor).Single().HtmlText = "<p>ola</p>"
                              f.Close()
                          End Sub)
            Assert.Contains("ola", Controlador(painel).Attributes.Single(Function(a) a.Type = Attribute.enumType.HTML).Valor)

            SemErros(Dados.SetAttributesValues(Conexao, 1, "T17P", "K1", Controlador(painel).Attributes))
            Dim lidos = Dados.GetAttributesValues(Conexao, "T17P", "K1")
            For Each v In valores
                Dim lido = lidos.Single(Function(a) a.Type = v.Key).Valor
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
            SemErros(Dados.SetAttributesValues(Conexao, 1, "T17H", "K1", {New AttributeValue(cor) With {.Valor = valor}}.ToList()))
        Next
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17H")
            Dim vistos As New List(Of String)
            Respondendo17(Sub() Menu(painel, Painel17.ExtensibilityMenuColumnInfo.enumOperation.History),
                          Sub(f)
                              Dim grelha = DirectCast(Membro17(f, "grdExtensibility"), MyDXGrid)
                              vistos.AddRange(DirectCast(grelha.DataSource, IEnumerable(Of AttributeChange)).Select(Function(h) h.Value))
                              f.Close()
                          End Sub)
            Assert.Equal({"azul", "verde"}, vistos)
        End Using
    End Sub

    <Fact>
    Public Sub AdicionarAtributosEGrupo_AddTheChosenRows_AndLoadFixedTheFixedOnes()
        Limpa("T17G")
        Executa("delete from AMS_AtributosGrupo where IDGrupo=17101; delete from AMS_GruposAtributos where IDGrupo=17101; insert into AMS_GruposAtributos (IDGrupo, Descricao, TipoGrupo) values (17101, 'Medidas', 'T17G'); insert into AMS_AtributosGrupo (IDGrupo, Ln, CodAtributo, Sequencia) values (17101, 1, 171203, 1)")
        Atributo(171201, "T", "Fixo", "T17G")
        Atributo(171202, "T", "Opcional", "T17G", fixo:=False)
        Atributo(171203, "N", "Peso", "T17G", fixo:=False)
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17G")
            Dim codigos = Function() Controlador(painel).Attributes.Select(Function(a) a.CodAtributo).OrderBy(Function(c) c).ToList()
            Assert.Equal({171201}, codigos())

            Respondendo17(Sub() Menu(painel, Painel17.ExtensibilityMenuColumnInfo.enumOperation.AddAttribute),
                          Sub(f)
                              DirectCast(Membro17(f, "txtGroup"), DevExpress.XtraEditors.BaseEdit).EditValue = "171202"
                              f.DialogResult = DialogResult.OK
                          End Sub)
            Assert.Equal({171201, 171202}, codigos())

            Respondendo17(Sub() Menu(painel, Painel17.ExtensibilityMenuColumnInfo.enumOperation.AddGroup),
                          Sub(f)
                              DirectCast(Membro17(f, "txtGroup"), DevExpress.XtraEditors.BaseEdit).EditValue = 17101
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
        SemErros(Dados.SetAttributesValues(Conexao, 1, "T17D", "K1", {New AttributeValue(a) With {.Valor = "1"}, New AttributeValue(b) With {.Valor = "2"}}.ToList()))
        Using janela As New Form
            Dim painel = AbrePainel(janela, "T17D")
            painel.AllowDelete = True
            Dim vista = DirectCast(painel.Grelha.MainView, GridView)
            vista.ClearSelection()
            vista.FocusedRowHandle = 0
            vista.SelectRow(0)
            Dim tecla = Sub() Chama17(painel, "grdViewExtensibility_KeyUp", vista, New KeyEventArgs(Keys.Delete))

            Dim perguntas = Respondendo17(tecla, Sub(f) f.DialogResult = DialogResult.No)
            Assert.NotEmpty(perguntas.Single())
            Assert.Equal(2, Controlador(painel).Attributes.Count)

            Respondendo17(tecla, Sub(f) f.DialogResult = DialogResult.Yes)
            Assert.Equal({"Dois"}, Controlador(painel).Attributes.Select(Function(x) x.Descricao))
            Assert.Equal(1, vista.RowCount)
            SemErros(Dados.SetAttributesValues(Conexao, 1, "T17D", "K1", Controlador(painel).Attributes))
            Assert.Equal({"2"}, Dados.GetAttributesValues(Conexao, "T17D", "K1").Select(Function(x) x.Valor))
        End Using
    End Sub

End Class

''' <summary>Reaches the private handlers and designer controls of part 004's forms, and answers their modal windows.</summary>
Module Janelas17

    Public Function Chama17(dono As Object, nome As String, ParamArray args() As Object) As Object
        Dim tipo = dono.GetType()
        Do While tipo IsNot Nothing
            Dim m = tipo.GetMethod(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If m IsNot Nothing Then Return m.Invoke(dono, args)
            tipo = tipo.BaseType
        Loop
        Throw New MissingMethodException(dono.GetType().Name, nome)
    End Function

    Public Function Membro17(dono As Object, nome As String) As Object
        Dim tipo = dono.GetType()
        Do While tipo IsNot Nothing
            Dim f = tipo.GetField(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(dono)
            Dim p = tipo.GetProperty(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(dono)
            tipo = tipo.BaseType
        Loop
        Throw New MissingMemberException(dono.GetType().Name, nome)
    End Function

    Public Function Controlador17(modulo As String) As ExtensibilityController
        Return New ExtensibilityController With {.ConnectionString = Conexao, .ModuleName = modulo, .UserId = 1, .EmployeeId = 1}
    End Function

    ''' <summary>
    ''' While the action runs, each modal window that opens (a message box or a dialog) is handed to the answer, which closes
    ''' it; the texts of the message boxes are collected.
    ''' </summary>
    Public Function Respondendo17(acao As Action, resposta As Action(Of Form)) As List(Of String)
        Dim textos As New List(Of String)
        Dim abertas = Application.OpenForms.Cast(Of Form).ToList()
        Using relogio As New Timer With {.Interval = 50}
            AddHandler relogio.Tick, Sub()
                                         For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not abertas.Contains(x)).ToList()
                                             If TypeOf f Is DevExpress.XtraEditors.XtraMessageBoxForm Then textos.Add(String.Join(" ", f.Controls.OfType(Of Label).Select(Function(l) l.Text)))
                                             abertas.Add(f)
                                             resposta(f)
                                         Next
                                     End Sub
            relogio.Start()
            acao()
        End Using
        Return textos
    End Function

End Module
