' Shows audit log history in a user control: a grid of audit entries, the details of the selected
' entry, its before/after data and one grid for each of its change tables. Assigning Audits
' filters and sorts the list into HistoryItem rows and selects the first one as Audit. Setting
' Audit fills the detail fields, rebuilds the change panels and then sets ShowMode, which picks
' the PreData or PosData snapshot. Configuration and Configurations feed the module lookup. Audits
' can come from the host through FilterEvent, from LoadAuditLogs, or from the control's own
' GetAudits reload when the show-accesses option changes. Inicia runs on Load and may raise
' FilterEvent once.
Imports Lanletia.Shared.Libraries.AuditLog
Imports Lanletia.QuavaTia.Imagens

Public Class AuditHistory
    Inherits DevExpress.XtraEditors.XtraUserControl

#Region "Fields"
    ''' <summary>
    ''' Raised so the host can reload audits from the current filter inputs; it is raised from the
    ''' search button and at most once from Inicia.
    ''' </summary>
    Public Event FilterEvent As EventHandler
    ''' <summary>
    ''' Gate for FilterEvent: it stays False until Inicia has finished wiring the editors, so a
    ''' search click before loading raises nothing.
    ''' </summary>
    Private Property RaiseFilterEvent As Boolean = False
    ''' <summary>
    ''' When False, both differences tabs stay hidden whatever the selected audit holds.
    ''' </summary>
    Public Property PermiteVerDiferencas As Boolean = True

    ''' <summary>
    ''' Passed unchanged to GetAudits, together with CurrentUser, whenever this control queries
    ''' audits itself.
    ''' </summary>
    Public Property StConnection As String
    Public Property CurrentUser As Integer
    ''' <summary>
    ''' Source of the module name, entry and keys for the show-accesses reload when Configuration is
    ''' not set.
    ''' </summary>
    Public Property AuditFilter As Audit.Filter
    ''' <summary>
    ''' Selects which snapshot of the selected audit the data viewer shows: its PreData or its
    ''' PosData.
    ''' </summary>
    Private Enum enumShowMode As Integer
        Pre = 1
        Pos = 2
    End Enum

    Private _AllowSearch As Boolean = False
    Private _ShowSearchButton As Boolean = False

    Private _KeyFilter As String = String.Empty
    Private _ReasonFilter As String = String.Empty
    Private _Configuration As Configuration
    Private _Configurations As List(Of Configuration) = Nothing
    Private _Audit As Audit
    Private _Audits As List(Of Audit)

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Sets the show-accesses editor to False so ShowAccesses has a Boolean before any audits are
    ''' assigned, and makes the filter editors read-only until a host sets AllowSearch.
    ''' </summary>
    Sub New()
        Me.InitializeComponent()
        Me.txtShowAccesses.EditValue = False
        Me.AllowSearch = False
    End Sub

    ''' <summary>
    ''' Setup runs on Load rather than in the constructor, so properties the host assigns before
    ''' display, such as KeyFilter and Configuration, are already in place.
    ''' </summary>
    Private Sub AuditHistory_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Inicia()

    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Setting this refreshes the data viewer, the pre/post button images and the differences tabs
    ''' from the current Audit; the Audit setter always ends by setting it to Pos.
    ''' </summary>
    Private Property ShowMode As enumShowMode
        Get
            Return _ShowMode
        End Get
        Set(ByVal value As enumShowMode)
            _ShowMode = value
            ' With no selected audit, both differences tabs are hidden, but the viewer and the
            ' buttons keep their last state.
            If Me.Audit Is Nothing Then
                Me.tabDiferences.PageVisible = False
                Me.tabDiferences2.PageVisible = False
            Else
                ' Image 0 marks the active button and image 1 the inactive one, so the two buttons
                ' always show opposite images.
                If _ShowMode = enumShowMode.Pos Then
                    Me.txtData.DocumentText = Audit.PosData
                    Me.btnPreData.Image = Me.txtImageButtons.Images(1)
                    Me.btnPosData.Image = Me.txtImageButtons.Images(0)
                Else
                    Me.txtData.DocumentText = Audit.PreData
                    Me.btnPreData.Image = Me.txtImageButtons.Images(0)
                    Me.btnPosData.Image = Me.txtImageButtons.Images(1)
                End If
                ' A button is disabled when its snapshot is empty, so an audit that has only
                ' PosData cannot switch to Pre.
                Me.btnPreData.Enabled = Not String.IsNullOrEmpty(Audit.PreData)
                Me.btnPosData.Enabled = Not String.IsNullOrEmpty(Audit.PosData)
                ' The two tabs exclude each other: the first is used when the audit has no change
                ' tables and the second when it has at least one. Either tab also needs at least
                ' one non-empty snapshot.
                Me.tabDiferences.PageVisible = Me.PermiteVerDiferencas AndAlso (Not String.IsNullOrEmpty(Audit.PreData) OrElse Not String.IsNullOrEmpty(Audit.PosData)) AndAlso Audit.Changes.Tables.Count = 0
                Me.tabDiferences2.PageVisible = Me.PermiteVerDiferencas AndAlso (Not String.IsNullOrEmpty(Audit.PreData) OrElse Not String.IsNullOrEmpty(Audit.PosData)) AndAlso Audit.Changes.Tables.Count > 0
            End If
        End Set
    End Property
    ''' <summary>
    ''' Backing field; until it is first set it holds the enum's zero value, which is neither Pre
    ''' nor Pos.
    ''' </summary>
    Private _ShowMode As enumShowMode

    ''' <summary>
    ''' Changes only the read-only state of the three filter editors; it does not show or hide the
    ''' search button.
    ''' </summary>
    Public Property AllowSearch As Boolean
        Get
            Return _AllowSearch
        End Get
        Set(ByVal value As Boolean)
            _AllowSearch = value
            Me.txtConfiguration.Properties.ReadOnly = Not _AllowSearch
            Me.txtKeyFilter.Properties.ReadOnly = Not _AllowSearch
            Me.txtReasonFilter.Properties.ReadOnly = Not _AllowSearch
        End Set
    End Property

    ''' <summary>
    ''' Shows or hides the layout item that holds the search button; it is hidden by default.
    ''' </summary>
    Public Property ShowSearchButton As Boolean
        Get
            Return _ShowSearchButton
        End Get
        Set(ByVal value As Boolean)
            _ShowSearchButton = value
            If _ShowSearchButton Then
                Me.lcBtnPesquisar.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            Else
                Me.lcBtnPesquisar.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads the checkbox; the constructor sets it to False, so CBool never sees Nothing.
    ''' </summary>
    Public ReadOnly Property ShowAccesses As Boolean
        Get
            Return CBool(Me.txtShowAccesses.EditValue)
        End Get
    End Property
#End Region

#Region "Methods"


    ''' <summary>
    ''' One-time setup on Load: builds the operation icon editor for the grid, binds the
    ''' configuration lookup, copies the stored filters into the editors and may ask the host for an
    ''' initial load.
    ''' </summary>
    Private Sub Inicia()
        ' Keeps FilterEvent blocked while the editors are filled, because setting EditValue below
        ' fires their change handlers.
        Me.RaiseFilterEvent = False
        ' Adds a new image combo repository item to the audits grid; it maps each operation value
        ' to a caption and an image index.
        Dim operationImageCombo As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox = TryCast(Me.grdAudits.RepositoryItems.Add("ImageComboBoxEdit"), DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox)
        ' These four icons are appended after whatever images the collection already holds, and
        ' the last four combo items refer to them by index, so adding or reordering images moves
        ' those items' icons.
        Me.txtImageCollection.AddImage(UtilidadesImagem.GetDevExpressIcone("Exportmodeldifferences", DevExpress.Utils.Design.ImageType.GrayScaled), "Export")
        Me.txtImageCollection.AddImage(UtilidadesImagem.GetDevExpressIcone("Checkbox", DevExpress.Utils.Design.ImageType.GrayScaled), "Accept")
        Me.txtImageCollection.AddImage(UtilidadesImagem.GetDevExpressIcone("Hide", DevExpress.Utils.Design.ImageType.GrayScaled), "Forget")
        Me.txtImageCollection.AddImage(UtilidadesImagem.GetDevExpressIcone("Addparagraphtotableofcontents", DevExpress.Utils.Design.ImageType.GrayScaled), "Ask")

        operationImageCombo.SmallImages = Me.txtImageCollection
        With operationImageCombo.Items
            ' Each item pairs a caption with the enum value stored in the Operation column and
            ' with the index of its image in txtImageCollection; the trailing numbers repeat that
            ' index.
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("New", Audit.enumOperation.New, 0)) '0
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Change", Audit.enumOperation.Change, 1)) '1
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Delete", Audit.enumOperation.Delete, 2)) '2
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("View", Audit.enumOperation.View, 3)) '3
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Print", Audit.enumOperation.Print, 4)) '4
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Anull", Audit.enumOperation.Anull, 5)) '5
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Search", Audit.enumOperation.Search, 6)) '6
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Warning", Audit.enumOperation.Warning, 7)) '7
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Notify", Audit.enumOperation.Notify, 8)) '8
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Validate", Audit.enumOperation.Validate, 9)) '9
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Result", Audit.enumOperation.Result, 10))
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Login", Audit.enumOperation.Login, 11)) '11
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Logout", Audit.enumOperation.Logout, 12)) '12
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Segregate", Audit.enumOperation.Segregate, 10))
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Invalidate", Audit.enumOperation.Invalidate, 14)) '14
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Open", Audit.enumOperation.Open, 13))
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Export", Audit.enumOperation.RGPDExport, 15))
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Accept", Audit.enumOperation.RGPDAccept, 16))
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Forget", Audit.enumOperation.RGPDForget, 17))
            .Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Ask", Audit.enumOperation.RGPDAsk, 18))
        End With

        operationImageCombo.GlyphAlignment = DevExpress.Utils.HorzAlignment.Center

        ' The grid's Operation column, bound to HistoryItem.Operation, now renders through this
        ' editor as an icon plus a caption.
        Me.grdAuditsView.Columns("Operation").ColumnEdit = operationImageCombo

        ' Lookup rows are ConfigurationItem objects: the value is the lowercase composite Id and
        ' the text is the translated description.
        Me.txtConfiguration.Properties.ValueMember = "Id"
        Me.txtConfiguration.Properties.DisplayMember = "Description"

        ' Filters assigned before Load are pushed into the editors; their change handlers write
        ' the same values back, so the stored filters stay the same.
        Me.txtKeyFilter.EditValue = KeyFilter
        Me.txtReasonFilter.EditValue = ReasonFilter

        Me.RaiseFilterEvent = True

        ' The host is asked to load only when no audits were supplied yet and a configuration is
        ' known, so a host that preset Audits is not queried again.
        If ((Audits Is Nothing OrElse Not Audits.Any()) AndAlso Me.Configuration IsNot Nothing) Then
            RaiseEvent FilterEvent(Me, New EventArgs)
        End If

    End Sub

    Public Property KeyFilter As String
        Get
            Return _KeyFilter
        End Get
        Set(ByVal value As String)
            _KeyFilter = value
        End Set
    End Property

    Public Property ReasonFilter As String
        Get
            Return _ReasonFilter
        End Get
        Set(ByVal value As String)
            _ReasonFilter = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a configuration selects it in the lookup. When no list of configurations was given,
    ''' the lookup is first rebuilt with only this entry, so the selection has a row to match.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property Configuration As Configuration
        Get
            Return _Configuration
        End Get
        Set(ByVal value As Configuration)
            _Configuration = value
            If _Configuration IsNot Nothing Then
                If Me.txtConfiguration.Properties.DataSource Is Nothing OrElse Me.Configurations Is Nothing Then
                    ' Single-item source: the Id comes from GetId of the module name and entry,
                    ' and the Description is translated through the dictionary.
                    Me.txtConfiguration.Properties.DataSource = {New ConfigurationItem() With {.Id = ConfigurationItem.GetId(_Configuration.ModuleName, _Configuration.ModuleEntry), .Description = DictionaryController.Instance.GetDictionaryValue(_Configuration.Description)}}.ToList()
                End If
                ' Selecting by Id fires txtConfiguration_EditValueChanged, which can assign
                ' Configuration again from the matching entry of Configurations.
                Me.txtConfiguration.EditValue = ConfigurationItem.GetId(_Configuration.ModuleName, _Configuration.ModuleEntry)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fills the configuration lookup. A list gives one item per configuration with a non-empty
    ''' description. Nothing falls back to the current Configuration alone, or to one blank item
    ''' when there is none.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property Configurations As List(Of Configuration)
        Get
            Return _Configurations
        End Get
        Set(ByVal value As List(Of Configuration))

            _Configurations = value

            If _Configurations Is Nothing AndAlso Me.Configuration IsNot Nothing Then
                Me.txtConfiguration.Properties.DataSource = {New ConfigurationItem() With {.Id = ConfigurationItem.GetId(_Configuration.ModuleName, _Configuration.ModuleEntry), .Description = DictionaryController.Instance.GetDictionaryValue(_Configuration.Description)}}.ToList()
            ElseIf _Configurations IsNot Nothing Then
                ' Entries without a description are left out of the lookup, so they cannot be
                ' selected from it.
                Me.txtConfiguration.Properties.DataSource = _Configurations.Where(Function(config As Configuration)
                                                                                      Return Not String.IsNullOrEmpty(config.Description)
                                                                                  End Function).Select(Function(config As Configuration)
                                                                                                           Return New ConfigurationItem() With {.Id = ConfigurationItem.GetId(config.ModuleName, config.ModuleEntry), .Description = DictionaryController.Instance.GetDictionaryValue(config.Description)}
                                                                                                       End Function).ToList()
            Else
                ' An empty ConfigurationItem gives the lookup one blank row instead of no source.
                Me.txtConfiguration.Properties.DataSource = {New ConfigurationItem()}.ToList()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The audit shown in detail. Setting it fills the detail fields, rebuilds one panel for each
    ''' change table, and then resets ShowMode to Pos.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Private Property Audit As Audit
        Get
            Return _Audit
        End Get
        Set(value As Audit)
            _Audit = value
            If _Audit IsNot Nothing Then
                Me.txtReason.EditValue = _Audit.Reason
                Me.txtKeys.Text = _Audit.KeysAsString
                Me.txtDomainName.Text = _Audit.DomainName
                Me.txtMachineName.Text = _Audit.MachineName
                Me.txtUserAccount.Text = _Audit.UserAccount
                Me.txtIP.Text = _Audit.IP
                ' This fires txtConfiguration_EditValueChanged, so selecting an audit can also
                ' change Configuration to the matching entry of Configurations.
                Me.txtConfiguration.EditValue = ConfigurationItem.GetId(_Audit.ModuleName, _Audit.ModuleEntry)

                ' The previous audit's change panels are removed before new ones are built;
                ' without this step they would pile up in the flow panel.
                Me.txtFlowLayout.Controls.Clear()

                ' Each DataTable in Changes becomes one panel. Its first row holds an operation
                ' icon and a translated title, and its second row holds a grid of the table
                ' spanning both columns.
                For Each table As System.Data.DataTable In _Audit.Changes.Tables
                    Dim tableLayoutPanel As New TableLayoutPanel()
                    tableLayoutPanel.AutoSize = True
                    tableLayoutPanel.RowCount = 2

                    tableLayoutPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
                    tableLayoutPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
                    tableLayoutPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))

                    tableLayoutPanel.ColumnCount = 2
                    tableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                    tableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                    tableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))

                    Dim gridControl As New MyDXGrid()
                    Dim gridView As New DevExpress.XtraGrid.Views.Grid.GridView()
                    gridControl.ViewCollection.Add(gridView)
                    gridControl.MainView = gridView
                    gridView.GridControl = gridControl

                    ' The base setup runs first; the find panel and grouping are then turned off
                    ' for these small embedded grids.
                    gridControl.SetBaseConfiguration()
                    gridControl.ShowFindPanel = False
                    gridControl.AllowGroup = False

                    gridView.OptionsView.ShowFooter = False

                    ' A table with exactly two rows gets the taller grid; any other row count uses
                    ' the shorter height.
                    If table.Rows.Count = 2 Then
                        gridControl.Height = 99
                    Else
                        gridControl.Height = 74
                    End If

                    gridView.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always

                    ' The grid is sized to the flow panel's width less a margin and anchored left
                    ' and right.
                    gridControl.Width = Me.txtFlowLayout.Width - 12
                    gridControl.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                                Or System.Windows.Forms.AnchorStyles.Right)

                    gridView.OptionsBehavior.AutoPopulateColumns = True
                    ' With auto width off, columns keep their best-fit widths, and the
                    ' always-visible horizontal scrollbar handles wide tables.
                    gridView.OptionsView.ColumnAutoWidth = False


                    'Scroll horizontal ultil: 
                    'https://supportcenter.devexpress.com/ticket/details/a4749/grid-column-autowidth-issue
                    AddHandler gridView.RowStyle, Sub(s2 As Object, e2 As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs)

                                                      ' Only data rows are colored; negative handles are
                                                      ' not data rows. Rows are tinted by their NodeKey
                                                      ' prefix: PRE- and POS- rows get different gradient
                                                      ' colors, and other rows keep the default. This
                                                      ' needs a NodeKey column in every table.
                                                      If e2.RowHandle >= 0 Then
                                                          Dim row2 = gridView.GetDataRow(e2.RowHandle)

                                                          If CStr(row2.Item("NodeKey")).StartsWith("PRE-") Then
                                                              e2.Appearance.BackColor = Color.Transparent
                                                              e2.Appearance.BackColor2 = ColorTranslator.FromHtml("#A0C680")

                                                          ElseIf CStr(row2.Item("NodeKey")).StartsWith("POS-") Then
                                                              e2.Appearance.BackColor = Color.Transparent
                                                              e2.Appearance.BackColor2 = ColorTranslator.FromHtml("#F8D985")
                                                          End If

                                                      End If

                                                  End Sub

                    ' The icon follows the same row rules: two rows use image 2, a single PRE- row
                    ' uses image 1 and a single POS- row uses image 0. Any other shape gets no
                    ' icon, and cell 0,0 stays empty.
                    If table.Rows.Count = 2 Then
                        tableLayoutPanel.Controls.Add(Me.GetPictureEditWithImage(Me.txtOperations.Images(2)), 0, 0)
                    ElseIf table.Rows.Count = 1 AndAlso CStr(table.Rows(0).Item("NodeKey")).StartsWith("PRE-") Then
                        tableLayoutPanel.Controls.Add(Me.GetPictureEditWithImage(Me.txtOperations.Images(1)), 0, 0)
                    ElseIf table.Rows.Count = 1 AndAlso CStr(table.Rows(0).Item("NodeKey")).StartsWith("POS-") Then
                        tableLayoutPanel.Controls.Add(Me.GetPictureEditWithImage(Me.txtOperations.Images(0)), 0, 0)
                    End If

                    ' A table name of the form name|detail has its name part translated and its
                    ' detail kept, so "Customer|42" becomes the translated Customer followed by "
                    ' | 42". A name without a pipe is only translated.
                    Dim keyName As String() = table.TableName.Split(CChar("|"))

                    If keyName.Length > 1 Then
                        keyName(0) = $"{DictionaryController.Instance.GetDictionaryValue(Trim(keyName(0)))} | {Trim(keyName(1))}"
                    Else
                        keyName(0) = DictionaryController.Instance.GetDictionaryValue(Trim(keyName(0)))
                    End If

                    tableLayoutPanel.Controls.Add(New DevExpress.XtraEditors.LabelControl With {.Text = keyName(0), .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal, .Dock = DockStyle.Fill}, 1, 0)

                    ' The grid sits in column 0 of row 1 and spans both columns, so its width is
                    ' not limited to the icon column.
                    tableLayoutPanel.Controls.Add(gridControl, 0, 1)
                    tableLayoutPanel.SetColumnSpan(tableLayoutPanel.GetControlFromPosition(0, 1), 2)

                    ' The panel is added and laid out before the data is bound, so the grid
                    ' already has its final width when its columns are populated and fitted.
                    Me.txtFlowLayout.Controls.Add(tableLayoutPanel)
                    Me.txtFlowLayout.FlowDirection = FlowDirection.TopDown
                    Me.txtFlowLayout.PerformLayout()

                    gridControl.DataSource = table

                    ' Captions of the auto-populated columns are set explicitly before
                    ' translation, so TranslateControl works on those captions.
                    For Each column As DevExpress.XtraGrid.Columns.GridColumn In gridView.Columns
                        column.Caption = column.GetCaption()
                    Next


                    DictionaryController.Instance.TranslateControl(gridControl)
                    ' Best fit runs last, after translation, so the column widths fit the
                    ' translated captions.
                    gridView.BestFitColumns()
                Next
            Else
                ' With no audit, only the detail fields are cleared; the configuration lookup and
                ' the change panels are left as they are.
                Me.txtReason.EditValue = String.Empty
                Me.txtKeys.Text = String.Empty
                Me.txtDomainName.Text = String.Empty
                Me.txtMachineName.Text = String.Empty
                Me.txtUserAccount.Text = String.Empty
                Me.txtIP.Text = String.Empty
            End If
            Me.ShowMode = enumShowMode.Pos
        End Set
    End Property

    ''' <summary>
    ''' Builds the small borderless icon shown beside each change table; the empty context menu
    ''' replaces the editor's default one.
    ''' </summary>
    Private Function GetPictureEditWithImage(image As Image) As DevExpress.XtraEditors.PictureEdit
        Dim pictureEdit As New DevExpress.XtraEditors.PictureEdit With {.Image = image}
        pictureEdit.Width = 18
        pictureEdit.Height = 20
        pictureEdit.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pictureEdit.Properties.ContextMenuStrip = New ContextMenuStrip()

        Return pictureEdit
    End Function


    ''' <summary>
    ''' Setting the list rebinds the history grid and selects its first row as Audit; the stored
    ''' list itself stays unfiltered.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property Audits As List(Of Audit)
        Get
            Return _Audits
        End Get
        Set(value As List(Of Audit))
            _Audits = value
            If _Audits IsNot Nothing Then
                ' Grid rows are HistoryItem copies. They are filtered, ordered newest Date first
                ' with ties broken by the higher Id, and the date is formatted with "g" in the
                ' current culture.
                Me.grdAudits.DataSource = _Audits _
                                          .Where(Function(a As Audit)
                                                     ' This reduces to ShowAccesses OrElse non-empty
                                                     ' keys: with accesses hidden, audits without keys
                                                     ' are not listed.
                                                     Return Me.ShowAccesses OrElse Not Me.ShowAccesses AndAlso Not String.IsNullOrEmpty(a.KeysAsString)
                                                 End Function).OrderByDescending(Function(a As Audit)
                                                                                     Return a.Date
                                                                                 End Function).ThenByDescending(Function(a As Audit)
                                                                                                                    Return a.Id
                                                                                                                End Function).Select(Function(a As Audit)
                                                                                                                                         Return New HistoryItem() With {.Id = a.Id, .Operation = a.Operation, .Description = a.UserName, .Date = a.Date.ToString("g")}
                                                                                                                                     End Function).ToList()
            Else
                Me.grdAudits.DataSource = Nothing
            End If

            Me.grdAudits.RefreshDataSource()

            ' The first grid row is the newest audit shown; it is looked up in the full list by Id
            ' to become Audit. When nothing is shown, Audit becomes Nothing and the details are
            ' cleared.
            If Me.grdAuditsView.RowCount > 0 Then
                Me.grdAuditsView.SelectRow(0)
                Audit = Me.Audits.First(Function(a As Audit)
                                            Return a.Id = CType(Me.grdAuditsView.GetRow(0), HistoryItem).Id
                                        End Function)
            Else
                Audit = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Keeps Audit in step with the focused grid row, matching by HistoryItem Id; rows that are not
    ''' data rows are ignored.
    ''' </summary>
    Private Sub grdAuditsView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles grdAuditsView.FocusedRowChanged
        If grdAuditsView.IsDataRow(e.FocusedRowHandle) Then
            ' Checking with Any before First avoids an exception when the Id is not in Audits.
            If Me.Audits.Any(Function(a As Audit)
                                 Return a.Id = CType(Me.grdAuditsView.GetRow(e.FocusedRowHandle), HistoryItem).Id
                             End Function) Then
                Audit = Me.Audits.First(Function(a As Audit)
                                            Return a.Id = CType(Me.grdAuditsView.GetRow(e.FocusedRowHandle), HistoryItem).Id
                                        End Function)
            End If
        End If
    End Sub


    Private Sub btnPreData_Click(sender As Object, e As EventArgs) Handles btnPreData.Click
        Me.ShowMode = enumShowMode.Pre
    End Sub

    Private Sub btnPosData_Click(sender As Object, e As EventArgs) Handles btnPosData.Click
        Me.ShowMode = enumShowMode.Pos
    End Sub

    ''' <summary>
    ''' The control reloads by itself here, without the host: it builds a filter from its current
    ''' state, and the result goes through the Audits setter.
    ''' </summary>
    Private Sub txtShowAccesses_CheckedChanged(sender As Object, e As EventArgs) Handles txtShowAccesses.CheckedChanged
        Me.Invoke(Sub()
                      WaitFormController.Instance.ShowWaitForm()
                  End Sub)

        Dim filter As New Audit.Filter()

        ' Module name and entry come from Configuration when it is set, with keys from AuditFilter
        ' if present. Otherwise all three come from AuditFilter, which must then be set.
        If Configuration IsNot Nothing Then
            filter.ModuleName = Configuration.ModuleName
            filter.ModuleEntry = Configuration.ModuleEntry

            If AuditFilter IsNot Nothing Then
                filter.Keys = AuditFilter.Keys
            End If
        Else
            filter.ModuleName = AuditFilter.ModuleName
            filter.ModuleEntry = AuditFilter.ModuleEntry
            filter.Keys = AuditFilter.Keys
        End If

        ' The free-text filters and the show-accesses flag always come from this control.
        filter.KeyFilter = Me.KeyFilter
        filter.ReasonFilter = Me.ReasonFilter
        filter.ShowAccesses = Me.ShowAccesses

        ' Only the backing field is assigned here; the Audits setter below rebinds the grid once
        ' the wait form is closed.
        Me._Audits = GetAudits(Me.StConnection, Me.CurrentUser, filter)

        Me.Invoke(Sub()
                      WaitFormController.Instance.CloseWaitForm()
                  End Sub)

        Me.Audits = Me._Audits
    End Sub

    ''' <summary>
    ''' Keeps KeyFilter in step with the editor; the value is used only when a filter is built.
    ''' </summary>
    Private Sub txtKeyFilter_EditValueChanged(sender As Object, e As EventArgs) Handles txtKeyFilter.EditValueChanged
        Me.KeyFilter = CStr(Me.txtKeyFilter.EditValue)
    End Sub

    Private Sub txtReasonFilter_EditValueChanged(sender As Object, e As EventArgs) Handles txtReasonFilter.EditValueChanged
        Me.ReasonFilter = CStr(Me.txtReasonFilter.EditValue)
    End Sub

    ''' <summary>
    ''' Maps the selected lookup Id back to a Configuration only when a list was supplied; with a
    ''' single-entry lookup nothing changes. Matching goes through GetId, so the module name and
    ''' entry are compared in lowercase.
    ''' </summary>
    Private Sub txtConfiguration_EditValueChanged(sender As Object, e As EventArgs) Handles txtConfiguration.EditValueChanged
        If Me.Configurations IsNot Nothing AndAlso Me.Configurations.Any(Function(config As Configuration)
                                                                             Return ConfigurationItem.GetId(config.ModuleName, config.ModuleEntry) = Me.txtConfiguration.EditValue
                                                                         End Function) Then
            Me.Configuration = Me.Configurations.First(Function(config As Configuration)
                                                           Return ConfigurationItem.GetId(config.ModuleName, config.ModuleEntry) = Me.txtConfiguration.EditValue
                                                       End Function)
        End If
    End Sub

    ''' <summary>
    ''' Loads audits for a configuration and a key list directly, without raising FilterEvent. A
    ''' missing configuration or key list gives an empty list, which clears the grid and the
    ''' details.
    ''' </summary>
    Public Sub LoadAuditLogs(configuracaoAuditLog As Configuration, chaves As List(Of Configuration.Key))
        If configuracaoAuditLog Is Nothing OrElse chaves Is Nothing Then
            Me.Audits = New List(Of Audit)
            Exit Sub
        End If

        ' Unlike the show-accesses reload, this filter carries no key text or reason text filters.
        Dim filter As New Audit.Filter With {.ModuleName = configuracaoAuditLog.ModuleName, .ModuleEntry = configuracaoAuditLog.ModuleEntry, .Keys = chaves, .ShowAccesses = Me.ShowAccesses}
        Dim audits As List(Of Audit) = GetAudits(Me.StConnection, Me.CurrentUser, filter)

        ' Configuration is set before Audits, so the lookup is already selected when the first
        ' audit updates it.
        Configuration = configuracaoAuditLog
        Me.Audits = audits
    End Sub

    Private Sub btnPesquisar_Click(sender As Object, e As EventArgs) Handles btnPesquisar.Click
        ' Raises FilterEvent only after Inicia has finished; a click before Load does nothing.
        If RaiseFilterEvent = True Then
            RaiseEvent FilterEvent(Me, New EventArgs)
        End If
    End Sub
#End Region

#Region "Nested types"

    ''' <summary>
    ''' One row of the history grid; Description holds the audit's user name, and Date is
    ''' preformatted text, so that column holds strings rather than dates.
    ''' </summary>
    Public Class HistoryItem
        Public Property Id As Integer
        Public Property Operation As Audit.enumOperation
        Public Property Description As String
        Public Property [Date] As String
    End Class

    ''' <summary>
    ''' A row of the configuration lookup, keyed by a composite string Id.
    ''' </summary>
    Public Class ConfigurationItem
        Public Property Id As String
        Public Property Description As String
        ''' <summary>
        ''' Joins both lowercased parts with a fixed separator, so ("Sales", "Orders") gives
        ''' "sales§_§§_§orders" and ids match regardless of case.
        ''' </summary>
        Public Shared Function GetId(nomeModulo As String, entradaModulo As String) As Object
            Return $"{nomeModulo.ToLower()}§_§§_§{entradaModulo.ToLower()}"
        End Function
    End Class

#End Region

End Class
