Imports System.IO
Imports System.Linq
Imports RalraVan.CommonComponents.References.InovDocumentos
Imports RalraVan.CommonComponents.Extensions.Extensions
Imports Lanletia.QuavaTia.OfficeTools
Imports Lanletia.QuavaTia.Imagens
Imports RalraVan.CommonComponents.Dialogs.Filtro
Imports RalraVan.CommonComponents.Dialogs.Apoio
Imports RalraVan.CommonComponents.Reporting
Imports RalraVan.CommonComponents.Interfaces
Imports Lanletia.Shared.Libraries

Namespace Extensibility

Partial Public Class Extensibility
    Inherits UserControl

    Partial Friend NotInheritable Class SelectedValuesCollector
        Public Valores As List(Of String)
        Public Escopo As ValueLookupView

        Friend Sub AddSelectedValue(ByVal row As Integer)
            ' Each selected row contributes the string in its SQLValueMember column.
            Valores.Add(CType(CType(Escopo.view.GetRow(row), DataRowView)(Escopo.parentScope.Atributo.SQLValueMember), String))
        End Sub
    End Class

    Friend NotInheritable Class ValueLookupView
        Public view As DevExpress.XtraGrid.Views.Grid.GridView
        Public parentScope As CellEditorState
    End Class

    Friend NotInheritable Class ValueOfficeDocument
        Public filePath As String
        Public parentScope As CellEditorState

        ''' <summary>
        ''' Same round trip as DefaultValueOfficeDocument.DocumentProcessExited, but it writes to AttributeValue.Valor and
        ''' the fixed "Valor" column.
        ''' </summary>
        Friend Sub DocumentProcessExited(ByVal ss As System.Diagnostics.Process, ByVal ee As EventArgs)
            WaitFormController.Instance.CloseWaitForm()
            Dim novoDocumentoId As Integer? = parentScope.Documentos.NewDocumentWithFile(Path.GetFileName(filePath), File.ReadAllBytes(filePath))
            With CType(parentScope.Atributo, Lanletia.Shared.Libraries.Extensibility.AttributeValue)
                If (novoDocumentoId.HasValue) Then
                    .Valor = CType(novoDocumentoId, String)
                Else
                    .Valor = Nothing
                End If
                parentScope.CellView.SetRowCellValue(parentScope.CellView.FocusedRowHandle, "Valor", .Valor)
            End With
        End Sub
    End Class

    Friend NotInheritable Class ColumnCaptions
        Public _LegendasColunas As Dictionary(Of String, String)

        Friend Sub ApplyCaption(ByVal c As DevExpress.XtraGrid.Columns.GridColumn)
            ' The dictionary maps field names to captions; columns not listed keep their caption.
            If _LegendasColunas.ContainsKey(c.FieldName) Then
                c.Caption = _LegendasColunas(c.FieldName)
            End If
        End Sub
    End Class

    Friend NotInheritable Class FilterCollector
        Public AllFilters As List(Of Lanletia.Shared.Libraries.Extensibility.ItemFilter)

        Friend Sub AddFilter(ByVal chave As Lanletia.GalveTor.Shared.Libraries.Key)
            Dim filterScope As New SameNameFilter
            filterScope.chave = chave
            ' Filters are unique by name: the first key with a name wins, and later keys with the
            ' same name are ignored.
            If Not AllFilters.Any(AddressOf filterScope.HasSameName) Then
                AllFilters.Add(New Lanletia.Shared.Libraries.Extensibility.ItemFilter() With {.Name = filterScope.chave.Name, .Value = filterScope.chave.Value, .Type = Global.RalraVan.CommonComponents.Reporting.Utils.TypeToSqlDbType(filterScope.chave.Type)})
            End If
        End Sub
    End Class

    Friend NotInheritable Class SameNameFilter
        Public chave As Lanletia.GalveTor.Shared.Libraries.Key

        Friend Function HasSameName(ByVal p As Lanletia.Shared.Libraries.Extensibility.ItemFilter) As Boolean
            Return p.Name = chave.Name
        End Function
    End Class

    Friend NotInheritable Class DefaultValueEditorState
        Public SoLeitura As Boolean
        Public Atributo As Lanletia.Shared.Libraries.Extensibility.Attribute
        Public CellView As DevExpress.XtraGrid.Views.Grid.GridView
        Public e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs
        Public NomeColunaRtf As String
        Public Documentos As IDocumentHelper
        Public Conexao As String
        Public UtilizadorId As Integer
        Public NomeModulo As String

        Friend Sub EditHtmlText(ByVal s2 As Object, ByVal e2 As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
            ' When SoLeitura is True the popup only shows the text.
            Dim mytextbox As New MyRichTextEditor With {.Dock = DockStyle.Fill, .ReadOnly = SoLeitura}

            mytextbox.HtmlText = Atributo.ValorDefeito
            FormatRitchEditor(mytextbox)
            AbrePopUpComTexto(mytextbox)
            ' The cell and the attribute take whatever the editor holds once the popup call
            ' returns.
            CellView.SetRowCellValue(e.RowHandle, e.Column.FieldName, mytextbox.HtmlText)

            Atributo.ValorDefeito = mytextbox.HtmlText
            CellView.GridControl.FocusedView.PostEditor()
        End Sub

        Friend Sub EditRtfText(ByVal s2 As Object, ByVal e2 As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
            Dim mytextbox As New MyRichTextEditor With {.Dock = DockStyle.Fill, .ReadOnly = SoLeitura}

            mytextbox.RtfText = Atributo.ValorDefeitoRtf
            ' The cell's in-edit text replaces the editor content only when it differs from the
            ' stored RTF's text, so unchanged text keeps its formatting.
            If CellView.IsEditing Then
                Dim currentText = CType(CellView.EditingValue, String)
                If currentText <> mytextbox.Text Then mytextbox.Text = currentText
            End If

            FormatRitchEditor(mytextbox)
            AbrePopUpComTexto(mytextbox)

            ' The edited column gets plain text. The RTF goes to NomeColunaRtf only when one is
            ' named, while the attribute keeps both.
            CellView.SetRowCellValue(CellView.FocusedRowHandle, e.Column.FieldName, mytextbox.Text)
            If Not String.IsNullOrEmpty(NomeColunaRtf) Then CellView.SetRowCellValue(CellView.FocusedRowHandle, NomeColunaRtf, mytextbox.RtfText)
            Atributo.ValorDefeito = mytextbox.Text
            Atributo.ValorDefeitoRtf = mytextbox.RtfText
            CellView.GridControl.FocusedView.PostEditor()
        End Sub

        Friend Sub OpenDocumentValue(ByVal s2 As Object, ByVal e2 As EventArgs)
            If Not String.IsNullOrEmpty(Atributo.ValorDefeito) Then
                ' A numeric value is treated as a document id. Any other value, or a numeric one
                ' with no Documentos, is passed to AbreDocumentoStorageService.
                If IsNumeric(Atributo.ValorDefeito) AndAlso Documentos IsNot Nothing Then
                    Documentos.OpenDocument(CType(Atributo.ValorDefeito, Integer))
                Else
                    AbreDocumentoStorageService(s2, Atributo.ValorDefeito)
                End If

            End If
        End Sub

        Friend Sub DocumentButtonClick(ByVal s2 As Object, ByVal e2 As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
            ' Button tags are 1 for a new document, 2 to attach, 3 to remove after confirmation,
            ' and 4 to edit in Office.
            Select Case e2.Button.Tag
                Case 1
                    If Documentos IsNot Nothing Then
                        Dim id = Documentos.NewDocument()
                        ' No id clears both the attribute and the cell.
                        If id.HasValue Then
                            Atributo.ValorDefeito = CType(id, String)
                        Else
                            Atributo.ValorDefeito = Nothing
                        End If
                        CellView.SetRowCellValue(CellView.FocusedRowHandle, e.Column.FieldName, Atributo.ValorDefeito)
                    End If
                Case 2
                    If Documentos IsNot Nothing Then
                        Dim id = Documentos.AttachDocument()
                        If id.HasValue Then
                            Atributo.ValorDefeito = CType(id, String)
                        Else
                            Atributo.ValorDefeito = Nothing
                        End If
                        CellView.SetRowCellValue(CellView.FocusedRowHandle, e.Column.FieldName, Atributo.ValorDefeito)
                    End If
                Case 3
                    If MessageController.Instance.ShowMessage(My.Resources.Errors.DesejaApagarODocumento, MessageController.enumIcon.Question) = DialogResult.Yes Then
                        ' Only the attribute's reference is cleared here.
                        Atributo.ValorDefeito = Nothing
                        CellView.SetRowCellValue(CellView.FocusedRowHandle, e.Column.FieldName, Atributo.ValorDefeito)
                    End If
                Case 4
                    If Documentos Is Nothing Then Exit Sub
                    Dim documentScope As New DefaultValueOfficeDocument
                    documentScope.ownerScope = Me
                    ' An empty value converts to 0 here, and a non-numeric value throws
                    ' InvalidCastException.
                    documentScope.filePath = Documentos.SaveDocumentTemp(CType(Atributo.ValorDefeito, Integer))
                    If Not String.IsNullOrEmpty(documentScope.filePath) Then
                        WaitFormController.Instance.ShowWaitForm()
                        Dim officeProcess As Process = CType(Lanletia.QuavaTia.OfficeTools.OfficeTools.AbreProcessoDocumentoOffice(documentScope.filePath), Process)
                        ' Exited is never raised unless this is set to True before the process
                        ' ends.
                        officeProcess.EnableRaisingEvents = True
                        ' The Exited handler updates the grid, so it is marshalled to the thread
                        ' of the editor that raised the click; without this it would run on a
                        ' thread-pool thread.
                        officeProcess.SynchronizingObject = CType(s2, Global.System.ComponentModel.ISynchronizeInvoke)
                        AddHandler officeProcess.Exited, AddressOf documentScope.DocumentProcessExited
                    Else
                        MessageController.Instance.ShowMessage("Ocorreu um erro ao tentar abrir o ficheiro.", MessageController.enumIcon.Error)

                    End If
            End Select
        End Sub

        Friend Sub DocumentCustomDisplayText(ByVal s2 As Object, ByVal e2 As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs)
            ' Only numeric ids with a helper get a looked-up display text; anything else keeps the
            ' default text.
            If Documentos IsNot Nothing AndAlso Atributo.ValorDefeito IsNot Nothing AndAlso IsNumeric(Atributo.ValorDefeito) Then
                e2.DisplayText = Documentos.LoadDocument(CType(Atributo.ValorDefeito, Integer))
            End If
        End Sub

        Friend Function CreateColumn(ByVal c As Global.System.Data.DataColumn) As RalraVan.CommonComponents.Extensions.Extensions.Column
            Return New Column With {
                .Caption = c.ColumnName,
                .FieldName = c.ColumnName,
                .ShowColumnHeaders = False,
                .ShowAutoFilterRow = True,
                .Width = CInt(400 / Atributo.Items().Columns.Count)
            }
        End Function

        Friend Sub PostEditor()
            CellView.GridControl.FocusedView.PostEditor()
        End Sub

        Friend Sub LookUpPopup(ByVal s2 As Object, ByVal e2 As EventArgs)
            Dim viewScope As New DefaultValueLookupPopup
            viewScope.ownerScope = Me
            viewScope.grdvFind = CType(s2, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View
            Dim layout As Lanletia.Shared.Libraries.LayoutManager.Layout
            If Atributo.Multiple Then
                Dim selectScope As New DefaultValueKeySelection
                selectScope.viewScope = viewScope
                selectScope.lookUpEdit = CType(s2, DevExpress.XtraEditors.SearchLookUpEdit)
                selectScope.viewScope.grdvFind.OptionsSelection.MultiSelect = True
                selectScope.viewScope.grdvFind.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
                If Atributo.ValoresDefeito IsNot Nothing AndAlso Atributo.ValoresDefeito.Count > 0 Then
                    ' Rechecks the rows whose key values were saved at the last close.
                    Atributo.ValoresDefeito.ForEach(AddressOf selectScope.SelectKeyValue)
                End If

                ' Walks the popup's control tree to the layout item named "lciClear". First()
                ' throws if the popup does not contain those controls.
                Dim controlItem = TryCast(CType(TryCast(s2, DevExpress.Utils.Win.IPopupControl).PopupWindow.Controls.OfType(Of DevExpress.XtraGrid.Editors.SearchEditLookUpPopup)().First().Controls.OfType(Of DevExpress.XtraLayout.LayoutControl)().First().Items.FindByName("lciClear"), DevExpress.XtraLayout.LayoutControlItem).Control, DevExpress.XtraEditors.SimpleButton)
                If controlItem IsNot Nothing Then
                    ' Clearing through the popup button must also empty ValoresDefeito, or the old
                    ' keys would be preselected again on the next open.
                    AddHandler controlItem.Click, AddressOf selectScope.viewScope.ClearSelection
                End If
            End If

            ' The saved column layout is reapplied on every open; LookUpCloseUp saves it on every
            ' close.
            layout = GetLayout(Conexao, UtilizadorId, Atributo, NomeModulo)
            If layout IsNot Nothing Then
                AplicarLayoutColunaCombo(viewScope.grdvFind, layout)
            End If
        End Sub

        Friend Sub LookUpCloseUp(ByVal s2 As Object, ByVal e2 As DevExpress.XtraEditors.Controls.CloseUpEventArgs)
            Dim viewScope As New DefaultValueLookupCloseUp
            viewScope.ownerScope = Me
            viewScope.grdvFind = CType(s2, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View

            Dim layout As New MemoryStream
            viewScope.grdvFind.SaveLayoutToStream(layout)
            SetLayout(Atributo, NomeModulo, layout)
            If Atributo.Multiple Then
                Dim valuesScope As New DefaultSelectedValuesCollector
                valuesScope.viewScope = viewScope
                ' Selected row handles are turned into SQLValueMember values, and the list
                ' replaces ValoresDefeito as a whole.
                Dim keys As List(Of Integer) = valuesScope.viewScope.grdvFind.GetSelectedRows().ToList()
                valuesScope.valores = New List(Of String)
                keys.ForEach(AddressOf valuesScope.AddSelectedValue)
                Atributo.ValoresDefeito = valuesScope.valores
            End If
        End Sub

        Friend Sub OpenDataTable(ByVal s2 As Object, ByVal e2 As EventArgs)
            Atributo.ValorDefeito = AbrirTabelaDados(Conexao, UtilizadorId, SoLeitura, NomeModulo, Atributo, Atributo.ValorDefeito)
            CellView.SetRowCellValue(CellView.FocusedRowHandle, e.Column.FieldName, Atributo.ValorDefeito)
        End Sub
    End Class

    Friend NotInheritable Class DefaultValueOfficeDocument
        Public filePath As String
        Public ownerScope As DefaultValueEditorState

        ''' <summary>
        ''' This runs after Office closes. The saved temp file is stored as a new document, and the
        ''' cell then points at the new id instead of the one that was opened. No returned id clears
        ''' the value and the cell.
        ''' </summary>
        Friend Sub DocumentProcessExited(ByVal ss As System.Diagnostics.Process, ByVal ee As EventArgs)
            ' Closes the wait form that was shown before Office was launched.
            WaitFormController.Instance.CloseWaitForm()
            Dim novoDocumentoId As Integer? = ownerScope.Documentos.NewDocumentWithFile(Path.GetFileName(filePath), File.ReadAllBytes(filePath))
            If (novoDocumentoId.HasValue) Then
                ownerScope.Atributo.ValorDefeito = CType(novoDocumentoId, String)
            Else
                ownerScope.Atributo.ValorDefeito = Nothing
            End If
            ownerScope.CellView.SetRowCellValue(ownerScope.CellView.FocusedRowHandle, ownerScope.e.Column.FieldName, ownerScope.Atributo.ValorDefeito)
        End Sub
    End Class

    Friend NotInheritable Class DefaultValueLookupPopup
        Public grdvFind As DevExpress.XtraGrid.Views.Grid.GridView
        Public ownerScope As DefaultValueEditorState

        Friend Sub ClearSelection()
            grdvFind.ClearSelection()
            ownerScope.Atributo.ValoresDefeito?.Clear()
        End Sub
    End Class

    Friend NotInheritable Class DefaultValueKeySelection
        Public lookUpEdit As DevExpress.XtraEditors.SearchLookUpEdit
        Public viewScope As DefaultValueLookupPopup

        Friend Sub SelectKeyValue(ByVal val As String)
            viewScope.grdvFind.SelectRow(lookUpEdit.Properties.GetIndexByKeyValue(val))
        End Sub
    End Class

    Friend NotInheritable Class DefaultSelectedValuesCollector
        Public valores As List(Of String)
        Public viewScope As DefaultValueLookupCloseUp

        Friend Sub AddSelectedValue(ByVal row As Integer)
            valores.Add(CType(CType(viewScope.grdvFind.GetRow(row), Global.System.Data.DataRowView)(viewScope.ownerScope.Atributo.SQLValueMember), String))
        End Sub
    End Class

    Friend NotInheritable Class DefaultValueLookupCloseUp
        Public grdvFind As DevExpress.XtraGrid.Views.Grid.GridView
        Public ownerScope As DefaultValueEditorState
    End Class

    Friend NotInheritable Class NewListValue
        Public Atributo As Lanletia.Shared.Libraries.Extensibility.Attribute

        Friend Sub ProcessNewValue(ByVal s2 As Object, ByVal e2 As DevExpress.XtraEditors.Controls.ProcessNewValueEventArgs)
            If Atributo.Items() IsNot Nothing Then
                Dim newRow As DataRow = Atributo.Items().NewRow()
                ' The typed text fills only the first column of the new item row.
                newRow(0) = e2.DisplayValue
                Atributo.Items().Rows.Add(newRow)
            End If
            ' Marks the new value as accepted. EditValue is set even when Items() is Nothing, so
            ' the cell keeps the typed text.
            e2.Handled = True
            CType(s2, DevExpress.XtraEditors.LookUpEdit).EditValue = e2.DisplayValue
        End Sub
    End Class

    Friend NotInheritable Class FormulaCalculation
        Public calculation As Lanletia.Shared.Libraries.Interfaces.IFormulaHelper
        Public interAttr As Lanletia.Shared.Libraries.Extensibility.Attribute
        Public interAttrValue As List(Of Lanletia.Shared.Libraries.Extensibility.AttributeValue)
        Public view As DevExpress.XtraGrid.Views.Grid.GridView

        Friend Sub CalculateFormula(ByVal s2 As Object, ByVal e2 As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
            'Preciso buscar a formula a calcular e passar todos os attributos do tipo atributo valor para montar a fórmula
            If (calculation IsNot Nothing) Then
                ' interAttr must be an AttributeValue, or this cast throws InvalidCastException.
                Dim value As Lanletia.Shared.Libraries.Extensibility.AttributeValue = CType(interAttr, Lanletia.Shared.Libraries.Extensibility.AttributeValue)
                Dim valuetoReturn As String = calculation.ExecutarFormula(value.FormulaResCalc, interAttrValue)
                view.SetRowCellValue(view.FocusedRowHandle, "Valor", valuetoReturn)
                value.Valor = valuetoReturn
                ' A calculated value is plain text, so any previous RTF is dropped to keep the two
                ' from disagreeing.
                value.ValorRtf = String.Empty
            End If
        End Sub
    End Class

    Friend NotInheritable Class SequenceCounter
        Public sequence As Integer

        Public Sub New(ByVal other As SequenceCounter)
            If other IsNot Nothing Then
                sequence = other.sequence
            End If
        End Sub

        ''' <summary>
        ''' Assigns and then advances the counter. Starting at 1 over three items gives 1, 2 and 3,
        ''' and leaves 4 for the next item.
        ''' </summary>
        Friend Sub SetSequence(ByVal seq As Lanletia.Shared.Libraries.Interfaces.ISequencia)
            seq.Sequencia = sequence
            sequence += 1
        End Sub
    End Class

    Friend NotInheritable Class SequenceDragDrop
        Public arrastoRecusado As Boolean
        Public view As DevExpress.XtraGrid.Views.Grid.GridView
        Public owner As Extensibility

        ''' <summary>
        ''' Only arrastoRecusado and view are copied; owner must be set before EndDragDrop runs.
        ''' </summary>
        Public Sub New(ByVal other As SequenceDragDrop)
            If other IsNot Nothing Then
                arrastoRecusado = other.arrastoRecusado
                view = other.view
            End If
        End Sub

        Friend Sub EndDragDrop(ByVal sender As Object, ByVal e As DevExpress.Utils.DragDrop.EndDragDropEventArgs)
            ' The flag is set by BeginDragDrop, so renumbering happens only after a drag that was
            ' allowed.
            If Not arrastoRecusado AndAlso owner.PermiteAlterarSequencia Then
                Dim rowHandle As Integer

                ' Every data row is renumbered from its on-screen position, 1-based. For example,
                ' with three rows, dragging handle 2 to the top gives visible index 0, so
                ' Sequencia 1, and the other two become 2 and 3.
                For rowHandle = 0 To view.DataRowCount - 1
                    Dim visualIndex = view.GetVisibleIndex(rowHandle)
                    CType(view.GetRow(rowHandle), Lanletia.Shared.Libraries.Interfaces.ISequencia).Sequencia = visualIndex + 1
                Next rowHandle
                view.RefreshData()

            End If
        End Sub

        Friend Sub BeginDragDrop(ByVal sender As Object, ByVal e As DevExpress.Utils.DragDrop.BeginDragDropEventArgs)
            ' With any sorted column the visible order follows the sort rather than the drop
            ' point, so dragging is refused. Setting the flag also stops EndDragDrop from
            ' renumbering.
            If view.SortedColumns.Any OrElse Not view.OptionsBehavior.Editable Then
                arrastoRecusado = True
                e.Cancel = True
            Else
                arrastoRecusado = False
            End If

        End Sub

        Friend Sub DragOver(ByVal sender As Object, ByVal e As DevExpress.Utils.DragDrop.DragOverEventArgs)

            ' Non-editable views keep the default drag feedback.
            If (view.OptionsBehavior.Editable) Then
                Dim args As DevExpress.XtraGrid.Views.Grid.DragOverGridEventArgs = DevExpress.XtraGrid.Views.Grid.DragOverGridEventArgs.GetDragOverGridEventArgs(e)

                e.InsertType = args.InsertType
                e.InsertIndicatorLocation = args.InsertIndicatorLocation
                e.Action = args.Action
                System.Windows.Forms.Cursor.Current = args.Cursor
                ' Tells the grid that the insert position and cursor have already been set from
                ' args.
                args.Handled = True
            End If
        End Sub
    End Class

#Region "GridDataRefresh"

    Friend NotInheritable Class GridDataRefresh(Of T)
        Public data As IList(Of T)
        Public owner As Extensibility

        Friend Sub RefreshGridData()
            ' BindingList wraps data without copying it, so grid edits change the same list. A
            ' null list leaves the grid empty.
            owner.grdExtensibility.DataSource = If(data Is Nothing, Nothing, New System.ComponentModel.BindingList(Of T)(data))
            owner.grdExtensibility.RefreshDataSource()
        End Sub

    End Class
#End Region

    Public Delegate Sub TrataFicheiroTemplateEventHandler(ByVal caminhoFicheiro As String)

End Class
End Namespace
