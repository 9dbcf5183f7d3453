' Supplies typed cell editors, a context menu and row styling for the attribute grid, and caches
' saved layouts per attribute and module. The time, number and date builders each create a
' DevExpress repository item, pick its mask from the attribute's FormatoResultado or a default,
' and hand it back through the grid's CustomRowCellEditEventArgs. The number editor can also
' compute its value through an IFormulaHelper. The popup menu handler builds check items whose Tag
' carries an ExtensibilityMenuColumnInfo, and every item routes to OnExtensibilityMenuItemClick,
' which dispatches on that operation to Controller, dialogs, the RTF viewer or formula
' recalculation. Layouts is a shared dictionary keyed by attribute code and module name, filled by
' GetLayout and SetLayout.
Imports System.IO
Imports RalraVan.CommonComponents.ComponentesVisuais
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Extensibility
Imports Lanletia.Shared.Libraries.LayoutManager
Imports Lanletia.Shared.Libraries.Interfaces

Namespace Extensibility
    Partial Public Class Extensibility
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Builds a time editor for one grid cell. FormatoResultado is used as the edit mask unless
        ''' it is empty or contains "time", in which case the standard short-time pattern "t" is
        ''' used.
        ''' </summary>
        Private Shared Sub TrataAtributoTipoTempo(ByVal attribute As Attribute, ByVal e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs, ByVal [readOnly] As Boolean)
            Dim repItemTime As New DevExpress.XtraEditors.Repository.RepositoryItemTimeEdit
            ' The mask also formats the text shown when the cell is not being edited, so display
            ' and input look the same.
            repItemTime.Mask.UseMaskAsDisplayFormat = True
            If Not String.IsNullOrEmpty(attribute.FormatoResultado) AndAlso Not attribute.FormatoResultado.Contains("time") Then
                repItemTime.Mask.EditMask = attribute.FormatoResultado
            Else
                repItemTime.Mask.EditMask = "t"
            End If
            repItemTime.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.DateTime
            e.RepositoryItem = repItemTime
            e.RepositoryItem.ReadOnly = [readOnly]
            ' Non-empty values that parse as dates are redrawn with the editor's own EditMask, so
            ' a value stored as text still shows in the chosen format. Values that do not parse
            ' keep the grid's default text.
            AddHandler repItemTime.CustomDisplayText, Sub(s2, e2)
                                                          If Not String.IsNullOrEmpty(e2.Value) Then
                                                              Dim tmpDateTime As Date = Date.MinValue
                                                              If Date.TryParse(e2.Value, tmpDateTime) Then
                                                                  e2.DisplayText = Date.Parse(tmpDateTime).ToString(DirectCast(s2, DevExpress.XtraEditors.Repository.RepositoryItemTimeEdit).Mask.EditMask)
                                                              End If
                                                          End If
                                                      End Sub
            ' Converts typed text to a Date before it is stored in the row. Text that cannot be
            ' parsed is passed on unchanged.
            AddHandler repItemTime.ParseEditValue, Sub(s2, e2)
                                                       If Not String.IsNullOrEmpty(e2.Value) Then
                                                           Dim tmpDateTime As Date = Date.MinValue
                                                           If Date.TryParse(e2.Value, tmpDateTime) Then
                                                               e2.Value = tmpDateTime
                                                           End If
                                                       End If
                                                   End Sub
        End Sub

        ''' <summary>
        ''' Builds a numeric editor for one cell. It adds a formula button when the attribute has a
        ''' calculation formula, and the button writes the computed value into the focused cell of
        ''' the given grid view.
        ''' </summary>
        Private Shared Sub TrataAtributoTipoNumero(ByVal attribute As Attribute, ByVal e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs, ByVal [readOnly] As Boolean, ByVal sender As DevExpress.XtraGrid.Views.Grid.GridView, ByVal formulasHelper As IFormulaHelper, ByVal atributosValores As List(Of AttributeValue))
            Dim repItem As New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
            ' Removes the default button, so the editor shows a button only when the formula glyph
            ' is added below.
            repItem.Buttons.Clear()
            repItem.Mask.UseMaskAsDisplayFormat = True
            ' A FormatoResultado containing "nnn" is treated like an empty one and falls back to
            ' the "F20" mask.
            If Not String.IsNullOrEmpty(attribute.FormatoResultado) AndAlso Not attribute.FormatoResultado.Contains("nnn") Then
                Dim tmpMask As New DevExpress.XtraEditors.Mask.MaskProperties With {
                    .MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric,
                    .EditMask = attribute.FormatoResultado
                }
                ' Assign copies the whole mask setup (type and pattern) from the temporary object
                ' in a single step.
                repItem.Mask.Assign(tmpMask)
                repItem.Mask.UseMaskAsDisplayFormat = True
            Else
                ' F20 is the .NET fixed-point format with 20 decimal places, so values keep their
                ' precision when no format is configured.
                repItem.Mask.EditMask = "F20"
                repItem.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
            End If
            If attribute.IDFormulaCalculo.HasValue Then
                Dim bt As New DevExpress.XtraEditors.Controls.EditorButton With {
                    .Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph
                }
                bt.ImageOptions.Image = UtilidadesImagem.GetDevExpressIcone("insertequationcaption", DevExpress.Utils.Design.ImageType.Colored, DevExpress.Utils.Design.ImageSize.Small16x16)
                ' The button is hidden in read-only mode, so it cannot be clicked there, and the
                ' editor is also marked read-only below.
                bt.Visible = If([readOnly] = True, False, True)
                bt.ToolTip = DictionaryController.Instance.GetDictionaryValue("Calcular fórmula")
                repItem.Buttons.Add(bt)
            End If
            ' The handler captures the helper, the attribute and the value list. It acts only on
            ' the glyph button and only when the attribute has both a formula id and formula text.
            AddHandler repItem.ButtonClick, Sub(s, e2)
                                                Dim HelperFormula As IFormulaHelper = formulasHelper

                                                If e2.Button.Kind <> DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph Then Exit Sub

                                                If attribute.IDFormulaCalculo Is Nothing Then Exit Sub

                                                If String.IsNullOrEmpty(attribute.FormulaResCalc) Then Exit Sub

                                                ' The formula is evaluated against atributosValores,
                                                ' the list captured when the editor was built, so a
                                                ' value computed by this button reflects that list's
                                                ' current contents.
                                                Dim tmpValor = HelperFormula.ExecutarFormula(attribute.FormulaResCalc, atributosValores)
                                                ' The result goes to the focused row and column of
                                                ' the view, which is the cell being edited while its
                                                ' button is pressed.
                                                sender.SetRowCellValue(sender.FocusedRowHandle, sender.FocusedColumn, tmpValor)
                                            End Sub
            e.RepositoryItem = repItem
            e.RepositoryItem.ReadOnly = [readOnly]
        End Sub

        ''' <summary>
        ''' Builds a date editor in the same way as the time editor. A FormatoResultado that is
        ''' empty or contains "date" falls back to the standard short-date pattern "d".
        ''' </summary>
        Private Shared Sub TrataAtributoTipoData(ByVal attribute As Attribute, ByVal e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs, ByVal [readOnly] As Boolean)

            Dim repItemData As New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
            repItemData.Mask.UseMaskAsDisplayFormat = True
            If Not String.IsNullOrEmpty(attribute.FormatoResultado) AndAlso Not attribute.FormatoResultado.Contains("date") Then
                repItemData.Mask.EditMask = attribute.FormatoResultado
            Else
                repItemData.Mask.EditMask = "d"
            End If
            repItemData.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.DateTime
            e.RepositoryItem = repItemData
            e.RepositoryItem.ReadOnly = [readOnly]
            ' Redraws parseable non-empty values with the editor's EditMask. Unparseable values
            ' keep their default display text.
            AddHandler repItemData.CustomDisplayText, Sub(s2, e2)
                                                          If Not String.IsNullOrEmpty(e2.Value) Then
                                                              Dim tmpDateTime As Date = Date.MinValue
                                                              If Date.TryParse(e2.Value, tmpDateTime) Then
                                                                  e2.DisplayText = Date.Parse(tmpDateTime).ToString(DirectCast(s2, DevExpress.XtraEditors.Repository.RepositoryItemDateEdit).Mask.EditMask)
                                                              End If
                                                          End If
                                                      End Sub
            ' Stores a Date instead of raw text whenever the entered text parses. Anything else is
            ' left as typed.
            AddHandler repItemData.ParseEditValue, Sub(s2, e2)
                                                       If Not String.IsNullOrEmpty(e2.Value) Then
                                                           Dim tmpDateTime As Date = Date.MinValue
                                                           If Date.TryParse(e2.Value, tmpDateTime) Then
                                                               e2.Value = tmpDateTime
                                                           End If
                                                       End If
                                                   End Sub
        End Sub

#Region "Histórico"
        ''' <summary>
        ''' Stores a layout for an attribute value, using the module name held by that value.
        ''' </summary>
        Public Shared Sub SetLayout(ByVal attribute As AttributeValue, ByVal memoryStream As MemoryStream)
            Extensibility.SetLayout(attribute, attribute.ModuleName, memoryStream)
        End Sub

        ''' <summary>
        ''' Caches a serialized layout under the key "CodAtributo_module". For example, code 12 in
        ''' module "Vendas" gives "12_Vendas". The entry is created when the key is missing or maps
        ''' to Nothing. Otherwise the existing Layout has its ID cleared before its bytes are
        ''' replaced.
        ''' </summary>
        Public Shared Sub SetLayout(ByVal attribute As Attribute, ByVal nomeModulo As String, ByVal memoryStream As MemoryStream)
            Dim [property] As String = String.Format("{0}_{1}", attribute.CodAtributo, nomeModulo)
            If Not Layouts.ContainsKey([property]) Then
                ' The new Layout takes its ModuleName from the class member ModuleName, while the
                ' key is built from the nomeModulo argument.
                Layouts.Add([property], New Layout With {
                                                .ModuleName = ModuleName,
                                                .Property = [property]
                                                       })
            ElseIf Layouts([property]) Is Nothing Then
                Layouts([property]) = New Layout With {
                    .ModuleName = ModuleName,
                    .Property = [property]
                }
            Else
                Layouts([property]).SetID(Nothing)
            End If
            ' ToArray copies the whole stream content whatever its current Position, so the caller
            ' does not need to rewind the stream.
            Layouts([property]).BinaryValue = memoryStream.ToArray()
        End Sub

        ''' <summary>
        ''' Reads the layout for an attribute value, using the value's own module name.
        ''' </summary>
        Public Shared Function GetLayout(ByVal connectionString As String, ByVal userId As Integer, ByVal attribute As AttributeValue) As Layout
            Return GetLayout(connectionString, userId, attribute, attribute.ModuleName)
        End Function

        ''' <summary>
        ''' Returns the cached layout for "CodAtributo_module" and queries LayoutManager only on the
        ''' first request for that key. When the store has none, Nothing is cached, so later calls
        ''' return Nothing without querying again until SetLayout fills the key.
        ''' </summary>
        Public Shared Function GetLayout(ByVal connectionString As String, ByVal userId As Integer, ByVal attribute As Attribute, ByVal nomeModulo As String) As Layout
            Dim [property] As String = String.Format("{0}_{1}", attribute.CodAtributo, nomeModulo)
            If Not Layouts.ContainsKey([property]) Then
                Dim tmpLayouts As New List(Of Layout)()
                tmpLayouts = LayoutManager.GetLayouts(connectionString, userId, New Layout.Filter With {
                                    .Property = [property],
                                    .ModuleName = ModuleName
                                                                                      })
                If tmpLayouts.Any Then
                    ' If several layouts match the filter, only the first one returned is kept.
                    Extensibility.Layouts.Add([property], tmpLayouts(0))
                Else
                    Extensibility.Layouts.Add([property], Nothing)
                End If
            End If
            Return Layouts([property])
        End Function

#End Region

#Region "Rich Editor"

        ''' <summary>
        ''' Sets the first section of the document to A5 paper and hides both rulers, so the
        ''' read-only RTF popup shows just the page. The document must have at least one section.
        ''' </summary>
        Private Shared Sub FormatRitchEditor(ByVal textEditor As MyRichTextEditor)
            Dim richEditControl As DevExpress.XtraRichEdit.RichEditControl = textEditor.MyObjRichTextEditor
            richEditControl.Document.Sections(0).Page.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
            richEditControl.Options.HorizontalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
            richEditControl.Options.VerticalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
        End Sub

#End Region

        ''' <summary>
        ''' Shows a hand cursor while the pointer is over a data row of an editable view, and the
        ''' default cursor elsewhere. Any exception is logged rather than raised, so a failure here
        ''' never interrupts mouse handling.
        ''' </summary>
        Private Sub grdViewExtensibility_MouseMove(sender As Object, e As MouseEventArgs) Handles grdViewExtensibility.MouseMove
            Try
                Dim tmpView As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
                If tmpView IsNot Nothing AndAlso
                tmpView.OptionsBehavior.Editable Then
                    If tmpView.CalcHitInfo(e.X, e.Y).InDataRow Then
                        tmpView.GridControl.Cursor = Cursors.Hand
                    Else
                        tmpView.GridControl.Cursor = Cursors.Default
                    End If
                End If
            Catch ex As Exception
                Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the grid's context menu everywhere except on column headers. Nothing is shown
        ''' until a Controller exists.
        ''' </summary>
        Private Sub grdViewExtensibility_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles grdViewExtensibility.PopupMenuShowing
            If Controller Is Nothing Then Return
            Dim view = DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            Dim hit As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = view.CalcHitInfo(e.Point)
            If Not hit.InColumn Then
                ' A fresh GridViewMenu is created and cleared, so none of the built-in grid
                ' commands appear and only the items added below remain.
                e.Menu = New DevExpress.XtraGrid.Menu.GridViewMenu(DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView))
                With e.Menu
                    .Items.Clear()
                    ' The attribute comes from the focused row, not from the row under the
                    ' pointer. The code below casts it to AttributeValue, so grid rows must be of
                    ' that type.
                    Dim myAtributo As Attribute = view.GetRow(view.FocusedRowHandle)
                    Dim hasLoadItemsMenu As Boolean = False
                    If hit.InRow AndAlso myAtributo IsNot Nothing Then
                        If Not myAtributo.Items Is Nothing Then
                            ' Attributes with item lists let the helper add its own entries first.
                            ' hasLoadItemsMenu then makes the following "add attributes" entry
                            ' start a new group, separating it from those entries.
                            _Helper.InitializeMenu(e.Menu)
                            hasLoadItemsMenu = True
                        End If
                    End If

                    ' When editable with adding allowed: a row gets add attribute, add group, load
                    ' fixed, history, and the RTF viewer when ValorRtf is not empty. Empty space
                    ' gets only the first three. When read-only with ShowHistory, only history and
                    ' the RTF viewer are offered, and only on a row.
                    If (Not [ReadOnly]) AndAlso AllowAddAttributes Then
                        If hit.InRow AndAlso myAtributo IsNot Nothing Then
                            .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.AddAttributes, Nothing, Me.txtImageCollection.Images(0), ExtensibilityMenuColumnInfo.enumOperation.AddAttribute, hasLoadItemsMenu))
                            .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.AddGroup, Nothing, Me.txtImageCollection.Images(0), ExtensibilityMenuColumnInfo.enumOperation.AddGroup, False))
                            .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.LoadFixed, Nothing, Me.txtImageCollection.Images(2), ExtensibilityMenuColumnInfo.enumOperation.LoadFixed, True))
                            .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.History, myAtributo, Me.txtImageCollection.Images(1), ExtensibilityMenuColumnInfo.enumOperation.History, True))
                            If Not String.IsNullOrEmpty(DirectCast(myAtributo, AttributeValue).ValorRtf) Then
                                .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.SeeRTF, myAtributo, Me.txtImageCollection.Images(3), ExtensibilityMenuColumnInfo.enumOperation.ViewRtf, True))
                            End If
                        ElseIf Not hit.InColumn Then
                            .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.AddAttributes, Nothing, Me.txtImageCollection.Images(0), ExtensibilityMenuColumnInfo.enumOperation.AddAttribute, False))
                            .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.AddGroup, Nothing, Me.txtImageCollection.Images(0), ExtensibilityMenuColumnInfo.enumOperation.AddGroup, False))
                            .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.LoadFixed, Nothing, Me.txtImageCollection.Images(2), ExtensibilityMenuColumnInfo.enumOperation.LoadFixed, True))
                        End If
                    ElseIf ShowHistory Then
                        If hit.InRow AndAlso myAtributo IsNot Nothing Then
                            .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.History, myAtributo, Me.txtImageCollection.Images(1), ExtensibilityMenuColumnInfo.enumOperation.History, False))
                            If Not String.IsNullOrEmpty(DirectCast(myAtributo, AttributeValue).ValorRtf) Then
                                .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.SeeRTF, myAtributo, Me.txtImageCollection.Images(3), ExtensibilityMenuColumnInfo.enumOperation.ViewRtf, True))
                            End If
                        End If
                    End If

                    ' Formula recalculation is offered on any row while editable. "Ver fórmula" is
                    ' added only for attributes that have a formula id.
                    If Not [ReadOnly] AndAlso hit.InRow AndAlso myAtributo IsNot Nothing Then
                        .Items.Add(CreateExtensibilityMenuItem("Recalcular todas as fórmulas", myAtributo, Me.txtImageCollection.Images("IconeRecalcularFormulas"), ExtensibilityMenuColumnInfo.enumOperation.RecalcularFormulas, True))
                    End If

                    If Not [ReadOnly] AndAlso hit.InRow AndAlso myAtributo IsNot Nothing AndAlso myAtributo.IDFormulaCalculo IsNot Nothing Then
                        .Items.Add(CreateExtensibilityMenuItem("Ver fórmula", myAtributo, Me.txtImageCollection.Images("IconeVerFormula"), ExtensibilityMenuColumnInfo.enumOperation.AnalisarFormula, False))
                    End If
                End With
            End If
        End Sub

        ''' <summary>
        ''' Creates an unchecked check item with a caption translated through DictionaryController.
        ''' The attribute and operation are stored in Tag, and every item uses the same click
        ''' handler, which reads that Tag to decide what to do.
        ''' </summary>
        Public Function CreateExtensibilityMenuItem(Caption As String, ByRef Attribute As Attribute, Image As Image, Operation As ExtensibilityMenuColumnInfo.enumOperation, BeginGroup As Boolean) As DevExpress.Utils.Menu.DXMenuCheckItem
            Return New DevExpress.Utils.Menu.DXMenuCheckItem(DictionaryController.Instance.GetDictionaryValue(Caption), False, Image, New EventHandler(AddressOf OnExtensibilityMenuItemClick)) With {
                                        .Tag = New ExtensibilityMenuColumnInfo(Attribute, Operation),
                                        .BeginGroup = BeginGroup
            }
        End Function

        ''' <summary>
        ''' Dispatches a clicked menu item according to the operation stored in its Tag. Items whose
        ''' Tag is not an ExtensibilityMenuColumnInfo do nothing.
        ''' </summary>
        Public Sub OnExtensibilityMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim info As ExtensibilityMenuColumnInfo = DirectCast(DirectCast(sender, DevExpress.Utils.Menu.DXMenuCheckItem).Tag, ExtensibilityMenuColumnInfo)
            If info IsNot Nothing Then
                Select Case info.Operation
                    Case ExtensibilityMenuColumnInfo.enumOperation.AddAttribute
                        ' Opens the selection dialog with Controller.AttributesForAdd and passes
                        ' the chosen attributes back only when the result is OK and a selection
                        ' exists. The Using block disposes the form afterwards.
                        Using frm As New AddAttributes() With {
                                .Attributes = Controller.AttributesForAdd
                            }
                            Select Case frm.ShowDialog()
                                Case Windows.Forms.DialogResult.OK
                                    If Not frm.SelectedAttributes Is Nothing Then
                                        Controller.AddAttributes(frm.SelectedAttributes)
                                    End If
                            End Select
                        End Using
                    Case ExtensibilityMenuColumnInfo.enumOperation.AddGroup
                        ' Same pattern for groups. Controller.AddGroup runs only on OK with a
                        ' non-null group.
                        Using frm As New AddGroup() With {
                                .Groups = Controller.Groups
                            }
                            Select Case frm.ShowDialog()
                                Case Windows.Forms.DialogResult.OK
                                    If Not frm.Group Is Nothing Then
                                        Controller.AddGroup(frm.Group)
                                    End If
                            End Select
                        End Using
                    Case ExtensibilityMenuColumnInfo.enumOperation.History
                        ' History is loaded into Controller for this attribute's code and key
                        ' before the form is initialized from Controller, so the form finds the
                        ' data already loaded. The attribute must be an AttributeValue.
                        Using frmHistory As New History()
                            Controller.LoadHistory(info.Attribute.CodAtributo, DirectCast(info.Attribute, AttributeValue).Key)
                            frmHistory.Initialize(Controller)
                            frmHistory.ShowDialog()
                        End Using
                    Case ExtensibilityMenuColumnInfo.enumOperation.ViewRtf
                        ' Shows the stored RTF in a read-only editor that fills its container,
                        ' formatted by FormatRitchEditor and opened through AbrePopUpComTexto.
                        Dim myAtributo As AttributeValue = info.Attribute
                        Dim textEditor As New MyRichTextEditor With {
                            .Dock = DockStyle.Fill,
                            .ReadOnly = True,
                            .RtfText = myAtributo.ValorRtf
                        }
                        FormatRitchEditor(textEditor)
                        AbrePopUpComTexto(textEditor)
                    Case ExtensibilityMenuColumnInfo.enumOperation.LoadFixed
                        Controller.LoadFixed()
                    Case ExtensibilityMenuColumnInfo.enumOperation.Reload
                        ' Asks the attribute stored on the item to reload its items.
                        info.Attribute.ReloadItems()
                    Case ExtensibilityMenuColumnInfo.enumOperation.RecalcularFormulas
                        RecalcularFormulas()
                    Case ExtensibilityMenuColumnInfo.enumOperation.AnalisarFormula
                        VerFormula(info.Attribute.FormulaResCalc, Controller.Attributes)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Shows the formula through FormulaHelper when the text is not empty. The attributes
        ''' argument is not passed on.
        ''' </summary>
        Private Sub VerFormula(ByVal formulaResCalc As String, ByVal attributes As List(Of AttributeValue))
            If Not String.IsNullOrEmpty(formulaResCalc) Then FormulaHelper.VerFormula(formulaResCalc)
        End Sub

        ''' <summary>
        ''' Recomputes every attribute that has both a formula id and formula text, evaluating each
        ''' against Controller.Attributes. Nothing happens when no FormulaHelper is set.
        ''' </summary>
        Private Sub RecalcularFormulas()

            If FormulaHelper IsNot Nothing Then
                For Each item In Controller.Attributes
                    If item.IDFormulaCalculo IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.FormulaResCalc) Then
                        item.Valor = FormulaHelper.ExecutarFormula(item.FormulaResCalc, Controller.Attributes)
                        ' Clearing ValorRtf stops the RTF viewer from offering or showing text
                        ' that no longer matches the recomputed value.
                        item.ValorRtf = String.Empty
                        ' The grid is refreshed after each recomputed attribute, so new values
                        ' appear as the loop runs.
                        Me.grdExtensibility.RefreshDataSource()
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Colors separator rows and marks the value cell of rows in error. It casts each row to
        ''' AttributeValue and skips rows that return Nothing.
        ''' </summary>
        Private Sub grdViewExtensibility_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles grdViewExtensibility.RowCellStyle

            Dim atributo As AttributeValue = DirectCast(Me.grdViewExtensibility.GetRow(e.RowHandle), AttributeValue)

            If atributo IsNot Nothing Then
                If atributo.Type = Attribute.enumType.Separator Then
                    ' Separator rows get a light tint on every cell, and their Descricao cell is
                    ' drawn bold in the same font family and size.
                    e.Appearance.BackColor = Drawing.ColorTranslator.FromHtml("#E2EAFD")

                    If e.Column.FieldName = "Descricao" Then
                        e.Appearance.Font = New Drawing.Font(e.Appearance.Font.FontFamily, e.Appearance.Font.Size, FontStyle.Bold)
                    End If
                ElseIf e.Column.FieldName = "Valor" AndAlso atributo.HasError Then
                    e.Appearance.BackColor = Color.Transparent
                    e.Appearance.BackColor2 = Drawing.ColorTranslator.FromHtml("#E3DAEB")
                End If
            End If

        End Sub

    End Class
End Namespace
