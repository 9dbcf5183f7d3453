' Builds the in-cell editors for a grid of extensibility attributes. DrawCell reads each
' attribute's type, assigns a DevExpress repository item to the edit event, and wires that
' editor's events to a per-call CellEditorState holding the attribute, view, helpers, connection
' and user. Files kept in storage are reached through a StorageService type loaded by reflection
' from an assembly in the application directory, then copied to the temp folder before use. The
' other shared helpers restore a grid layout while keeping the current captions, show the
' data-table dialog, and host a rich-text editor in a modal pop-up.
Imports RalraVan.CommonComponents.Extensions
Imports RalraVan.CommonComponents.Extensions.Extensions
Imports RalraVan.CommonComponents.Interfaces
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Interfaces
Imports Lanletia.QuavaTia.Imagens
Imports DevExpress.Utils.Design
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection

Namespace Extensibility
    Partial Public Class Extensibility
        Inherits UserControl

        ''' <summary>
        ''' Builds the template path from the configured OfficeDocsPath plus "TemplatesAtributos".
        ''' If storage reports that file exists and returns non-empty bytes, the bytes are written
        ''' to the temp folder under the template's file name and the storage path is returned. A
        ''' missing file, empty content or any exception (which is logged) yields String.Empty.
        ''' Example: templateFicheiro "x\modelo.docx" is written to the temp folder as modelo.docx.
        ''' </summary>
        Private Shared Function GuardaTemplateFicheiroTemp(connectionString As String, templateFicheiro As String) As String
            Try
                Const StorageServiceTypeName = "Lanletia.QuavaTia.Documents.Libraries.Services.StorageService"
                ' The assembly is resolved at run time relative to the executable's folder. If the
                ' type is not found, GetType returns Nothing and the next call throws, which the
                ' Catch logs.
                Dim tipoStorageService = Assembly.LoadFrom(Path.Combine(My.Application.Info.DirectoryPath, "Lanletia.QuavaTia.Documents.Libraries.dll")).GetType(StorageServiceTypeName)

                Dim caminhoFicheiro = Path.Combine(CStr(Configurations.GetValorChave(connectionString, "AMS_Configuracoes", "OfficeDocsPath")), "TemplatesAtributos\", templateFicheiro)
                ' The singleton comes from invoking the parameterless get_Instance property
                ' getter. Exists and Load are then late-bound calls on the returned Object, which
                ' requires Option Strict Off, and the Exists result goes through BUtils.ACBool
                ' before the test.
                If BUtils.ACBool(tipoStorageService.GetMethods().First(Function(m) m.Name = "get_Instance" AndAlso m.GetParameters().Count = 0).Invoke(Nothing, Nothing).Exists(caminhoFicheiro)) Then
                    ' TryCast gives Nothing when Load returns anything other than a Byte array, so
                    ' that case falls through to String.Empty.
                    Dim bytesFicheiro = TryCast(tipoStorageService.GetMethods().First(Function(m) m.Name = "get_Instance" AndAlso m.GetParameters().Count = 0).Invoke(Nothing, Nothing).Load(caminhoFicheiro), Byte())
                    If bytesFicheiro IsNot Nothing AndAlso bytesFicheiro.Length > 0 Then
                        ' Only the file name part is kept, so a template in a subfolder lands
                        ' directly in the temp folder. File.WriteAllBytes overwrites an earlier
                        ' copy with the same name.
                        File.WriteAllBytes(Path.Combine(Path.GetTempPath(), Path.GetFileName(templateFicheiro)), bytesFicheiro)
                        Return caminhoFicheiro
                    End If
                End If
            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' A path that exists on the local file system is handed straight to Process.Start.
        ''' Otherwise the file is loaded from storage, written to the temp folder and opened through
        ''' OfficeTools, and the temp copy is deleted when that process exits. Errors are logged,
        ''' not rethrown.
        ''' </summary>
        Private Shared Sub AbreDocumentoStorageService(sender As Object, caminhoFicheiro As String)
            Try

                If File.Exists(caminhoFicheiro) Then
                    Process.Start(caminhoFicheiro)
                Else
                    Const StorageServiceTypeName = "Lanletia.QuavaTia.Documents.Libraries.Services.StorageService"

                    Dim tipoStorageService = Assembly.LoadFrom(Path.Combine(My.Application.Info.DirectoryPath, "Lanletia.QuavaTia.Documents.Libraries.dll")).GetType(StorageServiceTypeName)

                    If BUtils.ACBool(tipoStorageService.GetMethods().First(Function(m) m.Name = "get_Instance" AndAlso m.GetParameters().Count = 0).Invoke(Nothing, Nothing).Exists(caminhoFicheiro)) Then
                        Dim bytesFicheiro = TryCast(tipoStorageService.GetMethods().First(Function(m) m.Name = "get_Instance" AndAlso m.GetParameters().Count = 0).Invoke(Nothing, Nothing).Load(caminhoFicheiro), Byte())
                        If bytesFicheiro IsNot Nothing AndAlso bytesFicheiro.Length > 0 Then
                            Dim caminho As String
                            caminho = Path.Combine(Path.GetTempPath(), Path.GetFileName(caminhoFicheiro))
                            File.WriteAllBytes(caminho, bytesFicheiro)
                            ' DirectCast throws InvalidCastException when the returned object is
                            ' not a Process; the Catch below logs it.
                            Dim processo = DirectCast(Lanletia.QuavaTia.OfficeTools.OfficeTools.AbreProcessoDocumentoOffice(caminho), Process)
                            processo.EnableRaisingEvents = True
                            ' Exited is raised on the sender's thread through ISynchronizeInvoke.
                            ' The sender must implement that interface (a WinForms Control does),
                            ' or CType throws before the handler is attached.
                            processo.SynchronizingObject = CType(sender, ISynchronizeInvoke)
                            ' The lambda captures this call's caminho, so each opened document
                            ' deletes only its own temp copy.
                            AddHandler processo.Exited, Sub(s, arg) File.Delete(caminho)
                        End If
                    End If
                End If

            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Intended for the grid's CustomRowCellEdit event. e.RepositoryItem is left untouched for
        ''' a Nothing attribute, for CalculoAutomatico, and for any type without a Case below.
        ''' </summary>
        Public Shared Sub DrawCell(attribute As Lanletia.Shared.Libraries.Extensibility.Attribute, sender As GridView, e As CustomRowCellEditEventArgs, [readOnly] As Boolean, allowHtmlEdit As Boolean,
                                   documentHelper As IDocumentHelper, inqueritoHelper As IInqueritoHelper,
                                   connectionString As String, userId As Integer, nomeModulo As String, parametrosSql As List(Of Lanletia.Shared.Libraries.Extensibility.ItemFilter),
                                   formulasHelper As IFormulaHelper, atributosValores As List(Of Lanletia.Shared.Libraries.Extensibility.AttributeValue))
            If attribute Is Nothing Then Exit Sub
            ' A new state object is created on every call, so each editor's handlers see the
            ' arguments of the call that built that editor.
            Dim escopo As New CellEditorState With {.Atributo = attribute, .CellView = sender, .Documentos = documentHelper, .SoLeitura = [readOnly], .Conexao = connectionString, .UtilizadorId = userId,
                                       .NomeModulo = nomeModulo, .Inquerito = inqueritoHelper, .Formulas = formulasHelper, .Atributos = atributosValores}

            ' Runs before the type switch, so it happens even when the cell ends up unchanged.
            PreencheParametrosSql(sender, parametrosSql)

            Select Case attribute.Type
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.CalculoAutomatico
                    Exit Sub

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.[Boolean]
                    ' The value is stored as the text "True" or "False". A null value is drawn
                    ' unchecked, and AllowGrayed with ValueGrayed Nothing lets the user cycle back
                    ' to a null value.
                    e.RepositoryItem = New RepositoryItemCheckEdit() With {.ValueChecked = "True",
                                                                           .ValueUnchecked = "False",
                                                                           .NullStyle = StyleIndeterminate.Unchecked,
                                                                           .ValueGrayed = Nothing,
                                                                           .AllowGrayed = True}
                    e.RepositoryItem.ReadOnly = [readOnly]

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.[Date]
                    TrataAtributoTipoData(attribute, e, [readOnly])

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.List
                    ' This writes to the attribute object itself, so later code that uses the same
                    ' instance also sees this value.
                    attribute.PodeSugerir = Not [readOnly]

                    ' A Nothing item source falls to the configuration-error placeholder below.
                    If attribute.Items(parametrosSql) IsNot Nothing Then
                        ' A single-column list that accepts new values gets CriaSearchLookUpEdit,
                        ' and the event args it returns are used from then on. Every other list
                        ' gets a search lookup that shows each column of Items by ColumnName and
                        ' Caption.
                        If attribute.AllowNewValues AndAlso attribute.Items.Columns.Count = 1 Then
                            e = CriaSearchLookUpEdit(attribute, sender, e, [readOnly], parametrosSql)
                        Else
                            Dim edit As New RepositoryItemSearchLookUpEdit()
                            edit.SetBaseConfiguration(attribute.Items(parametrosSql), attribute.SQLValueMember, attribute.SQLDisplayMember,
                                                      (From col As DataColumn In attribute.Items.Columns Select New Column With {.FieldName = col.ColumnName, .Caption = col.Caption}).ToList(),
                                                      String.Empty, False, True, True)
                            edit.ReadOnly = [readOnly]
                            AddHandler edit.EditValueChanged, AddressOf escopo.docsSearchLookUpEdit_EditValueChanged
                            AddHandler edit.Popup, AddressOf escopo.docsSearchLookUpEdit_Popup
                            AddHandler edit.CloseUp, AddressOf escopo.docsSearchLookUpEdit_CloseUp
                            e.RepositoryItem = edit
                        End If
                    Else
                        'é preciso colocar um componente a informar que não existem items configurados
                        'Solução transitória enquanto não tratamos esta situação
                        Dim edtErrItemsNotConfigured As New RepositoryItemLookUpEdit
                        ' The placeholder has no data source. Its NullText shows the translated
                        ' error text and a delete icon, so the misconfiguration is visible in the
                        ' cell.
                        edtErrItemsNotConfigured.ReadOnly = False
                        edtErrItemsNotConfigured.NullText = DictionaryController.Instance.GetDictionaryValue("Erro de configuração")
                        edtErrItemsNotConfigured.ContextImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("delete")
                        e.RepositoryItem = edtErrItemsNotConfigured
                    End If
                    ' Applies to whichever editor was chosen, including the one
                    ' CriaSearchLookUpEdit set. It overrides the placeholder's ReadOnly = False.
                    e.RepositoryItem.ReadOnly = [readOnly]

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Number
                    TrataAtributoTipoNumero(attribute, e, [readOnly], sender, formulasHelper, atributosValores)

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Formula
                    ' A formula result is shown as a read-only hypertext label whatever readOnly
                    ' says, so it can never be typed.
                    Dim edit As New RepositoryItemHypertextLabel
                    edit.ReadOnly = True
                    edit.TextEditStyle = TextEditStyles.DisableTextEditor
                    edit.UseReadOnlyAppearance = True
                    e.RepositoryItem = edit

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.HTML
                    ' r is declared Object so the same late-bound property assignments work on
                    ' either the new button edit or the grid's existing item.
                    Dim r As Object
                    ' An editing button appears only when HTML editing is allowed and the grid is
                    ' writable. Otherwise the grid's current editor is kept.
                    If allowHtmlEdit AndAlso Not [readOnly] Then
                        Dim edit As New RepositoryItemButtonEdit
                        edit.Buttons.Clear()
                        edit.Buttons.Add(New EditorButton With {.Caption = "HTML", .Kind = ButtonPredefines.Glyph})
                        With edit.Buttons(0).Appearance
                            .ForeColor = Color.DarkGreen
                            .Font = New Font(.Font.Name, .Font.Size, FontStyle.Bold Or FontStyle.Italic)
                        End With
                        AddHandler edit.ButtonClick, AddressOf escopo.documentEdit_ButtonClick
                        ' Any non-empty value is shown as "...", so the markup itself is never
                        ' drawn in the cell.
                        AddHandler edit.CustomDisplayText, Sub(s2, e2)
                                                               If String.IsNullOrEmpty(e2.Value) Then
                                                                   e2.DisplayText = ""
                                                               Else
                                                                   e2.DisplayText = "..."
                                                               End If
                                                           End Sub
                        r = edit
                        r.TextEditStyle = TextEditStyles.HideTextEditor
                        r.UseReadOnlyAppearance = False
                    Else
                        r = e.RepositoryItem
                    End If
                    ' Set in both branches, so HTML text can't be typed into the cell. The editing
                    ' branch routes changes through the HTML button's handler.
                    r.ReadOnly = True
                    e.RepositoryItem = r

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Text
                    Dim r As Object
                    If allowHtmlEdit AndAlso Not [readOnly] Then
                        Dim edit As New RepositoryItemButtonEdit
                        edit.Buttons.Clear()
                        ' The W button carries Tag 1 and the formula button Tag 2. Both go to
                        ' wordFieldEdit_ButtonClick, where the Tag tells them apart.
                        edit.Buttons.Add(New EditorButton With {.Caption = "W", .Kind = ButtonPredefines.Glyph, .Tag = 1})
                        With edit.Buttons(0).Appearance
                            .ForeColor = Color.DarkBlue
                            .Font = New Font(.Font.Name, .Font.Size, FontStyle.Bold Or FontStyle.Italic)
                        End With
                        ' The formula button is added only when the attribute has both a
                        ' calculation formula id and a non-empty FormulaResCalc.
                        If attribute.IDFormulaCalculo IsNot Nothing AndAlso Not String.IsNullOrEmpty(attribute.FormulaResCalc) Then
                            Dim bt As New EditorButton With {.Kind = ButtonPredefines.Glyph}
                            bt.ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("insertequationcaption", CType(5, ImageType), CType(1, ImageSize))
                            bt.Visible = Not [readOnly]
                            bt.Tag = 2
                            bt.ToolTip = DictionaryController.Instance.GetDictionaryValue("Calcular fórmula")
                            edit.Buttons.Add(bt)
                        End If
                        ' An edit mask is applied only when FormatoResultado is set; otherwise the
                        ' text stays free-form.
                        If Not String.IsNullOrEmpty(attribute.FormatoResultado) Then
                            edit.Mask.EditMask = attribute.FormatoResultado
                            edit.Mask.MaskType = CType(7, MaskType)
                        End If

                        AddHandler edit.ButtonClick, AddressOf escopo.wordFieldEdit_ButtonClick
                        r = edit
                        If [readOnly] Then
                            r.TextEditStyle = TextEditStyles.HideTextEditor
                            r.UseReadOnlyAppearance = False
                        End If
                    Else
                        r = e.RepositoryItem
                    End If
                    ' Unlike HTML, a text cell is writable whenever readOnly is False, in both
                    ' branches.
                    r.ReadOnly = [readOnly]
                    e.RepositoryItem = r

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Time
                    TrataAtributoTipoTempo(attribute, e, [readOnly])

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.File
                    ' CriaBotoesAtributoTipoFicheiro builds the file buttons. Double-click, button
                    ' clicks and display text are all handled by this call's state object.
                    Dim repositoryItemButtonEdit As RepositoryItemButtonEdit = CriaBotoesAtributoTipoFicheiro(attribute, [readOnly])
                    e.RepositoryItem = repositoryItemButtonEdit
                    AddHandler repositoryItemButtonEdit.DoubleClick, AddressOf escopo.repositoryItemButtonEditAttachment_DoubleClick
                    AddHandler repositoryItemButtonEdit.ButtonClick, AddressOf escopo.repositoryItemButtonEditAttachment_ButtonClick
                    AddHandler repositoryItemButtonEdit.CustomDisplayText, AddressOf escopo.repositoryItemButtonEditAttachment_CustomDisplayText

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.ImageGallery
                    ' Only the gallery button (Tag 1) is shown and the text area is hidden. Clicks
                    ' go to the state object, which carries SoLeitura.
                    Dim repositoryItemButtonEdit As New RepositoryItemButtonEdit
                    repositoryItemButtonEdit.TextEditStyle = TextEditStyles.HideTextEditor

                    Dim button As New EditorButton With {.Kind = ButtonPredefines.Glyph}
                    button.ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("Image", CType(3, ImageType))
                    button.Tag = 1
                    button.ToolTip = DictionaryController.Instance.GetDictionaryValue("Abrir Galeria")

                    repositoryItemButtonEdit.Buttons.Clear()
                    repositoryItemButtonEdit.Buttons.Add(button)
                    e.RepositoryItem = repositoryItemButtonEdit

                    AddHandler repositoryItemButtonEdit.ButtonClick, AddressOf escopo.repositoryItemButtonEditImage_ButtonClick

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Survey
                    ' Same pattern as the file case: CriaBotoesAtributoTipoInquerito builds the
                    ' buttons and the survey handlers on escopo react to them.
                    Dim repositoryItemButtonEdit As RepositoryItemButtonEdit = CriaBotoesAtributoTipoInquerito(attribute, [readOnly])
                    e.RepositoryItem = repositoryItemButtonEdit
                    AddHandler repositoryItemButtonEdit.DoubleClick, AddressOf escopo.repositoryItemButtonEditInquiry_DoubleClick
                    AddHandler repositoryItemButtonEdit.ButtonClick, AddressOf escopo.repositoryItemButtonEditInquiry_ButtonClick
                    AddHandler repositoryItemButtonEdit.CustomDisplayText, AddressOf escopo.repositoryItemButtonEditInquiry_CustomDisplayText

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.DataTable

                    ' The open button handles its own Click event rather than the item's
                    ' ButtonClick, so btnOpen_Click receives the EditorButton as sender.
                    Dim repositoryItemButtonEditOpen As New RepositoryItemButtonEdit
                    repositoryItemButtonEditOpen.TextEditStyle = TextEditStyles.HideTextEditor

                    Dim btnOpen As New EditorButton With {.Kind = ButtonPredefines.Glyph}
                    btnOpen.ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("actions_table", CType(5, ImageType))
                    btnOpen.ToolTip = DictionaryController.Instance.GetDictionaryValue("Abrir Tabela de Dados")
                    AddHandler btnOpen.Click, AddressOf escopo.btnOpen_Click
                    AddHandler repositoryItemButtonEditOpen.CustomDisplayText, Sub(s2, e2)
                                                                                   ' A Nothing or empty value shows nothing; any stored
                                                                                   ' table shows the translated "Tabela de Dados" label
                                                                                   ' instead of its content.
                                                                                   If e2.Value Is Nothing OrElse String.IsNullOrEmpty(BUtils.ACStr(e2.Value)) Then
                                                                                       e2.DisplayText = String.Empty
                                                                                   Else
                                                                                       e2.DisplayText = DictionaryController.Instance.GetDictionaryValue("Tabela de Dados")
                                                                                   End If
                                                                               End Sub
                    repositoryItemButtonEditOpen.Buttons.Clear()
                    repositoryItemButtonEditOpen.Buttons.Add(btnOpen)

                    e.RepositoryItem = repositoryItemButtonEditOpen

            End Select
        End Sub

        ''' <summary>
        ''' Builds the formula helper by class and assembly name through Factory, so no compile-time
        ''' reference to AMS_Parametrizacoes is needed here.
        ''' </summary>
        Private Shared Function ObterFormulaHelper() As IFormulaHelper
            Return New Factory(Of IFormulaHelper)() With {.Class = "AMS_Parametrizacoes.FormulaHelper", .Assembly = "AMS_Parametrizacoes"}.CreateIntance()
        End Function

        ''' <summary>
        ''' Takes a FieldName-to-Caption snapshot, restores the saved layout, then puts back the
        ''' snapshot captions for fields still present. The layout decides the columns and their
        ''' arrangement, while captions stay as they were. Example: a column "Nome" captioned "Name"
        ''' before the restore shows "Name" again even if the layout stored "Nome".
        ''' </summary>
        Public Shared Sub AplicarLayoutColunaCombo(view As GridView, layout As LayoutManager.Layout)

            Dim columnasOrigMapping As New Dictionary(Of String, String)
            If view.Columns IsNot Nothing AndAlso view.Columns.Any() Then
                ' ToDictionary throws on a duplicate FieldName, so every column in the view must
                ' have a distinct one.
                columnasOrigMapping = view.Columns.ToDictionary(Function(c) c.FieldName.ToString(), Function(c) c.Caption)
            End If

            ' Restoring replaces the view's columns and captions with those saved in BinaryValue.
            view.RestoreLayoutFromStream(New MemoryStream(layout.BinaryValue))

            If columnasOrigMapping.Any() Then
                ' A column that only the layout added has no snapshot entry and keeps the layout's
                ' caption.
                view.Columns.AsEnumerable().ToList().ForEach(Sub(c)
                                                                 If columnasOrigMapping.ContainsKey(c.FieldName) Then
                                                                     c.Caption = columnasOrigMapping(c.FieldName)
                                                                 End If
                                                             End Sub)
            End If

        End Sub

        ''' <summary>
        ''' Shows the data-table dialog modally and returns XMLFinal only when it closes with OK.
        ''' Any other result returns tabelaXml unchanged, so cancelling keeps the stored value. The
        ''' Using disposes the form in both cases.
        ''' </summary>
        Public Shared Function AbrirTabelaDados(conexao As String, utilizadorId As Integer, [readOnly] As Boolean, nomeModulo As String, atributo As Lanletia.Shared.Libraries.Extensibility.Attribute, tabelaXml As String) As String
            Using form As New AtributoValorTabelaDadosForm(conexao, utilizadorId, [readOnly], nomeModulo, atributo, tabelaXml)

                If form.ShowDialog() = DialogResult.OK Then
                    Return form.XMLFinal
                End If
            End Using

            Return tabelaXml
        End Function

        ''' <summary>
        ''' Hosts the caller's editor in a fixed 880x660 modal pop-up. The editor is removed from
        ''' Controls before the Using disposes the form, because disposing a form also disposes its
        ''' child controls and the caller still owns the editor.
        ''' </summary>
        Private Shared Sub AbrePopUpComTexto(textEditor As MyRichTextEditor)
            Using form As New APopUpForm With {
                    .Text = My.Resources.Errors.TextEditor,
                    .Width = 880,
                    .Height = 660
                }

                form.Controls.Add(textEditor)
                form.ShowDialog()
                form.Controls.Remove(textEditor)
            End Using
        End Sub

    End Class
End Namespace
