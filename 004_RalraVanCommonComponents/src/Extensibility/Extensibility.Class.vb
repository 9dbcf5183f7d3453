' Builds the grid cell editors and cell display text for extensibility attribute values, choosing
' by each attribute's Type. DrawCellValorDefeito is the entry point for editors. It first
' completes the shared SQL parameter list from the hosting form, then assigns a DevExpress
' repository item to the event args. It also creates one DefaultValueEditorState per call, which
' captures the cell, flags, connection and user; that object's methods are attached as handlers,
' so later clicks, popups and edits act on the cell captured when the editor was built.
' DrawCellTextValorDefeito only rewrites display text for number and list attributes, and the two
' button builders give each button its own numeric Tag.
Imports Lanletia.Shared.Libraries.Extensibility
Imports RalraVan.CommonComponents.Extensions
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace Extensibility

    Partial Public Class Extensibility
        Inherits System.Windows.Forms.UserControl

#Region "Desenho celulas"

        ''' <summary>
        ''' Mutates the caller's list in place, so the same list later passed to attribute.Items
        ''' carries these values. A name already present is never overwritten, so values the caller
        ''' supplied win over those taken from the form. A Nothing list is left alone and nothing is
        ''' added.
        ''' </summary>
        Private Shared Sub PreencheParametrosSql(sender As GridView, ByVal parametrosSql As List(Of ItemFilter))
            If parametrosSql Is Nothing Then Exit Sub
            ' FindForm walks up to the containing form; if that form does not implement
            ' IFormGeral, ModuloId and ParEntrada are simply not added.
            Dim form As Lanletia.Shared.Libraries.Interfaces.IFormGeral = TryCast(sender.GridControl.FindForm, Lanletia.Shared.Libraries.Interfaces.IFormGeral)
            If form IsNot Nothing Then
                ' ModuloId goes in as Int and ParEntrada as VarChar. Example: a list holding only
                ' ModuloId keeps its value and gains only ParEntrada.
                If parametrosSql.Any(Function(p) p.Name = "ModuloId") = False Then
                    parametrosSql.Add(New ItemFilter With {.Name = "ModuloId", .Value = form.ModuloId, .Type = SqlDbType.Int})
                End If
                If parametrosSql.Any(Function(p) p.Name = "ParEntrada") = False Then
                    parametrosSql.Add(New ItemFilter With {.Name = "ParEntrada", .Value = form.ParEntrada, .Type = SqlDbType.VarChar})
                End If
            End If
            ' Checked independently of the IFormGeral test above, so a form implementing both
            ' contributes both the module parameters and its registry keys.
            Dim obj As Lanletia.GalveTor.Shared.Libraries.IKey = TryCast(sender.GridControl.FindForm, Lanletia.GalveTor.Shared.Libraries.IKey)
            If obj IsNot Nothing Then
                ' Every registry key becomes a VarChar parameter named after the key, whatever
                ' type its value has. Keys whose name matches an existing entry, including
                ' ModuloId or ParEntrada added just above, are skipped.
                obj.GetRegistryKeys.ForEach(Sub(chave As Lanletia.GalveTor.Shared.Libraries.Key)
                                                If parametrosSql.Any(Function(p) p.Name = chave.Name) = False Then
                                                    parametrosSql.Add(New ItemFilter With {.Name = chave.Name, .Type = SqlDbType.VarChar, .Value = chave.Value})
                                                End If
                                            End Sub)
            End If
        End Sub

        ''' <summary>
        ''' Opens the survey whose identifier is stored in the attribute value, relative to the
        ''' given control. It returns silently when no helper is supplied.
        ''' </summary>
        Private Shared Sub AbrirInquerito(ByVal attribute As Lanletia.Shared.Libraries.Extensibility.Attribute, ByVal inqueritoHelper As Lanletia.Shared.Libraries.Interfaces.IInqueritoHelper, ByVal form As System.Windows.Forms.Control)
            If inqueritoHelper Is Nothing Then Exit Sub
            ' DirectCast raises InvalidCastException if the attribute is not an AttributeValue, so
            ' callers must only pass value-carrying attributes.
            Dim att = DirectCast(attribute, AttributeValue)
            If att.Valor IsNot Nothing AndAlso Not String.IsNullOrEmpty(att.Valor) Then
                inqueritoHelper.AbrirInquerito(Lanletia.GalveTor.Shared.Libraries.BUtils.ACStr(att.Valor), form)
            Else
                ' An empty value means the record has not been saved yet, so the user is told to
                ' save first instead of opening anything.
                MessageController.Instance.ShowMessage(New Lanletia.GalveTor.Shared.Libraries.BError("Inquérito ainda não associado. Grave o registo antes."))
            End If
        End Sub

#Region "Draw Cell"

        ''' <summary>
        ''' Called from a CustomRowCellEdit handler: when it returns, e.RepositoryItem holds the
        ''' editor for this cell, or the grid's default when the type has no branch. A Nothing
        ''' attribute leaves the default untouched.
        ''' </summary>
        Public Shared Sub DrawCellValorDefeito(ByVal attribute As Lanletia.Shared.Libraries.Extensibility.Attribute, ByVal sender As GridView, ByVal e As CustomRowCellEditEventArgs, ByVal [readOnly] As Boolean, ByVal allowHtmlEdit As Boolean, ByVal documentHelper As RalraVan.CommonComponents.Interfaces.IDocumentHelper, ByVal connectionString As String, ByVal userId As Integer, ByVal nomeModulo As String, ByVal nomeColunaRtf As String, ByVal parametrosSql As List(Of ItemFilter))
            If attribute Is Nothing Then Exit Sub
            ' A fresh state object per cell request; every handler attached below is bound to this
            ' instance, so it knows which view, args and attribute it serves.
            Dim escopo As New DefaultValueEditorState With {.SoLeitura = [readOnly], .Atributo = attribute, .CellView = sender, .e = e, .NomeColunaRtf = nomeColunaRtf,
                                       .Documentos = documentHelper, .Conexao = connectionString, .UtilizadorId = userId, .NomeModulo = nomeModulo}

            ' Must run before the List branch, because attribute.Items(parametrosSql) runs its
            ' query with these parameters.
            PreencheParametrosSql(sender, parametrosSql)

            ' Visual Basic Select Case never falls through, so the empty cases (Valor, Defeito,
            ' Quantidade, Nconforme, TotalLote, ImageGallery, Survey) keep the grid's default
            ' editor rather than reaching the next branch.
            Select Case attribute.Type
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Valor
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Defeito
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Quantidade
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Nconforme
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.TotalLote
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.[Boolean]
                    ' Stores the strings "True"/"False" rather than Boolean values. With
                    ' AllowGrayed and ValueGrayed = Nothing, a null cell shows the indeterminate
                    ' state with the inactive style.
                    e.RepositoryItem = New RepositoryItemCheckEdit With {.ValueChecked = "True", .ValueUnchecked = "False", .NullStyle = StyleIndeterminate.Inactive, .ValueGrayed = Nothing, .AllowGrayed = True}
                    e.RepositoryItem.ReadOnly = [readOnly]
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.[Date]
                    TrataAtributoTipoData(attribute, e, [readOnly])
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Number
                    Dim repBut = New RepositoryItemButtonEdit
                    repBut.Buttons.Clear()
                    repBut.Mask.UseMaskAsDisplayFormat = True
                    ' A non-empty FormatoResultado becomes the numeric edit mask unless it
                    ' contains "nnn". Example: "n2" is used as the mask, while "nnn.nn" or an
                    ' empty format falls back to F20, a fixed-point mask with 20 decimals.
                    If Not String.IsNullOrEmpty(attribute.FormatoResultado) AndAlso Not attribute.FormatoResultado.Contains("nnn") Then
                        Dim mask As New DevExpress.XtraEditors.Mask.MaskProperties
                        mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
                        mask.EditMask = attribute.FormatoResultado
                        ' Assign copies the built mask settings onto the editor's own mask, and
                        ' the following line keeps the mask as the display format after the copy.
                        repBut.Mask.Assign(mask)
                        repBut.Mask.UseMaskAsDisplayFormat = True
                    Else
                        repBut.Mask.EditMask = "F" & "20"
                        repBut.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
                    End If
                    e.RepositoryItem = repBut
                    e.RepositoryItem.ReadOnly = [readOnly]
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.ImageGallery
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Separator
                    ' Separator rows get a read-only label with no text editor, so the cell shows
                    ' hypertext and can never be typed into.
                    Dim repBut = New RepositoryItemHypertextLabel
                    repBut.ReadOnly = True
                    repBut.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
                    repBut.UseReadOnlyAppearance = True
                    e.RepositoryItem = repBut
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.HTML
                    ' Declared As Object so both branches can share the property assignments
                    ' below; these are late-bound and rely on the file allowing late binding.
                    Dim repBut As Object
                    If allowHtmlEdit Then
                        Dim repButHtml As New RepositoryItemButtonEdit
                        repButHtml.Buttons.Clear()
                        ' The single green bold-italic HTML button is the only way to change the
                        ' value: the text editor is hidden, and ReadOnly is forced True in both
                        ' branches regardless of readOnly.
                        repButHtml.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton With {.Caption = "HTML", .Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph})
                        With repButHtml.Buttons(0).Appearance
                            .ForeColor = Color.DarkGreen
                            .Font = New Font(.Font.Name, .Font.Size, FontStyle.Bold Or FontStyle.Italic)
                        End With
                        AddHandler repButHtml.ButtonClick, AddressOf escopo.EditHtmlText
                        ' Hides raw markup: an empty value shows nothing and any other value shows
                        ' "...".
                        AddHandler repButHtml.CustomDisplayText, Sub(s2 As Object, e2 As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs)
                                                                     If String.IsNullOrEmpty(e2.Value) Then
                                                                         e2.DisplayText = ""
                                                                     Else
                                                                         e2.DisplayText = "..."
                                                                     End If
                                                                 End Sub
                        repBut = repButHtml
                        repBut.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                        repBut.UseReadOnlyAppearance = False
                    Else
                        ' Without HTML editing the grid's current editor is reused, only made
                        ' read-only.
                        repBut = e.RepositoryItem
                    End If
                    repBut.ReadOnly = True
                    e.RepositoryItem = repBut
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Text
                    Dim repBut As Object
                    If allowHtmlEdit Then
                        Dim repButWord As New RepositoryItemButtonEdit
                        repButWord.Buttons.Clear()
                        repButWord.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton With {.Caption = "W", .Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph})
                        With repButWord.Buttons(0).Appearance
                            .ForeColor = Color.DarkBlue
                            .Font = New Font(.Font.Name, .Font.Size, FontStyle.Bold Or FontStyle.Italic)
                        End With
                        ' The custom mask applies only in the HTML-editing branch; the reused
                        ' default editor gets no mask.
                        If Not String.IsNullOrEmpty(attribute.FormatoResultado) Then
                            repButWord.Mask.EditMask = attribute.FormatoResultado
                            repButWord.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Custom
                        End If
                        AddHandler repButWord.ButtonClick, AddressOf escopo.EditRtfText
                        repBut = repButWord
                        ' When read-only, the text box is hidden, but the W button stays and still
                        ' opens EditRtfText.
                        If [readOnly] Then
                            repBut.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                            repBut.UseReadOnlyAppearance = False
                        End If
                    Else
                        repBut = e.RepositoryItem
                    End If
                    ' Unlike HTML, text cells honour readOnly in both branches.
                    repBut.ReadOnly = [readOnly]
                    e.RepositoryItem = repBut
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Time
                    TrataAtributoTipoTempo(attribute, e, [readOnly])
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.File
                    ' The button set and its Tag numbers come from CriaBotoesAtributoTipoFicheiro;
                    ' the DocumentButtonClick handler receives all of those buttons.
                    Dim repBut As RepositoryItemButtonEdit = CriaBotoesAtributoTipoFicheiro(attribute, [readOnly])
                    e.RepositoryItem = repBut
                    AddHandler repBut.DoubleClick, AddressOf escopo.OpenDocumentValue
                    AddHandler repBut.ButtonClick, AddressOf escopo.DocumentButtonClick
                    AddHandler repBut.CustomDisplayText, AddressOf escopo.DocumentCustomDisplayText

                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.List
                    ' Items(parametrosSql) is evaluated here and again inside the branches, with
                    ' the parameters filled above. Nothing leaves the default editor in place,
                    ' though ReadOnly is still applied to it below.
                    If attribute.Items(parametrosSql) IsNot Nothing Then
                        ' Only a single-column source that accepts new values gets the plain
                        ' lookup from CriaSearchLookUpEdit, which lets the user type values. Every
                        ' other case gets a search lookup showing every column of the data.
                        If attribute.AllowNewValues AndAlso attribute.Items.Columns.Count = 1 Then
                            e = CriaSearchLookUpEdit(attribute, sender, e, [readOnly], parametrosSql)
                        Else
                            Dim repBut As New RepositoryItemSearchLookUpEdit
                            repBut.SetBaseConfiguration(attribute.Items(parametrosSql), attribute.SQLValueMember, attribute.SQLDisplayMember, attribute.Items.Columns.Cast(Of DataColumn).Select(Function(column) New RalraVan.CommonComponents.Extensions.Extensions.Column With {.FieldName = column.ColumnName}).ToList, String.Empty, False, True, True)
                            repBut.ReadOnly = [readOnly]
                            ' PostEditor fires on every selection change; the popup and close-up
                            ' handlers are bound to the same state object.
                            AddHandler repBut.EditValueChanged, AddressOf escopo.PostEditor
                            AddHandler repBut.Popup, AddressOf escopo.LookUpPopup
                            AddHandler repBut.CloseUp, AddressOf escopo.LookUpCloseUp
                            e.RepositoryItem = repBut
                        End If
                    End If
                    ' Applies to whichever editor the branch left in place, including the default
                    ' one when Items returned Nothing.
                    e.RepositoryItem.ReadOnly = [readOnly]
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Survey
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.DataTable
                    Dim repBut As New RepositoryItemButtonEdit
                    ' The cell shows no editable text, only a table button that opens the data
                    ' through escopo.OpenDataTable.
                    repBut.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                    Dim botDataTable As New DevExpress.XtraEditors.Controls.EditorButton With {.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph}
                    botDataTable.ImageOptions.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("actions_table", CType(5, DevExpress.Utils.Design.ImageType))
                    botDataTable.ToolTip = DictionaryController.Instance.GetDictionaryValue("Abrir Tabela de Dados")
                    AddHandler botDataTable.Click, AddressOf escopo.OpenDataTable
                    AddHandler repBut.CustomDisplayText, Sub(s2 As Object, e2 As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs)
                                                             ' Only a non-null empty value shows blank. Any other
                                                             ' value, Nothing included, shows the translated
                                                             ' "Tabela de Dados" caption.
                                                             If e2.Value IsNot Nothing AndAlso String.IsNullOrEmpty(e2.Value) Then
                                                                 e2.DisplayText = String.Empty
                                                             Else
                                                                 e2.DisplayText = DictionaryController.Instance.GetDictionaryValue("Tabela de Dados")
                                                             End If
                                                         End Sub
                    repBut.Buttons.Clear()
                    repBut.Buttons.Add(botDataTable)
                    e.RepositoryItem = repBut
            End Select

        End Sub

        ''' <summary>
        ''' Builds a plain lookup editor bound to the attribute's items, assigns it to e and returns
        ''' that same args object. The caller assigns it back to its e.
        ''' </summary>
        Private Shared Function CriaSearchLookUpEdit(ByVal attribute As Lanletia.Shared.Libraries.Extensibility.Attribute, ByVal sender As GridView, ByVal e As CustomRowCellEditEventArgs, ByVal [readOnly] As Boolean, ByVal parametrosSql As List(Of ItemFilter)) As CustomRowCellEditEventArgs
            Dim atributo = attribute
            Dim repBut As New RepositoryItemLookUpEdit
            repBut.DataSource = atributo.Items(parametrosSql)
            repBut.DisplayMember = atributo.SQLDisplayMember
            repBut.ValueMember = atributo.SQLValueMember
            ' Null input is allowed and shown as empty text, so a cell can be cleared.
            repBut.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
            repBut.NullText = String.Empty
            repBut.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
            repBut.ReadOnly = [readOnly]
            repBut.CaseSensitiveSearch = True
            ' Decides whether typed text that is not in the list is accepted. The handler captures
            ' atributo and repBut, so it always refers to this editor's data.
            AddHandler repBut.ProcessNewValue, Sub(sender2, e2)
                                                   ' When the attribute has default values, nothing is
                                                   ' marked handled, so typed text outside the list is
                                                   ' not accepted here.
                                                   If atributo.ValoresDefeito IsNot Nothing AndAlso atributo.ValoresDefeito.Count <> 0 Then Exit Sub
                                                   Dim dt = TryCast(repBut.DataSource, DataTable)
                                                   If dt IsNot Nothing Then
                                                       ' Escapes the text for a DataTable.Select LIKE
                                                       ' pattern: [, ], * and % are wrapped in brackets,
                                                       ' and single quotes are doubled. Example: "50%
                                                       ' O'Neil" becomes "50[%] O''Neil".
                                                       Dim textoProcura = System.Text.RegularExpressions.Regex.Replace(Convert.ToString(e2.DisplayValue), "[\[\]*%]", "[$0]").Replace("'", "''")
                                                       ' Only the first row whose display column contains
                                                       ' the text is taken.
                                                       Dim row = dt.Select($"{repBut.DisplayMember}  LIKE '%{textoProcura}%'").FirstOrDefault
                                                       ' Handled is set only when that first row's display
                                                       ' text matches the typed value exactly, for example
                                                       ' typing "Azul" when the first matching row is
                                                       ' "Azul".
                                                       If row IsNot Nothing AndAlso row.Field(Of String)(repBut.DisplayMember) = e2.DisplayValue Then
                                                           e2.Handled = True
                                                       End If
                                                   End If
                                               End Sub
            e.RepositoryItem = repBut
            Return e
        End Function


#End Region

#Region "DrawCellText"

        ''' <summary>
        ''' Called from CustomColumnDisplayText; it changes e.DisplayText only for Number and List
        ''' attributes and leaves every other type showing the grid's own text.
        ''' </summary>
        Public Shared Sub DrawCellTextValorDefeito(ByVal attribute As Lanletia.Shared.Libraries.Extensibility.Attribute, ByVal sender As GridView, ByVal e As CustomColumnDisplayTextEventArgs)
            If attribute Is Nothing Then Exit Sub

            Select Case attribute.Type
                ' Valor and Defeito leave the display text unchanged.
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Valor
                    'Não implementado
                    Exit Sub
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Defeito
                    'Não implementado
                    Exit Sub
                ' Quantidade, Nconforme and TotalLote are separate empty cases, so they do not
                ' reach the Number formatting.
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Quantidade
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Nconforme
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.TotalLote
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Number
                    DrawCellTextNumber(attribute, e)
                    Exit Sub
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Separator
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.ImageGallery
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.[Date]
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.List
                    If attribute.Multiple Then
                        ' The array holds one element, so the joined result is exactly
                        ' GetValoresDefeitoAsString(), with no separator added.
                        e.DisplayText = String.Join(", ", {attribute.GetValoresDefeitoAsString()})
                        Exit Sub
                    End If

                    ' When the lookup could not map the stored value to a display string, the raw
                    ' value is shown instead of a blank cell.
                    If e.DisplayText = String.Empty AndAlso e.Value <> String.Empty Then e.DisplayText = CStr(e.Value)
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Time
                    Exit Sub
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.[Boolean]
                    Exit Sub
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.File
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Survey
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.HTML
                Case Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Text
                Case Else
            End Select
        End Sub

#End Region

#Region "CellEdit"

        ''' <summary>
        ''' Builds the document buttons for file attributes. Tags: 4 edit template, 1 new document
        ''' or version, 2 search, 3 remove link. In read-only mode every button is hidden and the
        ''' editor is read-only.
        ''' </summary>
        Private Shared Function CriaBotoesAtributoTipoFicheiro(ByVal attribute As Lanletia.Shared.Libraries.Extensibility.Attribute, ByVal [readOnly] As Boolean) As RepositoryItemButtonEdit
            Dim repBut As New RepositoryItemButtonEdit
            repBut.Buttons.Clear()
            Dim botIns As New DevExpress.XtraEditors.Controls.EditorButton With {.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph}
            botIns.ImageOptions.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("Additem")
            botIns.Tag = 1
            botIns.Visible = Not [readOnly]
            botIns.ToolTip = DictionaryController.Instance.GetDictionaryValue("Criar novo documento ou nova versão")
            Dim botSearch As New DevExpress.XtraEditors.Controls.EditorButton With {.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph}
            botSearch.ImageOptions.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("Attachment")
            botSearch.Tag = 2
            botSearch.Visible = Not [readOnly]
            botSearch.ToolTip = DictionaryController.Instance.GetDictionaryValue("Procurar documento")

            Dim botDelete As New DevExpress.XtraEditors.Controls.EditorButton With {.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph}
            botDelete.ImageOptions.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("Clear")
            botDelete.Tag = 3
            botDelete.Visible = Not [readOnly]
            botDelete.ToolTip = DictionaryController.Instance.GetDictionaryValue("Eliminar ligação ao documento")
            ' The template button exists only when the attribute has a template file, and it is
            ' added before the others, so it comes first in the collection.
            If Not String.IsNullOrEmpty(attribute.TemplateFicheiro) Then
                Dim botEditar As New DevExpress.XtraEditors.Controls.EditorButton With {.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph}
                botEditar.ImageOptions.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("Edit")
                botEditar.Tag = 4
                botEditar.Visible = Not [readOnly]
                botEditar.ToolTip = DictionaryController.Instance.GetDictionaryValue("Editar template")
                repBut.Buttons.Add(botEditar)
            End If

            repBut.Buttons.Add(botIns)
            repBut.Buttons.Add(botSearch)
            repBut.Buttons.Add(botDelete)
            repBut.ReadOnly = [readOnly]
            ' The text box is hidden; what the cell shows comes from the DocumentCustomDisplayText
            ' handler attached by the caller.
            repBut.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
            Return repBut
        End Function

        ''' <summary>
        ''' Builds four survey buttons tagged 1 open, 2 copy URL, 3 clear answers, 4 send.
        ''' Visibility and ReadOnly are never set from readOnly, so all four stay visible and the
        ''' cell keeps normal appearance.
        ''' </summary>
        Private Shared Function CriaBotoesAtributoTipoInquerito(ByVal attribute As Lanletia.Shared.Libraries.Extensibility.Attribute, ByVal [readOnly] As Boolean) As RepositoryItemButtonEdit
            Dim repBut As New RepositoryItemButtonEdit

            repBut.Buttons.Clear()
            Dim botInquerito As New DevExpress.XtraEditors.Controls.EditorButton With {.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph}
            botInquerito.ImageOptions.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("edittask")
            botInquerito.Tag = 1
            botInquerito.ToolTip = DictionaryController.Instance.GetDictionaryValue("Abrir Inquérito")
            Dim botCopy As New DevExpress.XtraEditors.Controls.EditorButton With {.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph}
            botCopy.ImageOptions.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("copy", CType(3, DevExpress.Utils.Design.ImageType), CType(1, DevExpress.Utils.Design.ImageSize))
            botCopy.Tag = 2
            botCopy.ToolTip = DictionaryController.Instance.GetDictionaryValue("Copiar URL inquérito")

            Dim botDeleteVals As New DevExpress.XtraEditors.Controls.EditorButton With {.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph}
            botDeleteVals.ImageOptions.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("Clear")
            botDeleteVals.Tag = 3
            botDeleteVals.ToolTip = DictionaryController.Instance.GetDictionaryValue("Eliminar respostas do inquérito")

            Dim EnviarInquerito As New DevExpress.XtraEditors.Controls.EditorButton With {.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph}
            EnviarInquerito.ImageOptions.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("Send")
            EnviarInquerito.Tag = 4
            EnviarInquerito.ToolTip = DictionaryController.Instance.GetDictionaryValue("Enviar Inquérito")

            repBut.Buttons.Add(botInquerito)
            repBut.Buttons.Add(botCopy)
            repBut.Buttons.Add(botDeleteVals)
            repBut.Buttons.Add(EnviarInquerito)
            repBut.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
            repBut.UseReadOnlyAppearance = False
            Return repBut
        End Function


#End Region

#End Region


    End Class

End Namespace
