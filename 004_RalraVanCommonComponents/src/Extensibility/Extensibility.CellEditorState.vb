Imports System.IO
Imports RalraVan.CommonComponents.Interfaces
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Interfaces

Namespace Extensibility

Partial Public Class Extensibility

    ''' <summary>
    ''' State of one cell editor that DrawCell builds (the attribute value of the row, its grid, the helpers) and the
    ''' handlers of that editor's buttons and events; the value edited is AttributeValue.Valor in the "Valor" column.
    ''' </summary>
    Friend NotInheritable Class CellEditorState
        Public Atributo As Lanletia.Shared.Libraries.Extensibility.Attribute
        Public CellView As DevExpress.XtraGrid.Views.Grid.GridView
        Public Documentos As IDocumentHelper
        Public SoLeitura As Boolean
        Public Conexao As String
        Public UtilizadorId As Integer
        Public NomeModulo As String
        Public Inquerito As IInqueritoHelper
        Public Formulas As IFormulaHelper
        Public Atributos As List(Of Lanletia.Shared.Libraries.Extensibility.AttributeValue)

        ''' <summary>
        ''' Atributo must hold an AttributeValue instance for this cast to succeed; otherwise CType
        ''' throws InvalidCastException in every handler that reads Valor.
        ''' </summary>
        Private ReadOnly Property Valor As Lanletia.Shared.Libraries.Extensibility.AttributeValue
            Get
                Return CType(Atributo, Lanletia.Shared.Libraries.Extensibility.AttributeValue)
            End Get
        End Property

        ''' <summary>
        ''' Writes the new text both to the value object and to the "Valor" cell of the grid's
        ''' focused row, so the model and the grid agree; it assumes the focused row is the row this
        ''' editor belongs to.
        ''' </summary>
        Private Sub MudaValor(novo As String)
            Valor.Valor = novo
            CellView.SetRowCellValue(CellView.FocusedRowHandle, "Valor", novo)
        End Sub

        Friend Sub docsSearchLookUpEdit_EditValueChanged(sender As Object, e As EventArgs)
            ' Posting the editor commits the chosen item to the focused view at once, rather than
            ' waiting for the cell to lose focus.
            CellView.GridControl.FocusedView.PostEditor()
        End Sub

        ''' <summary>The list's saved column layout is applied; a multiple list checks the values chosen before.</summary>
        Friend Sub docsSearchLookUpEdit_Popup(sender As Object, e As EventArgs)
            Dim lookUp = CType(sender, DevExpress.XtraEditors.SearchLookUpEdit)
            Dim view = lookUp.Properties.View
            If Atributo.Multiple Then
                view.OptionsSelection.MultiSelect = True
                view.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
                ' Each value stored before is turned into its row index by key, and that row is
                ' checked, so reopening the list shows the earlier choice.
                If Valor.Valores IsNot Nothing Then Valor.Valores.ForEach(Sub(v) view.SelectRow(lookUp.Properties.GetIndexByKeyValue(v)))
            End If
            ' The layout is looked up per connection, user, attribute and module, and is applied
            ' on every popup only when one was saved.
            Dim layout = GetLayout(Conexao, UtilizadorId, Atributo, NomeModulo)
            If layout IsNot Nothing Then AplicarLayoutColunaCombo(view, layout)
        End Sub

        ''' <summary>The column layout is kept; a multiple list takes the checked rows' values.</summary>
        Friend Sub docsSearchLookUpEdit_CloseUp(sender As Object, e As DevExpress.XtraEditors.Controls.CloseUpEventArgs)
            ' The lookup's inner view and this state go together in a scope object that the
            ' collector below reads rows through.
            Dim escopo As New ValueLookupView With {.view = CType(sender, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View, .parentScope = Me}
            Dim layout As New MemoryStream
            ' The layout is saved on every close, whatever was chosen, so the next popup of the
            ' same attribute and module restores the columns as the user left them.
            escopo.view.SaveLayoutToStream(layout)
            SetLayout(Atributo, NomeModulo, layout)
            If Atributo.Multiple Then
                Dim valores As New SelectedValuesCollector With {.Valores = New List(Of String), .Escopo = escopo}
                ' Each selected row handle is passed to AddSelectedValue; the collector's list
                ' starts empty and replaces Valores, so the earlier choice is not merged in.
                escopo.view.GetSelectedRows().ToList().ForEach(AddressOf valores.AddSelectedValue)
                Valor.Valores = valores.Valores
            End If
        End Sub

        ''' <summary>HTML text edited in a popup editor.</summary>
        Friend Sub documentEdit_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
            Dim editor As New MyRichTextEditor With {.Dock = DockStyle.Fill, .ReadOnly = SoLeitura}
            editor.HtmlText = Valor.Valor
            FormatRitchEditor(editor)
            AbrePopUpComTexto(editor)
            ' The text is read back only after AbrePopUpComTexto returns, and it is written
            ' whether or not it changed.
            MudaValor(editor.HtmlText)
            CellView.GridControl.FocusedView.PostEditor()
        End Sub

        ''' <summary>Button 1 edits the text as formatted text (RTF kept beside it); button 2 calculates the formula.</summary>
        Friend Sub wordFieldEdit_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
            ' Only tag 2 runs the formula; any other tag falls through to the text editor.
            If Lanletia.GalveTor.Shared.Libraries.BUtils.ACInt(e.Button.Tag) = 2 Then
                Dim calculo As New FormulaCalculation With {.calculation = Formulas, .interAttr = Atributo, .interAttrValue = Atributos, .view = CellView}
                calculo.CalculateFormula(sender, e)
                Exit Sub
            End If
            Dim editor As New MyRichTextEditor With {.Dock = DockStyle.Fill, .ReadOnly = SoLeitura}
            ' Formatted RTF wins when present; a value without RTF is loaded as plain text, so
            ' values saved before RTF existed still open.
            If String.IsNullOrEmpty(Valor.ValorRtf) Then editor.Text = Valor.Valor Else editor.RtfText = Valor.ValorRtf
            FormatRitchEditor(editor)
            AbrePopUpComTexto(editor)
            ' Both forms are kept: the RTF in ValorRtf and the unformatted text as the value the
            ' grid shows.
            Valor.ValorRtf = editor.RtfText
            MudaValor(editor.Text)
            CellView.GridControl.FocusedView.PostEditor()
        End Sub

        Friend Sub repositoryItemButtonEditAttachment_DoubleClick(sender As Object, e As EventArgs)
            ' An empty value opens nothing; a numeric one with a document helper is opened as a
            ' document id (e.g. "42" gives OpenDocument(42)); anything else, or a number with no
            ' helper, goes to the storage service.
            If String.IsNullOrEmpty(Valor.Valor) Then Exit Sub
            If IsNumeric(Valor.Valor) AndAlso Documentos IsNot Nothing Then
                Documentos.OpenDocument(CInt(Valor.Valor))
            Else
                AbreDocumentoStorageService(sender, Valor.Valor)
            End If
        End Sub

        ''' <summary>Buttons: 1 new document, 2 attach one, 3 remove the link (after confirmation), 4 edit it in Office.</summary>
        Friend Sub repositoryItemButtonEditAttachment_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
            ' Without a document helper every button does nothing.
            If Documentos Is Nothing Then Exit Sub
            Select Case Lanletia.GalveTor.Shared.Libraries.BUtils.ACInt(e.Button.Tag)
                Case 1
                    Dim id = Documentos.NewDocument()
                    ' When the helper returns no id, the value becomes Nothing, replacing any link
                    ' held before.
                    MudaValor(If(id.HasValue, CStr(id), Nothing))
                Case 2
                    Dim id = Documentos.AttachDocument()
                    MudaValor(If(id.HasValue, CStr(id), Nothing))
                Case 3
                    If MessageController.Instance.ShowMessage(My.Resources.Errors.DesejaApagarODocumento, MessageController.enumIcon.Question) = DialogResult.Yes Then MudaValor(Nothing)
                Case 4
                    ' The linked document is first copied to a temporary file; an empty path means
                    ' that copy failed and Office is not started.
                    Dim documento As New ValueOfficeDocument With {.parentScope = Me, .filePath = Documentos.SaveDocumentTemp(Lanletia.GalveTor.Shared.Libraries.BUtils.ACInt(Valor.Valor))}
                    If String.IsNullOrEmpty(documento.filePath) Then
                        MessageController.Instance.ShowMessage("Ocorreu um erro ao tentar abrir o ficheiro.", MessageController.enumIcon.Error)
                        Exit Sub
                    End If
                    WaitFormController.Instance.ShowWaitForm()
                    Dim processo = CType(Lanletia.QuavaTia.OfficeTools.OfficeTools.AbreProcessoDocumentoOffice(documento.filePath), Process)
                    ' Exited is raised only with EnableRaisingEvents set, and SynchronizingObject
                    ' makes the handler run on the thread of the control that was clicked.
                    processo.EnableRaisingEvents = True
                    processo.SynchronizingObject = CType(sender, System.ComponentModel.ISynchronizeInvoke)
                    AddHandler processo.Exited, AddressOf documento.DocumentProcessExited
            End Select
        End Sub

        Friend Sub repositoryItemButtonEditAttachment_CustomDisplayText(sender As Object, e As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs)
            ' Only numeric values are shown as the document text from LoadDocument; other values
            ' keep the grid's default text.
            If Documentos IsNot Nothing AndAlso e.Value IsNot Nothing AndAlso IsNumeric(e.Value) Then e.DisplayText = Documentos.LoadDocument(CInt(e.Value))
        End Sub

        ''' <summary>The image gallery of the attribute; what the gallery returns becomes the value.</summary>
        Friend Sub repositoryItemButtonEditImage_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
            ' A ValorObj that is not a list of media items starts the gallery empty.
            Dim galeria = TryCast(Valor.ValorObj, IEnumerable(Of Lanletia.Shared.Libraries.Interfaces.Multimedia.IMultimedia))
            If galeria Is Nothing Then galeria = New List(Of Lanletia.Shared.Libraries.Interfaces.Multimedia.IMultimedia)
            ' The gallery key joins attribute code, module and record key, e.g. attribute 12,
            ' module "Clientes", key "7" gives "12-Clientes-7"; the result goes to ValorObj only
            ' and not to the grid cell.
            Valor.ValorObj = Lanletia.Shared.Libraries.Controladores.ControladorMultimedia.AbreGaleria(Conexao, UtilizadorId, ContextosMultimedia.Attributes, SoLeitura,
                                                                   $"{Atributo.CodAtributo}-{NomeModulo}-{Valor.Key}", galeria, True, Atributo.GrupoAtributosId)
        End Sub

        Friend Sub repositoryItemButtonEditInquiry_DoubleClick(sender As Object, e As EventArgs)
            AbrirInquerito(Atributo, Inquerito, CellView.GridControl.FindForm())
        End Sub

        ''' <summary>Buttons: 1 open the survey, 2 copy its address, 3 delete the answers (after confirmation), 4 send it.</summary>
        Friend Sub repositoryItemButtonEditInquiry_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
            ' Without a survey helper every button does nothing; the value of the attribute is the
            ' participant token the survey calls use.
            If Inquerito Is Nothing Then Exit Sub
            Dim token = Lanletia.GalveTor.Shared.Libraries.BUtils.ACStr(Valor.Valor)
            Select Case Lanletia.GalveTor.Shared.Libraries.BUtils.ACInt(e.Button.Tag)
                Case 1
                    AbrirInquerito(Atributo, Inquerito, CellView.GridControl.FindForm())
                Case 2
                    ' Buttons 2 to 4 need a token; button 1 opens the survey even when the value
                    ' is empty.
                    If token <> String.Empty Then Clipboard.SetText(Inquerito.ObterUrlInquerito(token))
                Case 3
                    If token <> String.Empty AndAlso MessageController.Instance.ShowMessage("Deseja eliminar as respostas do inquérito?", MessageController.enumIcon.Question) = DialogResult.Yes Then
                        ' The text that the deletion returns is shown to the user as its result.
                        MessageController.Instance.ShowMessage(Inquerito.ApagaRespostasParticipante(token))
                    End If
                Case 4
                    If token <> String.Empty Then MessageController.Instance.ShowMessage(Inquerito.NotificaInquerito(Lanletia.GalveTor.Shared.Libraries.BUtils.ACInt(Atributo.SurveyID), token))
            End Select
        End Sub

        Friend Sub repositoryItemButtonEditInquiry_CustomDisplayText(sender As Object, e As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs)
            ' The survey name replaces the display text only when there is a token and the
            ' attribute has a survey id; otherwise the default text stays.
            If Inquerito IsNot Nothing AndAlso Not String.IsNullOrEmpty(Lanletia.GalveTor.Shared.Libraries.BUtils.ACStr(e.Value)) AndAlso Atributo.SurveyID.HasValue Then e.DisplayText = Inquerito.CarregaNomeInquerito(Atributo.SurveyID.Value)
        End Sub

        ''' <summary>The data table of the attribute, edited in its dialog; its XML becomes the value.</summary>
        Friend Sub btnOpen_Click(sender As Object, e As EventArgs)
            ' The dialog starts from the current XML value, and what it returns is written to both
            ' the value object and the grid cell.
            MudaValor(AbrirTabelaDados(Conexao, UtilizadorId, SoLeitura, NomeModulo, Atributo, Valor.Valor))
        End Sub
    End Class

End Class

End Namespace
