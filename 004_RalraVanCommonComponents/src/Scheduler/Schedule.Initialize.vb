' Sets up the schedule control and carries its filter state between the UI and saved search
' layouts. Initialize loads responsibilities, sectors, resources and areas from the Scheduler
' library and binds them to the check lists, the employee grid and the scheduler storage. It then
' configures the scheduler and grid and attaches a LayoutController, whose ApplyLayoutEvent feeds
' a saved SearchFilter into UseFilterLayout. BuildFilter does the reverse and copies the current
' UI state into _SearchFilter. Initialize must run first, because the other methods rely on
' Resources, _SearchFilter's source controls and the bound grid it creates.
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.QuavaTia.Controls
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Scheduler
Imports Lanletia.Shared.Libraries.Helpers
Imports Lanletia.GalveTor.Shared.Libraries
Imports RalraVan.CommonComponents.Scheduler.Models
Imports RalraVan.CommonComponents.Extensions.Extensions
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports Lanletia.QuavaTia.Dictionary.Libraries
Imports DevExpress.XtraScheduler
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base
Imports RalraVan.CommonComponents.Extensibility
Imports Lanletia.QuavaTia.OfficeTools
Namespace Scheduler
Partial Public Class Schedule
    Inherits DevExpress.XtraEditors.XtraUserControl

    Public Sub Initialize()

        ' At design time the designer hosts the control without a connection, so none of the
        ' database loading below runs.
        If DesignMode Then Return

        Try
            Dock = DockStyle.Fill
            ' AddRange appends, so each call adds these seven colour strings to whatever Colors
            ' already holds.
            Colors.AddRange(New String() {
                        "#0F86C9",
                        "#DF474F",
                        "#009851",
                        "#DC6428",
                        "#79459B",
                        "#736357",
                        "#0D526D"
             })
            Responsibilities = Lanletia.Shared.Libraries.Scheduler.GetResponsibilities(StConnection, EmployeeId, UserId)
            Sectors = Lanletia.Shared.Libraries.Scheduler.GetSectors(StConnection, EmployeeId, UserId)
            Resources = New BindingList(Of ResourceView)(Lanletia.Shared.Libraries.Scheduler.GetResources(StConnection, EmployeeId, UserId).Select(Function(r) New ResourceView(r)).ToList())
            Dim areaIds As List(Of String) = Nothing
            ' Input is a semicolon-separated list of area ids, so "3;7" becomes {"3","7"}; a null
            ' or empty Input passes Nothing rather than an empty list to the area filter.
            If Not String.IsNullOrEmpty(Input) Then areaIds = Input.Split(";"c).ToList
            Areas = Lanletia.Shared.Libraries.Scheduler.GetAreas(StConnection, New Lanletia.Shared.Libraries.Scheduler.Area.Filter With {.UserId = UserId, .EmployeeId = EmployeeId, .Areas = areaIds})
            ' Area names are replaced in place with their dictionary translation before the list
            ' is bound, so txtAreas shows the translated text.
            Areas.ForEach(Sub(s)
                              s.Name = DictionaryController.Instance.GetDictionaryValue(s.Name)
                          End Sub)

            ' The starting filter covers every area that was just loaded.
            Filter = New Lanletia.Shared.Libraries.Scheduler.Filter With {.Areas = Areas.Select(Function(a) a.Id).ToList()}

            ' Each check list is filled inside BeginUpdate/EndUpdate and starts with all items
            ' checked, so nothing is filtered out at first.
            txtResponsabilities.BeginUpdate()
            txtResponsabilities.DataSource = Responsibilities
            txtResponsabilities.DisplayMember = "Name"
            txtResponsabilities.ValueMember = "Id"
            txtResponsabilities.CheckAll()
            txtResponsabilities.EndUpdate()

            txtSectors.BeginUpdate()
            txtSectors.DataSource = Sectors
            txtSectors.DisplayMember = "Name"
            txtSectors.ValueMember = "Id"
            txtSectors.CheckAll()
            txtSectors.EndUpdate()

            txtAreas.BeginUpdate()
            txtAreas.DataSource = Areas
            txtAreas.DisplayMember = "Name"
            txtAreas.ValueMember = "Id"
            txtAreas.CheckAll()
            txtAreas.EndUpdate()

            '' Config Scheduler

            schedulerControl.ActiveViewType = SchedulerViewType.Timeline
            ' The view and grouping combos are set from the control's current state so the toolbar
            ' matches the scheduler when it first shows.
            cbView.EditValue = schedulerControl.ActiveViewType
            cbGrouping.EditValue = schedulerControl.GroupType
            schedulerControl.Start = Today
            ' Appointments can be dragged, resized, edited and deleted, but not copied, created,
            ' moved to another resource or opened in the built-in appointment form.
            schedulerControl.OptionsCustomization.AllowAppointmentDrag = UsedAppointmentType.All
            schedulerControl.OptionsCustomization.AllowAppointmentCopy = UsedAppointmentType.None
            schedulerControl.OptionsCustomization.AllowAppointmentDelete = UsedAppointmentType.All
            schedulerControl.OptionsCustomization.AllowAppointmentDragBetweenResources = UsedAppointmentType.None
            schedulerControl.OptionsCustomization.AllowAppointmentResize = UsedAppointmentType.All
            schedulerControl.OptionsCustomization.AllowAppointmentEdit = UsedAppointmentType.All
            schedulerControl.OptionsCustomization.AllowAppointmentCreate = UsedAppointmentType.None
            schedulerControl.OptionsCustomization.AllowDisplayAppointmentForm = AllowDisplayAppointmentForm.Never
            ' Day and work-week views open scrolled to 09:00.
            schedulerControl.DayView.TopRowTime = TimeSpan.FromHours(9)
            schedulerControl.WorkWeekView.TopRowTime = TimeSpan.FromHours(9)
            schedulerControl.DayView.AllDayAreaScrollBarVisible = True
            schedulerControl.WorkWeekView.AllDayAreaScrollBarVisible = True
            ' When the storage generates an appointment id, it is written back to the bound data
            ' source.
            schedulerControl.Storage.Appointments.CommitIdToDataSource = True
            schedulerControl.Storage.Appointments.CustomFieldMappings.Add(New AppointmentCustomFieldMapping("DuplicateId", ""))
            schedulerControl.OptionsBehavior.UseAsyncMode = True
            ScheduleControl = schedulerControl
            ' Stored times use the company time zone from the database, while the display uses the
            ' local machine's zone.
            schedulerStorage.TimeZoneId = Lanletia.Shared.Libraries.Scheduler.GetEmpresaTimeZone(StConnection)
            schedulerControl.OptionsBehavior.ClientTimeZoneId = TimeZoneInfo.Local.Id

            txtAutoRefresh.Checked = AtivaTemporizador

            schedulerStorage.BeginUpdate()
            ' ResourceSharing lets one appointment belong to several resources at once.
            schedulerStorage.Appointments.ResourceSharing = True
            schedulerStorage.Resources.Mappings.Id = "Id"
            ' Resource captions and images come from ResourceView's NameAndType and Photo
            ' properties.
            schedulerStorage.Resources.Mappings.Caption = "NameAndType"
            schedulerStorage.Resources.Mappings.Image = "Photo"
            ''  Associação das pessoas
            Dim source = New BindingSource With {.DataSource = Resources}
            ' The resource storage and grdEmployees bind the same Resources list, so a change to a
            ' ResourceView is seen by both.
            schedulerStorage.Resources.Clear()
            schedulerStorage.Resources.DataSource = source

            schedulerStorage.EndUpdate()


            SetCostumLabels()

            SetTimerTimeOut()

            ' The timer starts only when auto refresh is on, and that setting comes from
            ' AtivaTemporizador just above.
            If txtAutoRefresh.Checked Then timer.Start()
            ' The responsibilities panel is removed entirely when ShowResponsibilityTab returns
            ' False.
            If Not ShowResponsibilityTab(StConnection) Then dockManager.RemovePanel(pnlResponsibilities)

            extensibilityController = New ExtensibilityController() With {.ConnectionString = StConnection, .ModuleName = "SCHEDULE", .UserId = UserId, .EmployeeId = EmployeeId}

            IsInitialized = True

            ' Image index 0 is the product icon and index 1 the employee icon. The two combo items
            ' below pair Equipment with 0 and Employee with 1, which matches the order of
            ' ResourceTypeHelper.
            Dim rpEmployeeTypes As RepositoryItemImageComboBox = TryCast(grdEmployees.RepositoryItems.Add("ImageComboBoxEdit"), RepositoryItemImageComboBox)
            Dim imageList = New ImageCollection
            imageList.Images.Add(UtilidadesImagem.GetDevExpressIcone("Product"))
            imageList.Images.Add(UtilidadesImagem.GetDevExpressIcone("Employee"))
            rpEmployeeTypes.SmallImages = imageList

            rpEmployeeTypes.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(ResourceTypeHelper(0).Description, ResourceType.Equipment, 0))
            rpEmployeeTypes.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(ResourceTypeHelper(1).Description, ResourceType.Employee, 1))

            rpEmployeeTypes.GlyphAlignment = HorzAlignment.Center
            With grdEmployeesView
                ' Type and Photo are narrow 32-pixel columns that match the row height set below,
                ' and Id is bound but hidden.
                .AddColumn(New Column() With {
                    .FieldName = "Type",
                    .Caption = "Tipo",
                    .Width = 32,
                    .Visible = True})

                .AddColumn(New Column() With {
                    .FieldName = "Photo",
                    .Caption = "Photo",
                    .Width = 32,
                    .Visible = True})

                .AddColumn(New Column() With {
                    .FieldName = "Id",
                    .Caption = "ID",
                    .Width = 100,
                    .Visible = False})

                .AddColumn(New Column() With {
                    .FieldName = "Name",
                    .Caption = "Nome",
                    .Width = 100,
                    .Visible = True})

                .Columns("Type").ColumnEdit = rpEmployeeTypes

            End With
            grdEmployees.SetBaseConfiguration()
            grdEmployees.HasRowFilter = True
            grdEmployees.AllowNew = False
            ' Grid layouts are saved and restored under the "Schedule" key for this user.
            grdEmployees.AtivaConfiguracaoLayouts(StConnection, "Schedule", "", UserId)

            With grdEmployeesView

                ' Ticking a row's checkbox writes to the DataGridChecked property of the bound
                ' ResourceView. GetSelectedRows reads that property back. The focus and selection
                ' highlighting is turned off so the checkbox is the only visible cue.
                .OptionsSelection.MultiSelect = True
                .OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect
                .OptionsSelection.CheckBoxSelectorColumnWidth = 24
                .OptionsSelection.CheckBoxSelectorField = "DataGridChecked"
                .OptionsSelection.EnableAppearanceFocusedCell = False
                .OptionsSelection.EnableAppearanceFocusedRow = False
                .Appearance.SelectedRow.BackColor = Color.Transparent
                .OptionsView.ShowIndicator = False
                .OptionsView.ShowFooter = False
                .OptionsView.ShowColumnHeaders = True
                .RowHeight = 32
                .OptionsView.ShowVerticalLines = DefaultBoolean.True
                .OptionsView.ColumnAutoWidth = True
                .OptionsDetail.EnableMasterViewMode = False
                .BestFitColumns()

            End With
            grdEmployees.DataSource = Resources
            FilterUser(UserId)

            ' The ApplyLayoutEvent handler first stores the chosen layout in _SearchFilter and
            ' then calls UseFilterLayout to push it into the controls. Both handlers are attached
            ' before Initialize(True), so a layout applied during initialisation still reaches
            ' them.
            _LayoutController = New LayoutController(Of SearchFilter)("Schedule", "Search", StConnection, UserId)
            AddHandler _LayoutController.ApplyLayoutEvent, Sub(layout)
                                                               _SearchFilter = layout
                                                               UseFilterLayout()
                                                           End Sub
            AddHandler _LayoutController.FillLayoutEvent, AddressOf LayoutController_FillLayout

            _LayoutController.Initialize(True)
            ' Once any layout has been applied, the filter is captured from the controls and
            ' marked as changed.
            BuildFilter()
            IsFilterChanged = True

            txtMenuAll.Caption = DictionaryController.Instance.GetDictionaryValue("Todos")
            btnAllArea.Caption = DictionaryController.Instance.GetDictionaryValue("Todos")
            btnAllResp.Caption = DictionaryController.Instance.GetDictionaryValue("Todos")
            btnAllSector.Caption = DictionaryController.Instance.GetDictionaryValue("Todos")
            txtMenuNone.Caption = DictionaryController.Instance.GetDictionaryValue("Nenhum")
            btnNoneArea.Caption = DictionaryController.Instance.GetDictionaryValue("Nenhum")
            btnNoneResp.Caption = DictionaryController.Instance.GetDictionaryValue("Nenhum")
            btnNoneSector.Caption = DictionaryController.Instance.GetDictionaryValue("Nenhum")

            ' When FazReloadNoLoad is set, data is loaded right away at the end of initialisation.
            If FazReloadNoLoad Then
                ReLoad()
            End If

        Catch ex As Exception
            ' The error is logged and then thrown again, so the caller still sees the failure.
            BError.LogSystemError(ex)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the grid row handles from 0 to DataRowCount-1 whose DataGridChecked cell is true. If
    ''' rows 0 and 2 are ticked, the result is {0, 2}. Rows hidden by a grid filter fall outside
    ''' DataRowCount and are not returned.
    ''' </summary>
    Private Function GetSelectedRows() As List(Of Integer)
        Dim selectedRows As New List(Of Integer)
        For i = 0 To grdEmployeesView.DataRowCount - 1
            If Convert.ToBoolean(grdEmployeesView.GetRowCellValue(i, "DataGridChecked")) Then selectedRows.Add(i)
        Next
        Return selectedRows
    End Function


    ''' <summary>
    ''' Copies the current UI state into _SearchFilter, which is the object that layout saving and
    ''' UseFilterLayout work with.
    ''' </summary>
    Private Sub BuildFilter()
        ' Users is cleared and rebuilt from the ticked grid rows, with each ResourceView Id
        ' converted to an integer.
        _SearchFilter.Users.Clear()
        For Each iSelectedRows In GetSelectedRows()
            Dim conv = CType(grdEmployeesView.GetRow(iSelectedRows), ResourceView)
            _SearchFilter.Users.Add(conv.Id.ACInt)
        Next

        Dim aAreas As New List(Of String)
        ' Duplicate entries are skipped, so checked items "A", "B", "A" give {"A", "B"}.
        For Each iArea As String In txtAreas.CheckedItems
            If Not aAreas.Any(Function(a) a = iArea) Then aAreas.Add(iArea)
        Next
        _SearchFilter.AreasSelecionadas = aAreas
        _SearchFilter.View = (cbView.EditValue)
        _SearchFilter.Grouping = (cbGrouping.EditValue)
        _SearchFilter.Refresh = BUtils.ACStr(txtRefresh.EditValue)
        ' The bounds of the last fetched interval are stored too, so a saved layout brings back
        ' the same time window.
        _SearchFilter.LastFetchedIntervalStart = lastFetchedInterval.Start
        _SearchFilter.LastFetchedIntervalEnd = lastFetchedInterval.End
        _SearchFilter.Description = BUtils.ACStr(txtDescription.EditValue)
        _SearchFilter.Subject = BUtils.ACStr(txtSubject.EditValue)
        _SearchFilter.AutoRefresh = txtAutoRefresh.Checked
    End Sub

    ''' <summary>
    ''' Applies a saved SearchFilter to the controls. This is the reverse of BuildFilter.
    ''' </summary>
    Private Sub UseFilterLayout()
        ' AInicializarFiltros stays True only while the area checks are being rebuilt and is reset
        ' right after.
        AInicializarFiltros = True
        ' Checking everything first makes CheckedIndices list every index. The loop keeps the
        ' indices whose value is one of the saved areas, then all are unchecked and only those are
        ' checked again. With item values {"1","2","3"} and saved {"2","9"}, only index 1 ends up
        ' checked.
        txtAreas.CheckAll()
        Dim LisMesmoEnum As New List(Of Integer)
        For Each AreaAtiva In txtAreas.CheckedIndices
            If _SearchFilter.AreasSelecionadas.Any(Function(a) a = CStr(txtAreas.GetItemValue(AreaAtiva))) Then
                LisMesmoEnum.Add(AreaAtiva)
            End If
        Next
        txtAreas.UnCheckAll()
        For Each qItem In LisMesmoEnum
            txtAreas.SetItemChecked(qItem, True)
        Next

        ' If none of the saved areas exists any more, for example saved {"9"}, all areas are
        ' checked rather than leaving the list empty.
        If txtAreas.CheckedIndices.Count = 0 Then
            txtAreas.CheckAll()
        End If


        AInicializarFiltros = False

        FilterUser(_SearchFilter.Users)

        ' For each resource ticked in the grid, the txtEmployees item with the same Id string is
        ' checked. This loop only adds checks and never removes them.
        For Each iResource In Resources.Where(Function(r) r.DataGridChecked)
            For i = 0 To txtEmployees.Items.Count - 1
                Dim rsc = DirectCast(txtEmployees.Items(i), DevExpress.XtraEditors.Controls.CheckedListBoxItem)
                Dim iconv = DirectCast(rsc.Value, DevExpress.XtraScheduler.UI.ResourceCheckedListBoxItem)
                If CStr(iconv.Resource.Id) = iResource.Id Then
                    If txtEmployees.Items(i).CheckState <> CheckState.Checked Then txtEmployees.Items(i).CheckState = CheckState.Checked
                End If
            Next
        Next

        ' The saved view and grouping values are cast back to the scheduler enums before being
        ' given to the combos.
        cbView.EditValue = CType(_SearchFilter.View, DevExpress.XtraScheduler.SchedulerViewType)
        cbGrouping.EditValue = CType(_SearchFilter.Grouping, DevExpress.XtraScheduler.SchedulerGroupType)
        txtRefresh.EditValue = _SearchFilter.Refresh
        lastFetchedInterval.Start = _SearchFilter.LastFetchedIntervalStart
        lastFetchedInterval.End = _SearchFilter.LastFetchedIntervalEnd
        txtSubject.EditValue = _SearchFilter.Subject
        txtDescription.EditValue = _SearchFilter.Description
        txtAutoRefresh.Checked = _SearchFilter.AutoRefresh

    End Sub
    ''' <summary>
    ''' Built on first access and then reused. Equipment is at index 0 and Employee at index 1, and
    ''' Initialize relies on those positions when it builds the type combo.
    ''' </summary>
    Public ReadOnly Property ResourceTypeHelper As List(Of NumericHelper)
        Get
            If _ResourceTypeHelper Is Nothing Then
                _ResourceTypeHelper = New List(Of NumericHelper) From
                    {
                        New NumericHelper With {.Identifier = ResourceType.Equipment, .Description = DictionaryController.Instance.GetDictionaryValue("Equipamento")},
                        New NumericHelper With {.Identifier = ResourceType.Employee, .Description = DictionaryController.Instance.GetDictionaryValue("Colaborador")}
                    }
            End If
            Return _ResourceTypeHelper
        End Get
    End Property

#Region "Events"
    Private Sub SchedulerControl_ActiveViewChanged(sender As Object, e As EventArgs) Handles schedulerControl.ActiveViewChanged
        ' Switching to Day view with a selection moves Date to the start of that selection.
        If schedulerControl.ActiveViewType = SchedulerViewType.Day AndAlso schedulerControl.SelectedInterval IsNot Nothing Then [Date] = schedulerControl.SelectedInterval.Start
    End Sub

    ''' <summary>
    ''' The view and grouping combos drive the scheduler directly, which is why Initialize first
    ''' sets them from the control.
    ''' </summary>
    Private Sub cbView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbView.SelectedIndexChanged
        schedulerControl.ActiveViewType = CType(cbView.EditValue, SchedulerViewType)
    End Sub

    Private Sub cbGrouping_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbGrouping.SelectedIndexChanged
        schedulerControl.GroupType = CType(cbGrouping.EditValue, DevExpress.XtraScheduler.SchedulerGroupType)
    End Sub

    ''' <summary>
    ''' Invokes every action in MenuItems with argument 0, whichever item was clicked. The actions
    ''' run over a copy made by ToList.
    ''' </summary>
    Public Sub MenuItems_Click(sender As Object, e As EventArgs)

        Dim AListaMenuItems As List(Of KeyValuePair(Of String, Action(Of Integer))) = MenuItems.ToList()

        AListaMenuItems.ForEach(Sub(m)
                                    m.Value.Invoke(0)
                                End Sub)

    End Sub


    ''' <summary>
    ''' Takes the responsibility behind the item whose check changed and keeps only its resources
    ''' that exist in Resources. It then selects or deselects their ids according to the new check
    ''' state. First throws if the item's value matches no responsibility.
    ''' </summary>
    Private Sub txtResponsabilities_ItemCheck(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles txtResponsabilities.ItemCheck
        ' Update locks on the scheduler and employee list mean the selection change is drawn once
        ' rather than per resource.
        schedulerControl.BeginUpdate()
        txtEmployees.BeginUpdate()
        Dim oListId As List(Of String) = Responsibilities.First(Function(R) R.Id = CStr(txtResponsabilities.GetItemValue(e.Index))).Resources.Where(Function(r) Resources.Any(Function(res) res.Id = r.Id)).Select(Function(rs) Resources.First(Function(res) res.Id = rs.Id).Id).ToList
        ChangeUsersSelectionById(oListId, e.State = CheckState.Checked)
        txtEmployees.EndUpdate()
        schedulerControl.EndUpdate()
    End Sub



    Private Sub txtResponsabilities_MouseUp(sender As Object, e As MouseEventArgs) Handles txtResponsabilities.MouseUp
        If e.Button = MouseButtons.Right Then
            ' A right click opens the menu with the All and None options for responsibilities.
            popupMenuResp.ShowPopup(MousePosition)
        End If
    End Sub

    ''' <summary>
    ''' CheckAll runs under the same update locks as a single item check, so the employee and
    ''' scheduler changes it triggers are drawn once.
    ''' </summary>
    Private Sub btnAllResp_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAllResp.ItemClick
        schedulerControl.BeginUpdate()
        txtEmployees.BeginUpdate()
        txtResponsabilities.CheckAll()
        txtEmployees.EndUpdate()
        schedulerControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' UnCheckAll runs under the same update locks as CheckAll, for the same reason.
    ''' </summary>
    Private Sub btnNoneResp_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnNoneResp.ItemClick
        schedulerControl.BeginUpdate()
        txtEmployees.BeginUpdate()
        txtResponsabilities.UnCheckAll()
        txtEmployees.EndUpdate()
        schedulerControl.EndUpdate()
    End Sub

#End Region

End Class
End Namespace
