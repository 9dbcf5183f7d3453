' Hosts a grid that lists a controller's AttributeValue rows and gives the Valor column editors,
' display text and icons that depend on each attribute's type. Initialize or ConfiguraController
' must run first. It stores the controller and subscribes to its PropertyChanged, so an
' "Attributes" change rebinds the grid. It also activates saved grid layouts and creates optional
' document, InqueritoHelper and formula helpers, which are then passed to DrawCell for every Valor
' editor. Grid events read the row's attribute and the shared Controller, and each returns early
' while Controller is Nothing. Toolbar clicks act on the focused row, and editing a value can run
' SQL validation and then reloads every row.
Imports Microsoft.Win32
Imports RalraVan.CommonComponents.Extensions.Extensions
Imports RalraVan.CommonComponents.ComponentesVisuais
Imports RalraVan.CommonComponents.Extensibility
Imports Lanletia.Shared.Libraries.Extensibility
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries.LayoutManager
Imports Lanletia.Shared.Libraries
Imports DevExpress.XtraRichEdit
Imports Lanletia.GalveTor.QMS
Imports RalraVan.CommonComponents.Interfaces
Imports Lanletia.Shared.Libraries.Interfaces
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.Resources
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.DragDrop
Imports DevExpress.Utils.Behaviors
Imports DevExpress.XtraGrid.Columns
Imports Lanletia.QuavaTia.Imagens

Namespace Extensibility
Partial Public Class Extensibility
    Inherits UserControl

#Region "Variaveis"

    ''' <summary>
    ''' Read only by the Delete-key handler through AllowDelete; it defaults to False, so deleting
    ''' rows must be turned on explicitly.
    ''' </summary>
    Private _AllowDelete As Boolean

#End Region

#Region "Properties"


#Region "Métodos Privados"


#End Region

#End Region

    ''' <summary>
    ''' Sets up drag and drop on the given view through the BehaviorManager's DragDropBehavior, so
    ''' the view must already have that behavior attached.
    ''' </summary>
    Private Sub AtivarDragDrop(grelha As GridView, manager As BehaviorManager)
        Dim behavior As DragDropBehavior = manager.GetBehavior(Of DragDropBehavior)(grelha)
        ' Shared by the three handlers below through the closure: BeginDragDrop sets it,
        ' EndDragDrop clears it after a failed drop, and DragOver copies it into e.AllowDrop.
        Dim allowDrop = False

        AddHandler behavior.EndDragDrop, Sub(s As Object, e As EndDragDropEventArgs)
                                             If e.State = DragDropState.Failed Then
                                                 allowDrop = False
                                             End If
                                         End Sub
        AddHandler behavior.BeginDragDrop, Sub(s As Object, e As BeginDragDropEventArgs)
                                               ' A drag is accepted only when its allowable actions
                                               ' are exactly Move or exactly Copy; a combined value
                                               ' such as Move Or Copy equals neither and is
                                               ' refused.
                                               allowDrop = e.AllowableActions = DragDropActions.Move OrElse e.AllowableActions = DragDropActions.Copy
                                               If Not allowDrop Then Return

                                               allowDrop = True
                                           End Sub
        AddHandler behavior.DragOver, Sub(s As Object, e As DragDropEventArgs) e.AllowDrop = allowDrop


    End Sub
    ''' <summary>
    ''' Adds the column through the shared extension, then looks it up by FieldName, so the returned
    ''' GridColumn is whatever the view holds under that field name.
    ''' </summary>
    Public Function AddColumn(column As Column) As GridColumn
        Extensions.AddColumn(grdViewExtensibility, column)
        Return grdViewExtensibility.Columns(column.FieldName)
    End Function

#Region "Métodos Públicos"

    ''' <summary>
    ''' The IList is converted to IList(Of AttributeValue) when it is passed on, so its items must
    ''' be AttributeValue.
    ''' </summary>
    Public WriteOnly Property DataSource As IList
        Set(value As IList)
            AtribuiDataSource(Of AttributeValue)(value)
        End Set
    End Property

    Public Sub AtribuiDataSource(Of T)(valor As IList(Of T))
        ' May be reached from another thread, for example through the controller's
        ' PropertyChanged. The call is then posted to the UI thread with BeginInvoke and returns
        ' before the grid is rebound.
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() AtribuiDataSource(valor))
        Else
            ' A Nothing list clears the grid; otherwise the list is wrapped in a BindingList so
            ' the grid receives list change notifications.
            grdExtensibility.DataSource = If(valor Is Nothing, Nothing, New BindingList(Of T)(valor))
            grdExtensibility.RefreshDataSource()
        End If
    End Sub


    Property ShowFindPanel As Boolean
        Set(value As Boolean)
            Me.grdExtensibility.ShowFindPanel = value
        End Set
        Get
            Return Me.grdExtensibility.ShowFindPanel
        End Get
    End Property

    Property AllowSummaries As Boolean
        Set(Value As Boolean)
            Me.grdExtensibility.AllowSummaries = Value
        End Set
        Get
            Return Me.grdExtensibility.AllowSummaries
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property AllowDelete() As Boolean
        Get
            Return _AllowDelete
        End Get
        Set(ByVal value As Boolean)
            _AllowDelete = value
        End Set
    End Property

    ''' <summary>
    ''' Assumes the view has a column with FieldName "Order". Hiding it also removes it from the
    ''' expression editor and the customization form, so users cannot bring it back; the getter
    ''' reports only Visible.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ColunaOrdemVisivel() As Boolean
        Get
            Return grdViewExtensibility.Columns("Order").Visible
        End Get
        Set(ByVal value As Boolean)
            grdViewExtensibility.Columns("Order").Visible = value
            grdViewExtensibility.Columns("Order").OptionsColumn.ShowInExpressionEditor = value
            grdViewExtensibility.Columns("Order").OptionsColumn.ShowInCustomizationForm = value
        End Set
    End Property


    ''' <summary>
    ''' Controls only whether the "Sequencia" column can be edited; that column must exist in the
    ''' view.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property PermiteAlterarSequencia() As Boolean
        Get
            Return grdViewExtensibility.Columns("Sequencia").OptionsColumn.AllowEdit
        End Get
        Set(ByVal value As Boolean)
            grdViewExtensibility.Columns("Sequencia").OptionsColumn.AllowEdit = value
        End Set
    End Property

    Public Overloads Sub ActivateLayoutManager(conexao As String, idModulo As Integer, parEntrada As String, idUtilizador As Integer)
        ' Builds the layout entry id from the module and the optional entry parameter: idModulo 12
        ' with parEntrada "A" gives "12_A", and an empty parEntrada gives "12".
        ActivateLayoutManager(conexao, If(Not String.IsNullOrEmpty(parEntrada), $"{idModulo}_{parEntrada}", idModulo.ToString), idUtilizador)
    End Sub

    Public Overloads Sub ActivateLayoutManager(ConnectionString As String, EntryId As String, UserId As Integer)
        Me.grdExtensibility.AtivaConfiguracaoLayouts(ConnectionString, EntryId, "", UserId)
    End Sub

    Public Overloads Sub Initialize(controller As ExtensibilityController)
        Initialize(controller, Nothing)
    End Sub


    ''' <summary>
    ''' May be called again with another controller, because the old controller's PropertyChanged
    ''' handler is detached first. Passing Nothing clears Controller and the column info and stops
    ''' before layouts and helpers are touched.
    ''' </summary>
    Public Overloads Sub Initialize(controller As ExtensibilityController, informacoesColunas As List(Of InformacaoColuna))
        If Me.Controller IsNot Nothing Then
            RemoveHandler Me.Controller.PropertyChanged, AddressOf OnPropertyChanged
        End If
        Me.Controller = controller
        Me.InformacoesColunas = informacoesColunas

        If controller Is Nothing Then
            Exit Sub
        End If
        ' Grid layouts are keyed by the controller's ModuleName and UserId.
        grdExtensibility.AtivaConfiguracaoLayouts(controller.ConnectionString, controller.ModuleName, "", controller.UserId)
        ' ConfiguraController detaches and then reattaches OnPropertyChanged on this controller.
        ' Re-initializing with the same instance therefore still leaves exactly one subscription,
        ' and the call binds the current Attributes.
        ConfiguraController(Me.Controller)

        ' Each helper is created by class and assembly name inside its own Try, so one failure
        ' does not stop the others. Any helper that fails stays Nothing and its Initialize call
        ' below is skipped.
        Try
            DocumentHelper = New Lanletia.GalveTor.Shared.Libraries.Factory(Of IDocumentHelper) With {.Class = "Lanletia.QuavaTia.Documents.Modules.DocumentHelper",
                                        .Assembly = "Lanletia.QuavaTia.Documents.Modules"}.CreateIntance()
        Catch ex As Exception
            'Modulo não encontrado
        End Try
        Try
            InqueritoHelper = New Lanletia.GalveTor.Shared.Libraries.Factory(Of IInqueritoHelper) With {.Class = "Lanletia.GalveTor.QMS.Modules.InqueritoHelper",
                                        .Assembly = "Lanletia.GalveTor.QMS.Modules"}.CreateIntance()
        Catch ex As Exception
            'Modulo não encontrado
        End Try
        Try
            Me.FormulaHelper = ObterFormulaHelper()
        Catch ex As Exception
            'Modulo não encontrado
        End Try

        ' Each helper that was created gets the controller's connection and user before DrawCell
        ' uses it.
        If Not DocumentHelper Is Nothing Then
            DocumentHelper.Initialize(controller.ConnectionString, controller.EmployeeId, controller.UserId, controller.IdPastaDefault)
        End If
        If Not InqueritoHelper Is Nothing Then
            InqueritoHelper.Inicia(controller.ConnectionString, controller.ModuleName, controller.UserId)
        End If

        If Not FormulaHelper Is Nothing Then
            FormulaHelper.Initialize(controller.ConnectionString, controller.UserId, controller.SeparadorDecimal, controller.FuncaoObterElementosFormulasAdicionais, controller.FuncaoObterParametrosAmbSql)
        End If

        ' Toolbar operations act on the focused row. The handler is attached once, however often
        ' Initialize runs.
        RemoveHandler _Helper.ItemClickEvent, AddressOf OnHelperItemClick
        AddHandler _Helper.ItemClickEvent, AddressOf OnHelperItemClick
    End Sub

    ''' <summary>
    ''' Raised by _Helper's ItemClickEvent; operations other than the three handled here are
    ''' ignored.
    ''' </summary>
    Private Sub OnHelperItemClick(operation As MenuHelper.enumOperation)
        ' With no row focused there is no attribute to act on.
        Dim atributo As AttributeValue = GetSelectedAttribute
        If atributo Is Nothing Then Exit Sub
        Select Case operation
            Case MenuHelper.enumOperation.SaveLayout
                SaveLayoutAttribute(atributo)
            Case MenuHelper.enumOperation.ClearLayout
                ClearLayoutAttribute(atributo)
            Case MenuHelper.enumOperation.Refresh
                RefreshAttributeDataSource(atributo)
        End Select
    End Sub

    ''' <summary>
    ''' Pair with EsconderLoadingGrelha around long loads, because the panel stays up until it is
    ''' hidden.
    ''' </summary>
    Public Sub MostrarLoadingGrelha()
        Me.grdViewExtensibility.ShowLoadingPanel()
    End Sub

    Public Sub EsconderLoadingGrelha()
        Me.grdViewExtensibility.HideLoadingPanel()
    End Sub

#Region "Métodos Privados"


#End Region

#End Region


#Region "Eventos"

#End Region
    ''' <summary>
    ''' Moves the PropertyChanged subscription to the given controller and rebinds before
    ''' subscribing. Passing Nothing only detaches the current handler and leaves Controller as it
    ''' was, so later attribute changes no longer refresh the grid.
    ''' </summary>
    Public Sub ConfiguraController(controller As ExtensibilityController)
        If Me.Controller IsNot Nothing Then
            RemoveHandler Me.Controller.PropertyChanged, AddressOf OnPropertyChanged
        End If
        If controller IsNot Nothing Then
            Me.Controller = controller
            RefreshDataSource()
            AddHandler Me.Controller.PropertyChanged, AddressOf OnPropertyChanged
        End If
    End Sub

    Private Sub OnPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

        ' Only a change of the Attributes property rebinds the grid; every other property name is
        ' ignored.
        Select Case e.PropertyName
            Case "Attributes"
                RefreshDataSource()
        End Select
    End Sub

#Region "Métodos"

#Region "Métodos Privados"

#Region "Toolbar"

    ''' <summary>
    ''' Reloads the items of the focused attribute only, whereas editing a value reloads every row.
    ''' </summary>
    Private Sub RefreshAttributeDataSource(atributo As AttributeValue)
        Call atributo.ReloadItems()
    End Sub
#Region "Layouts"

    Private Sub ClearLayoutAttribute(atributo As AttributeValue)
        ClearLayoutAttribute(atributo, atributo.ModuleName)
    End Sub

    ''' <summary>
    ''' Layouts are keyed by attribute code and module name, e.g. CodAtributo 7 in module "Stock"
    ''' gives "7_Stock". Nothing happens when no layout is stored under that key.
    ''' </summary>
    Private Sub ClearLayoutAttribute(atributo As Attribute, nomeModulo As String)
        Dim layoutKey As String = $"{atributo.CodAtributo}_{nomeModulo}"
        Try
            If Layouts.ContainsKey(layoutKey) Then
                ' Without a connection string the method returns silently and the cached entry is
                ' kept.
                If String.IsNullOrEmpty(Controller.ConnectionString) Then Return
                DeleteLayout(Controller.ConnectionString, Controller.UserId, Layouts.Item(layoutKey))
                ' The entry is removed only after DeleteLayout returns, so a delete that throws
                ' leaves it cached and shows the error.
                Layouts.Remove(layoutKey)
                MessageController.Instance.ShowMessage(My.Resources.Errors.LocalMsgClearLayout, MessageController.enumIcon.Success)
            End If
        Catch ex As Exception
            MessageController.Instance.ShowMessage(New BError(ex))
        End Try
    End Sub


    Private Sub SaveLayoutAttribute(atributo As AttributeValue)
        SaveLayoutAttribute(atributo, atributo.ModuleName)
    End Sub

    ''' <summary>
    ''' Uses the same key format as clearing but has no ContainsKey check. Any exception from the
    ''' lookup or from LayoutManager.SetLayout is caught and shown as a BError instead of
    ''' propagating.
    ''' </summary>
    Private Sub SaveLayoutAttribute(atributo As Attribute, nomeModulo As String)
        Dim layoutKey As String = $"{atributo.CodAtributo}_{nomeModulo}"
        Try
            If String.IsNullOrEmpty(Controller.ConnectionString) Then Return
            LayoutManager.SetLayout(Controller.ConnectionString, Controller.UserId, Layouts.Item(layoutKey))
            MessageController.Instance.ShowMessage(My.Resources.Errors.LocalMsgSaveLayout, MessageController.enumIcon.Success)
        Catch ex As Exception
            MessageController.Instance.ShowMessage(New BError(ex))
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns Nothing when no row is focused, which OnHelperItemClick checks before dispatching.
    ''' </summary>
    Private Function GetSelectedAttribute() As AttributeValue
        Return grdViewExtensibility.GetFocusedRow()
    End Function

#End Region

    Public Sub RefreshDataSource()
        ' With no controller the null-conditional yields Nothing, which clears the grid.
        AtribuiDataSource(Of AttributeValue)(Me.Controller?.Attributes)
    End Sub

#End Region

#End Region

#Region "Eventos Privados"

    Private Sub grdViewExtensibility_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles grdViewExtensibility.CustomColumnDisplayText
        If Me.Controller Is Nothing Then Exit Sub

        Dim grid = DirectCast(sender, GridView)
        ' Display-text events report a data-source position, so that index is mapped to a row
        ' handle before the row is read.
        Dim atributo As AttributeValue = grid.GetRow(grid.GetRowHandle(e.ListSourceRowIndex))

        If atributo Is Nothing Then Exit Sub

        ' Only Valor gets custom text; other columns keep the grid's default display text.
        Select Case e.Column.FieldName
            Case "Valor"
                DrawCellText(atributo, DirectCast(sender, GridView), e)

        End Select
    End Sub

    ''' <summary>
    ''' The same DrawCell call is made here and in CustomRowCellEdit, so the editor used while
    ''' editing matches the one used for display. The cell is read-only when the attribute is
    ''' read-only or the whole control is.
    ''' </summary>
    Private Sub grdViewExtensibility_CustomRowCellEditForEditing(sender As Object, e As CustomRowCellEditEventArgs) Handles grdViewExtensibility.CustomRowCellEditForEditing
        If Me.Controller Is Nothing Then Exit Sub

        If e.Column.FieldName <> "Valor" Then Exit Sub
        Dim atributo As AttributeValue = grdViewExtensibility.GetRow(e.RowHandle)
        If atributo Is Nothing Then Exit Sub
        DrawCell(atributo, DirectCast(sender, GridView), e, atributo.IsReadOnly OrElse _ReadOnly, AllowHtmlEdit, DocumentHelper, InqueritoHelper, Controller.ConnectionString, Controller.UserId, Controller.ModuleName, Controller.AtributosSql, FormulaHelper, Controller.Attributes)

    End Sub

    Private Sub grdViewExtensibility_CustomRowCellEdit(sender As Object, e As CustomRowCellEditEventArgs) Handles grdViewExtensibility.CustomRowCellEdit
        If Me.Controller Is Nothing Then Exit Sub

        If e.Column.FieldName <> "Valor" Then Exit Sub

        Dim atributo As AttributeValue = grdViewExtensibility.GetRow(e.RowHandle)
        If atributo Is Nothing Then Exit Sub
        DrawCell(atributo, DirectCast(sender, GridView), e, atributo.IsReadOnly OrElse _ReadOnly, AllowHtmlEdit, DocumentHelper, InqueritoHelper, Controller.ConnectionString, Controller.UserId, Controller.ModuleName, Controller.AtributosSql, FormulaHelper, Controller.Attributes)

    End Sub

    Private Sub grdViewExtensibility_KeyUp(sender As Object, e As KeyEventArgs) Handles grdViewExtensibility.KeyUp
        If Me.Controller Is Nothing Then Exit Sub

        ' Deleting needs AllowDelete, the grid's AllowUpdate and the Delete key together; if any
        ' is missing the handler returns before asking the user.
        If Not AllowDelete OrElse Not grdExtensibility.AllowUpdate OrElse e.KeyCode <> Keys.Delete Then Exit Sub
        If MessageController.Instance.ShowMessage(My.Resources.Errors.DeleteAttributeQuestion, MessageController.enumIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Me.grdViewExtensibility.DeleteSelectedRows()
            ' Rebinds to a new BindingList over Controller.Attributes so the grid shows the list
            ' as it stands after the deletion.
            grdExtensibility.DataSource = New BindingList(Of AttributeValue)(Controller.Attributes)
            grdExtensibility.RefreshDataSource()
        End If
    End Sub

    Private Sub grdViewExtensibility_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles grdViewExtensibility.CellValueChanged
        If Me.Controller Is Nothing Then Exit Sub

        Dim grid = DirectCast(sender, GridView)

        ' The row is used without a Nothing check, so this handler expects e.RowHandle to point at
        ' a data row.
        Dim atributo As AttributeValue = grdViewExtensibility.GetRow(e.RowHandle)

        Select Case e.Column.FieldName
            Case "Valor"
                Select Case atributo.Type
                    Case Attribute.enumType.Html
                        ' ConversorRtf works as a converter here: the plain text goes in and
                        ' its RTF is written to both the row cell and the attribute.
                        ConversorRtf.Text = CStr(e.Value)
                        grid.SetRowCellValue(grid.FocusedRowHandle, "ValorRTF", ConversorRtf.RtfText)
                        atributo.ValorRtf = ConversorRtf.RtfText
                    Case Else
                        'Quando se faz undo nao remove string
                        ConversorRtf.Text = CStr(e.Value)
                        ' For types other than HTML, the raw value is copied to ValorRTF
                        ' unchanged, and ConversorRtf still receives the text.
                        grid.SetRowCellValue(grid.FocusedRowHandle, "ValorRTF", e.Value)
                End Select
                ' In read-only mode the ValorRTF copy above is still kept up to date, but
                ' validation and the formula reload are skipped.
                If [ReadOnly] Then Exit Sub
                ' Validation runs only when the value actually changed and the attribute has a
                ' validation query. A failed validation is shown, but the new value is not
                ' reverted.
                If e.OldValue <> e.Value AndAlso Not String.IsNullOrEmpty(atributo.SQLValida) Then
                    'Valida o Valor
                    Dim erroValidacao As BError = ExecutaSqlValida(Controller.ConnectionString, atributo)
                    If erroValidacao.HasErrors() Then
                        MessageController.Instance.ShowMessage(erroValidacao)
                    End If
                End If
                If [ReadOnly] Then Exit Sub

                'Actualizar as fórmulas
                For i As Integer = 0 To grdViewExtensibility.RowCount - 1
                    ' Every row is reloaded because any attribute's formula may reference the
                    ' edited one; i is used directly as a row handle from 0 to RowCount - 1.
                    Dim at As AttributeValue = grdViewExtensibility.GetRow(i)
                    at.ReloadItems()
                Next
        End Select
    End Sub


    Private Sub grdViewExtensibility_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles grdViewExtensibility.CustomDrawCell
        If Me.Controller Is Nothing Then Exit Sub

        Dim atributo As AttributeValue = grdViewExtensibility.GetRow(e.RowHandle)
        If atributo Is Nothing Then Exit Sub
        If e.Column.FieldName = "Descricao" Then
            If atributo.Type <> Attribute.enumType.Separator Then
                ' Descriptions of rows that are not separators are indented by three spaces, so
                ' separator rows sit further left.
                e.DisplayText = "   " & e.CellValue

                ' Attributes referenced by any formula show the formula icon and a translated
                ' tooltip through the cell's error-icon slot.
                If VerificarSeAtributoPertenceAFormula(atributo.CodAtributo) Then
                    Dim bView = DirectCast(e.Cell, GridCellInfo)
                    If bView IsNot Nothing Then
                        bView.ViewInfo.ErrorIconText = DictionaryController.Instance.GetDictionaryValue("Este campo adicional pertence a uma fórmula")
                        bView.ViewInfo.ErrorIcon = txtImageCollection.Images("IconeVariavelFormula")
                        bView.ViewInfo.ShowErrorIcon = True
                    End If
                End If
            End If
        End If

        If e.Column.FieldName = "Valor" Then
            Select Case atributo.Type
                Case Attribute.enumType.Date, Attribute.enumType.[Date]
                    ' An empty or unparsable value leaves b at the default Date, and that default
                    ' is what the cell then draws.
                    Dim b As Date? = New Date
                    Try
                        Date.TryParse(e.CellValue, b)
                    Catch ex As Exception
                    End Try
                    e.CellValue = b
                Case Attribute.enumType.HTML
                    ' HTML content is never drawn in the cell; any non-empty value shows as "...".
                    If IsNothing(e.CellValue) OrElse String.IsNullOrEmpty(e.CellValue) Then
                        e.DisplayText = String.Empty
                    Else
                        e.DisplayText = "..."
                    End If
            End Select


            ' Column information passed to Initialize can add an icon and a message to the Valor
            ' cell; only the first entry whose IDAtributo matches the attribute code is used.
            If InformacoesColunas IsNot Nothing AndAlso InformacoesColunas.Any Then
                Dim informacaoColuna = InformacoesColunas.FirstOrDefault(Function(i) i.IDAtributo = atributo.CodAtributo)
                Dim bView = DirectCast(e.Cell, GridCellInfo)
                If informacaoColuna IsNot Nothing AndAlso bView IsNot Nothing Then
                    bView.ViewInfo.ErrorIconText = informacaoColuna.MensagemErro
                    bView.ViewInfo.ErrorIcon = UtilidadesImagem.GetDevExpressIcone(informacaoColuna.NomeIcon)
                    bView.ViewInfo.ShowErrorIcon = True
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches every attribute's FormulaResCalc for the code wrapped in # signs, e.g. code 15
    ''' looks for "#15#", so "#150#" does not count. It runs for each drawn Descricao cell and needs
    ''' Controller.Attributes to be non-Nothing.
    ''' </summary>
    Private Function VerificarSeAtributoPertenceAFormula(codAtributo As Int32) As Boolean
        Return (From attributes In Controller.Attributes
                Let formula = attributes.FormulaResCalc
                Where Not String.IsNullOrEmpty(formula)
                Select formula).Any(Function(formula) formula.Contains("#" & codAtributo & "#"))
    End Function

    ''' <summary>
    ''' Shared so it can set Valor display text for any GridView. Types other than Number, List and
    ''' HTML keep the grid's own text.
    ''' </summary>
    Public Shared Sub DrawCellText(attribute As Attribute, sender As GridView, e As CustomColumnDisplayTextEventArgs)
        If attribute Is Nothing Then Exit Sub
        If attribute.Type = Attribute.enumType.Number Then
            'Se o atributo for de números remove as casas decimais
            DrawCellTextNumber(attribute, e)
        ElseIf attribute.Type = Attribute.enumType.List Then
            If attribute.Multiple Then
                Dim item As AttributeValue = attribute
                ' Multi-select lists show all chosen values joined, e.g. A and B become "A, B";
                ' the attribute is converted to AttributeValue to reach GetValoresAsString.
                e.DisplayText = String.Join(", ", item.GetValoresAsString)
            Else
                ' Single-choice lists fall back to the raw value when the grid produced no display
                ' text.
                If e.DisplayText = String.Empty AndAlso e.Value <> String.Empty Then
                    e.DisplayText = CStr(e.Value)
                End If
            End If
        ElseIf attribute.Type = Attribute.enumType.HTML Then
            ' HTML shows "..." whenever either the display text or the value is non-empty.
            If e.DisplayText <> String.Empty OrElse e.Value <> String.Empty Then
                e.DisplayText = "..."
            Else
                e.DisplayText = String.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies only when the attribute has no FormatoResultado; otherwise the grid's own formatting
    ''' stands. A dot is first turned into the current culture's decimal separator, so with a comma
    ''' culture "2.50" becomes "2,50", parses to 2.5 and shows as "2,5".
    ''' </summary>
    Private Shared Sub DrawCellTextNumber(atributo As Attribute, e As CustomColumnDisplayTextEventArgs)
        Dim valorNumerico As Decimal
        'Remove os zeros a mais do numero. exemplo 100,00 passa 100
        If (Not e.Value Is Nothing) AndAlso String.IsNullOrEmpty(atributo.FormatoResultado) AndAlso
                    Decimal.TryParse(e.Value.ToString.Replace(".", Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator), valorNumerico) Then
            ' The format keeps the significant decimals and drops trailing zeros. If parsing
            ' failed, this line is not reached and the display text stays as it was.
            e.DisplayText = valorNumerico.ToString("0.############################")
        End If
    End Sub

#End Region

End Class
End Namespace
