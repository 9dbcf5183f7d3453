' Extension methods that turn a DevExpress RepositoryItemButtonEdit into a grid-cell editor driven
' by its buttons. The RTF, HTML and text variants replace the buttons with one glyph button. That
' button opens an EditorTexto dialog on the focused row of the grid's focused view and writes the
' dialog's results back into that row. The document variant adds three tagged buttons plus
' double-click and display-text handlers, all sharing one IDocumentHelper captured in their
' closures. Every handler reads grelha.FocusedView when the event fires, so it acts on whichever
' view has focus then.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports System.Runtime.CompilerServices
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.XtraGrid.Views.Grid
Imports Lanletia.Shared.Libraries.Interfaces
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.GalveTor.Shared.Framework
Imports RalraVan.CommonComponents.Interfaces
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils.Extensions

Namespace Extensions.RepositoryItemButtonEdit
''' <summary>
''' Visual Basic requires extension methods to be declared inside a Module, which is why these
''' helpers live here.
''' </summary>
Public Module RepositoryItemButtonEdit
    ''' <summary>
    ''' Clears the existing buttons so the item ends with only the "W" button, then routes the
    ''' item's ButtonClick to CliqueBotaoRtf for the focused row.
    ''' </summary>
    <Extension()>
    Public Sub ConfiguracaoBotaoRtfCelulaGrelha(botao As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit, nomeCampoTxt As String, nomeCampoRtf As String, grelha As GridControl)
        botao.Buttons.Clear()

        Dim butAbreEditor As New EditorButton()
        With butAbreEditor
            .Kind = ButtonPredefines.Glyph
            .Caption = "W"
            .Appearance.BeginUpdate()
            .Appearance.ForeColor = Color.DarkBlue
            .Appearance.FontStyleDelta = FontStyle.Italic Or FontStyle.Bold
            .Appearance.EndUpdate()
            ' The tooltip text comes from DictionaryController, using the Portuguese phrase as the
            ' lookup key.
            .ToolTip = DictionaryController.Instance.GetDictionaryValue("Abrir editor")
        End With

        botao.Buttons.Add(butAbreEditor)
        botao.UseReadOnlyAppearance = False
        ' DisableTextEditor stops typing into the cell, so its value changes only through the
        ' dialog.
        botao.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor

        ' O sender e EventArgs
        AddHandler botao.ButtonClick, Sub(se, ev)
                                          Dim view As DevExpress.XtraGrid.Views.Grid.GridView = grelha.FocusedView
                                          ' The row object is converted implicitly, so it must
                                          ' implement IDescricaoRtfColunaGrelha for the conversion
                                          ' to succeed.
                                          Dim currentObject As IDescricaoRtfColunaGrelha = view.GetRow(view.FocusedRowHandle)

                                          ' With no object behind the focused row, as on the
                                          ' new-item row, AddNewRow creates one and the row is
                                          ' read again.
                                          If currentObject Is Nothing Then
                                              view.AddNewRow()
                                              currentObject = view.GetRow(view.FocusedRowHandle)
                                          End If

                                          CliqueBotaoRtf(currentObject, nomeCampoTxt, nomeCampoRtf, view)
                                          ' Redraws the row after the dialog has written its new
                                          ' cell values.
                                          view.RefreshRow(view.FocusedRowHandle)
                                      End Sub
    End Sub

    ''' <summary>
    ''' The stored RTF field takes priority. If it has content, the editor opens in Rtf mode with
    ''' it; otherwise it opens in Normal mode with the plain text cell. After the dialog closes,
    ''' both the text and RTF fields are written back without checking the dialog result.
    ''' </summary>
    Private Sub CliqueBotaoRtf(objeto As IDescricaoRtfColunaGrelha, nomeCampoTxt As String, nomeCampoRtf As String, view As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim descricao As String = objeto.GetCampoRtf(nomeCampoRtf)
        Dim editor As EditorTexto
        Dim sz As New Size(1200, 500)

        If String.IsNullOrEmpty(descricao) Then
            ' Commits any in-place edit still open, so the cell value read below includes the
            ' latest typing.
            view.CloseEditor()
            '-- Para repor o valor da última alteração
            view.RefreshRowCell(view.FocusedRowHandle, view.Columns(nomeCampoTxt))

            Dim vlTexto As String = CStr(view.GetRowCellValue(view.FocusedRowHandle, nomeCampoTxt))
            ' The text column's ReadOnly option is passed on, so the dialog follows the column's
            ' editability.
            editor = New EditorTexto(vlTexto, EditorTexto.TipoInput.Normal, True, view.Columns(nomeCampoTxt).OptionsColumn.ReadOnly) With {
                .MinimumSize = sz
            }
        Else
            editor = New EditorTexto(descricao, EditorTexto.TipoInput.Rtf, True, view.Columns(nomeCampoTxt).OptionsColumn.ReadOnly) With {
                .MinimumSize = sz
            }
        End If


        ' Modal: execution waits here until the dialog closes.
        editor.ShowDialog()

        ' Values are set through the view rather than on the object, so the grid registers them as
        ' row edits.
        view.SetFocusedRowCellValue(nomeCampoTxt, editor.Descricao)
        view.SetFocusedRowCellValue(nomeCampoRtf, editor.DescricaoRtf)
        ' A form shown with ShowDialog is not disposed when closed, so it is disposed here after
        ' its properties are read.
        editor.Dispose()
    End Sub

    ''' <summary>
    ''' Same flow as the RTF variant, but in Html mode with the DescricaoHtml result. The handler is
    ''' attached to the EditorButton's own Click event rather than to the item's ButtonClick.
    ''' </summary>
    <Extension()>
    Public Sub ConfiguracaoBotaoHtmlCelulaGrelha(botao As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit, nomeCampoTxt As String, nomeCampoHtml As String, grelha As GridControl)
        botao.Buttons.Clear()
        Dim butAbreEditor As New EditorButton()
        With butAbreEditor
            .Kind = ButtonPredefines.Glyph
            .Caption = "HTML"
            .Appearance.BeginUpdate()
            .Appearance.ForeColor = Color.DarkGreen
            .Appearance.FontStyleDelta = FontStyle.Italic Or FontStyle.Bold
            .Appearance.EndUpdate()
            AddHandler .Click,
            Sub(se, ev)
                Dim view As DevExpress.XtraGrid.Views.Grid.GridView = grelha.FocusedView
                Dim currentObject As IDescricaoHtmlColunaGrelha = view.GetRow(view.FocusedRowHandle)

                If currentObject Is Nothing Then
                    view.AddNewRow()
                    currentObject = view.GetRow(view.FocusedRowHandle)
                End If

                CliqueBotaoHtml(currentObject, nomeCampoTxt, nomeCampoHtml, view)
                view.RefreshRow(view.FocusedRowHandle)
            End Sub
            .ToolTip = DictionaryController.Instance.GetDictionaryValue("Abrir editor")
        End With
        botao.Buttons.Add(butAbreEditor)
        botao.UseReadOnlyAppearance = False
        botao.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
    End Sub

    ''' <summary>
    ''' Mirrors CliqueBotaoRtf. GetCampoHtml supplies the stored content, and an empty value falls
    ''' back to the text cell in Normal mode.
    ''' </summary>
    Private Sub CliqueBotaoHtml(objeto As IDescricaoHtmlColunaGrelha, nomeCampoTxt As String, nomeCampoHtml As String, view As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim descricao As String = objeto.GetCampoHtml(nomeCampoHtml)
        Dim editor As EditorTexto
        Dim sz As New Size(1200, 500)

        If String.IsNullOrEmpty(descricao) Then
            view.CloseEditor()
            '-- Para repor o valor da última alteração
            view.RefreshRowCell(view.FocusedRowHandle, view.Columns(nomeCampoTxt))

            Dim vlTexto As String = CStr(view.GetRowCellValue(view.FocusedRowHandle, nomeCampoTxt))

            editor = New EditorTexto(vlTexto, EditorTexto.TipoInput.Normal, True, view.Columns(nomeCampoTxt).OptionsColumn.ReadOnly) With {
                .MinimumSize = sz
            }
        Else
            editor = New EditorTexto(descricao, EditorTexto.TipoInput.Html, True, view.Columns(nomeCampoTxt).OptionsColumn.ReadOnly) With {
                .MinimumSize = sz
            }
        End If

        editor.ShowDialog()

        view.SetFocusedRowCellValue(nomeCampoTxt, editor.Descricao)
        view.SetFocusedRowCellValue(nomeCampoHtml, editor.DescricaoHtml)
        editor.Dispose()
    End Sub

    ''' <summary>
    ''' The cell holds a document id. If the helper cannot be created, the error is logged and
    ''' documentManager stays Nothing. New, attach, open and name lookup are then skipped, while
    ''' clearing the link still works.
    ''' </summary>
    <Extension()>
    Public Sub ConfiguracaoColunaDocumentoGDoc(botao As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit, conexao As String, colaboradorId As Integer, utilizadorId As Integer, nomeCampo As String, grelha As DevExpress.XtraGrid.GridControl)
        Dim documentManager As IDocumentHelper = Nothing

        Try
            ' The helper is built by Factory from a class name and an assembly name. Any exception
            ' is logged and not rethrown.
            Dim factory = New Factory(Of IDocumentHelper) With {
                .Class = "Lanletia.QuavaTia.Documents.Modules.DocumentHelper",
                .Assembly = "Lanletia.QuavaTia.Documents.Modules"
            }
            documentManager = factory.CreateIntance()
        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        If documentManager IsNot Nothing Then
            ' Initialized once here with connection and ids, before any handler can use it.
            documentManager.Initialize(conexao, colaboradorId, utilizadorId)
        End If

        ' Read-only state is taken from the view focused at configuration time. It hides all three
        ' buttons and sets the item's ReadOnly flag.
        Dim soLeitura As Boolean = Not grelha.FocusedView.Editable
        botao.Buttons.Clear()

        Dim butNovoDocumento As New EditorButton() With {.Kind = ButtonPredefines.Glyph}
        butNovoDocumento.ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("Additem")
        ' ButtonClick dispatches on these Tag values (1 new, 2 attach, 3 clear), so the tags and
        ' the Select Case cases must stay in step.
        butNovoDocumento.Tag = 1
        butNovoDocumento.Visible = Not soLeitura
        butNovoDocumento.ToolTip = DictionaryController.Instance.GetDictionaryValue("Criar novo documento ou nova versão")

        Dim butProcurarDocumento As New EditorButton() With {.Kind = ButtonPredefines.Glyph}
        butProcurarDocumento.ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("Attachment")
        butProcurarDocumento.Tag = 2
        butProcurarDocumento.Visible = Not soLeitura
        butProcurarDocumento.ToolTip = DictionaryController.Instance.GetDictionaryValue("Procurar documento")

        Dim butApagarLigacao As New EditorButton() With {.Kind = ButtonPredefines.Glyph}
        butApagarLigacao.ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("Clear")
        butApagarLigacao.Tag = 3
        butApagarLigacao.Visible = Not soLeitura
        butApagarLigacao.ToolTip = DictionaryController.Instance.GetDictionaryValue("Eliminar ligação ao documento")

        botao.Buttons.Add(butNovoDocumento)
        botao.Buttons.Add(butProcurarDocumento)
        botao.Buttons.Add(butApagarLigacao)

        botao.ReadOnly = soLeitura

        botao.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor

        ' Each time this view gets focus, button visibility is recomputed from the column's
        ' ReadOnly option. This overrides the visibility set from soLeitura above.
        AddHandler grelha.FocusedView.GotFocus,
        Sub()
            Dim view As DevExpress.XtraGrid.Views.Grid.GridView = grelha.FocusedView

            botao.Buttons.ForEach(Sub(botaoItem) botaoItem.Visible = Not view.Columns(nomeCampo).OptionsColumn.ReadOnly)

        End Sub

        AddHandler botao.DoubleClick,
        Sub()
            If documentManager IsNot Nothing Then
                ' Opens the document only for a numeric value, for example "42" opens document 42;
                ' empty or non-numeric text does nothing.
                Dim vlCampo As String = CStr(CType(grelha.FocusedView, DevExpress.XtraGrid.Views.Grid.GridView).GetFocusedRowCellValue(nomeCampo))
                If Not String.IsNullOrEmpty(vlCampo) Then
                    If IsNumeric(vlCampo) Then
                        documentManager.OpenDocument(BUtils.ACInt(vlCampo))
                    End If
                End If
            End If
        End Sub

        AddHandler botao.ButtonClick,
        Sub(se, ev)
            Dim view As DevExpress.XtraGrid.Views.Grid.GridView = grelha.FocusedView


            ' Tag is an Object holding a boxed Integer, and the comparison with the Integer cases
            ' is made under late binding.
            Select Case ev.Button.Tag

                Case 1
                    If documentManager IsNot Nothing Then
                        ' The id returned by the helper, possibly Nothing, is stored in the cell
                        ' through ACIntNullable.
                        Dim docId As Integer? = documentManager.NewDocument()
                        view.SetFocusedRowCellValue(nomeCampo, BUtils.ACIntNullable(docId))
                    End If
                Case 2
                    If documentManager IsNot Nothing Then
                        Dim docId As Integer? = documentManager.AttachDocument()
                        view.SetFocusedRowCellValue(nomeCampo, BUtils.ACIntNullable(docId))
                    End If
                Case 3
                    ' Clears the link only when the cell has a value and the user answers Yes to
                    ' the confirmation.
                    If Not String.IsNullOrEmpty(CStr(view.GetFocusedRowCellValue(nomeCampo))) Then
                        If MessageController.Instance.ShowMessage(My.Resources.Errors.DesejaApagarODocumento, MessageController.enumIcon.Question) = DialogResult.Yes Then
                            view.SetFocusedRowCellValue(nomeCampo, Nothing)
                        End If
                    End If
            End Select
        End Sub
        AddHandler botao.CustomDisplayText,
        Sub(se, ev)
            ' The raw value is the default text. A numeric value with a helper present is replaced
            ' by what LoadDocument returns, so 42 shows LoadDocument(42) instead of "42".
            ev.DisplayText = CStr(ev.Value)
            If documentManager IsNot Nothing Then
                Dim view As DevExpress.XtraGrid.Views.Grid.GridView = grelha.FocusedView

                If Not String.IsNullOrEmpty(CStr(ev.Value)) Then
                    If IsNumeric(ev.Value) Then
                        ev.DisplayText = documentManager.LoadDocument(BUtils.ACInt(ev.Value))
                    End If
                End If

            End If
        End Sub
    End Sub


    ''' <summary>
    ''' Text-only variant with no stored formatted field. The row object is fetched only to make
    ''' sure a row exists, and it is not passed on.
    ''' </summary>
    <Extension()>
    Public Sub ConfiguracaoBotaoTextoCelulaGrelha(botao As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit, nomeCampoTxt As String, grelha As GridControl)
        botao.Buttons.Clear()
        Dim butAbreEditor As New EditorButton()
        With butAbreEditor
            .Kind = ButtonPredefines.Glyph
            .ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("edit")
            AddHandler .Click,
            Sub(se, ev)
                Dim view As DevExpress.XtraGrid.Views.Grid.GridView = grelha.FocusedView
                ' The row object must implement IDescricaoColunaGrelha for this implicit
                ' conversion to succeed.
                Dim currentObject As IDescricaoColunaGrelha = view.GetRow(view.FocusedRowHandle)

                If currentObject Is Nothing Then
                    view.AddNewRow()
                    currentObject = view.GetRow(view.FocusedRowHandle)
                End If

                CliqueBotaoTexto(nomeCampoTxt, view)
                view.RefreshRow(view.FocusedRowHandle)
            End Sub
            .ToolTip = DictionaryController.Instance.GetDictionaryValue("Abrir editor")

        End With
        botao.Buttons.Add(butAbreEditor)
        botao.UseReadOnlyAppearance = False
        botao.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
    End Sub

    ''' <summary>
    ''' Always opens in Normal mode from the text cell and writes back only Descricao.
    ''' </summary>
    Private Sub CliqueBotaoTexto(nomeCampoTxt As String, view As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim sz As New Size(1200, 500)

        view.CloseEditor()
        '-- Para repor o valor da última alteração
        view.RefreshRowCell(view.FocusedRowHandle, view.Columns(nomeCampoTxt))

        Dim vlTexto As String = CStr(view.GetRowCellValue(view.FocusedRowHandle, nomeCampoTxt))

        Dim editor = New EditorTexto(vlTexto, EditorTexto.TipoInput.Normal, True, view.Columns(nomeCampoTxt).OptionsColumn.ReadOnly) With {
            .MinimumSize = sz
        }

        ' EscondeToolbar is called before ShowDialog so it applies to the form before it is
        ' displayed.
        editor.EscondeToolbar()

        editor.ShowDialog()

        view.SetFocusedRowCellValue(nomeCampoTxt, editor.Descricao)
        editor.Dispose()

    End Sub


End Module
End Namespace
