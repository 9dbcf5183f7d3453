// Stand-in for DevExpress XtraGrid GridView (WinForms): the tabular view - options, row/cell styles, context menus, row clicks,
// summaries and the event argument types of DevExpress.XtraGrid.Views.Grid.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Menu;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum DetailExpandButtonMode { Default, AlwaysEnabled, CheckDefaultDetail, CheckAllDetails }
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public enum GridFindPanelLocation { Default, Top, Bottom, Panel, GroupPanel }
    public enum GridMenuType { User, Summary, Column, Group, Row, AutoFilter }
    public enum GridMultiSelectMode { RowSelect, CellSelect, CheckBoxRowSelect }
    public enum GroupDrawMode { Default, Standard, Office }
    public enum GroupFooterShowMode { Hidden, VisibleIfExpanded, VisibleAlways }
    public enum NewItemRowPosition { None, Top, Bottom }

    /// <summary>Stand-in: the grid's tabular view.</summary>
    public partial class GridView : ColumnView
    {
        public GridView() { }
        public GridView(GridControl ownerGrid) { GridControl = ownerGrid; }

        GridOptionsBehavior optionsBehavior;
        public GridOptionsBehavior OptionsBehavior => optionsBehavior ??= new GridOptionsBehavior { View = this };
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
        public GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();
        public GridOptionsFind OptionsFind { get; } = new GridOptionsFind();
        public GridOptionsLayout OptionsLayout { get; } = new GridOptionsLayout();
        public GridOptionsMenu OptionsMenu { get; } = new GridOptionsMenu();
        public GridOptionsNavigation OptionsNavigation { get; } = new GridOptionsNavigation();
        public GridOptionsScrollAnnotations OptionsScrollAnnotations { get; } = new GridOptionsScrollAnnotations();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsPrint OptionsPrint { get; } = new GridOptionsPrint();
        public GridOptionsFilter OptionsFilter { get; } = new GridOptionsFilter();
        public GridOptionsClipboard OptionsClipboard { get; } = new GridOptionsClipboard();
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public ScrollVisibility HorzScrollVisibility { get; set; }
        public int RowHeight { get; set; } = -1;
        public int ColumnPanelRowHeight { get; set; } = -1;
        public DetailExpandButtonMode DetailExpandButtonMode { get; set; }
        public object Images { get; set; }
        public bool IsMasterTabEnabled => OptionsDetail.EnableMasterViewMode;

        internal override bool OptionsBehaviorEditable => OptionsBehavior.Editable && !OptionsBehavior.ReadOnly;
        internal override bool MultiSelect => OptionsSelection.MultiSelect;
        internal override bool AutoPopulate => OptionsBehavior.AutoPopulateColumns;
        internal override bool AllowsNewRows => OptionsBehavior.AllowAddRows != DefaultBoolean.False && OptionsView.NewItemRowPosition != NewItemRowPosition.None && OptionsBehavior.Editable;

        public event RowCellStyleEventHandler RowCellStyle;
        public event RowStyleEventHandler RowStyle;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event RowClickEventHandler RowClick;
        public event CustomRowCellEditEventHandler CustomRowCellEdit;
        public event CustomRowCellEditEventHandler CustomRowCellEditForEditing;
        public event RowCellCustomDrawEventHandler CustomDrawCell;
        public event CustomSummaryEventHandler CustomSummaryCalculate;
        public event EventHandler MasterRowExpanded;
        public event FilterPopupExcelCustomizeTemplateEventHandler FilterPopupExcelCustomizeTemplate;
        public GridGroupSummaryItemCollection GroupSummary { get; } = new GridGroupSummaryItemCollection();

        /// <summary>The selected cells: every visible cell of the selected rows.</summary>
        public GridCell[] GetSelectedCells() => GetSelectedRows().SelectMany(h => VisibleColumns.Select(c => new GridCell(h, c))).ToArray();
        /// <summary>
        /// This returns every visible column's cell for the row, whether or not it is selected.
        /// DevExpress returns only the row's selected cells.
        /// </summary>
        public GridCell[] GetSelectedCells(int rowHandle) => VisibleColumns.Select(c => new GridCell(rowHandle, c)).ToArray();

        /// <summary>Copies the selected cells' display texts, tab-separated a row a line, with the captions first when the clipboard options (or, left
        /// at Default, OptionsBehavior) ask for column headers. Ctrl+C in the grid does the same.</summary>
        public void CopyToClipboard()
        {
            var cells = GetSelectedCells();
            if (OptionsClipboard.AllowCopy == DefaultBoolean.False || cells.Length == 0) return;
            bool headers = OptionsClipboard.CopyColumnHeaders == DefaultBoolean.Default ? OptionsBehavior.CopyToClipboardWithColumnHeaders : OptionsClipboard.CopyColumnHeaders == DefaultBoolean.True;
            var lines = cells.GroupBy(c => c.RowHandle).Select(r => string.Join("\t", r.Select(c => GetRowCellDisplayText(c.RowHandle, c.Column)))).ToList();
            if (headers) lines.Insert(0, string.Join("\t", cells.Select(c => c.Column).Distinct().Select(c => c.GetCaption())));
            Clipboard.SetText(string.Join(Environment.NewLine, lines));
        }

        /// <summary>
        /// Widths come from the caption text alone plus a fixed margin. DevExpress BestFitColumns
        /// also measures the cell contents.
        /// </summary>
        public void BestFitColumns() { foreach (var c in VisibleColumns) c.Width = Math.Max(c.MinWidth, TextRenderer.MeasureText(c.GetCaption(), SystemFonts.DefaultFont).Width + 24); }
        /// <summary>
        /// The flag is ignored, and every visible column is fitted the same way.
        /// </summary>
        public void BestFitColumns(bool fitOnlyVisibleRows) => BestFitColumns();
        /// <summary>
        /// The master-detail members do nothing, and GetMasterRowExpanded always reports false. In
        /// DevExpress they collapse, expand and report the state of the detail views.
        /// </summary>
        public void CollapseAllDetails() { }
        public bool GetMasterRowExpanded(int rowHandle) => false;
        public void SetMasterRowExpanded(int rowHandle, bool expand) { }
        public void SetMasterRowExpanded(int rowHandle, int relationIndex, bool expand) { }
        public void SetMasterRowExpandedEx(int rowHandle, int relationIndex, bool expand) { }
        /// <summary>
        /// These do nothing here. In DevExpress they open the column customization form, the
        /// loading panel, the find panel and the expression editor.
        /// </summary>
        public void ColumnsCustomization() { }
        public void ShowCustomization() { }
        public void ShowLoadingPanel() { }
        public void HideLoadingPanel() { }
        public void ShowFindPanel() { }
        public void ShowUnboundExpressionEditor(GridColumn column) { }
        /// <summary>
        /// Only the table's row is invalidated, and only when the view has a GridControl.
        /// </summary>
        public void InvalidateRow(int rowHandle) => GridControl?.Table.InvalidateRow(rowHandle);
        /// <summary>
        /// This is empty here. DevExpress recalculates the footer totals.
        /// </summary>
        public void UpdateTotalSummary() { }

        /// <summary>Computes a column summary over the rows shown.</summary>
        internal object CalcSummary(GridColumnSummaryItem item)
        {
            string field = string.IsNullOrEmpty(item.FieldName) ? item.Column?.FieldName : item.FieldName;
            var vals = Enumerable.Range(0, RowCount).Select(h => GetRowCellValue(h, field)).Where(v => v != null && !(v is DBNull)).ToList();
            decimal Num(object v) { try { return Convert.ToDecimal(v); } catch (Exception) { return 0m; } }
            switch (item.SummaryType)
            {
                case SummaryItemType.Count: return RowCount;
                case SummaryItemType.Sum: return vals.Sum(Num);
                case SummaryItemType.Average: return vals.Count == 0 ? (object)null : vals.Average(Num);
                case SummaryItemType.Min: return vals.Count == 0 ? null : vals.OrderBy(v => v, Comparer<object>.Create(FilterCriteria.Cmp)).First();
                case SummaryItemType.Max: return vals.Count == 0 ? null : vals.OrderBy(v => v, Comparer<object>.Create(FilterCriteria.Cmp)).Last();
                case SummaryItemType.Custom:
                    var e = new CustomSummaryEventArgs { Item = item, SummaryProcess = CustomSummaryProcess.Start };
                    CustomSummaryCalculate?.Invoke(this, e);
                    // Between Calculate calls the loop changes only SummaryProcess on the shared
                    // arguments, so handlers are not told which row is current. DevExpress passes
                    // each row's handle and value.
                    for (int h = 0; h < RowCount; h++) { e.SummaryProcess = CustomSummaryProcess.Calculate; CustomSummaryCalculate?.Invoke(this, e); }
                    e.SummaryProcess = CustomSummaryProcess.Finalize;
                    CustomSummaryCalculate?.Invoke(this, e);
                    return e.TotalValue;
            }
            return null;
        }

        internal DevExpress.XtraEditors.Repository.RepositoryItem EditorFor(int rowHandle, GridColumn column)
        {
            var e = new CustomRowCellEditEventArgs(rowHandle, column, column.ColumnEdit);
            CustomRowCellEdit?.Invoke(this, e);
            CustomRowCellEditForEditing?.Invoke(this, e);
            return e.RepositoryItem;
        }

        internal void StyleCell(DataGridViewCellFormattingEventArgs cell, GridColumn column)
        {
            if (column == null || !IsValidRowHandle(cell.RowIndex)) return;
            var row = new RowStyleEventArgs(cell.RowIndex);
            RowStyle?.Invoke(this, row);
            var e = new RowCellStyleEventArgs(cell.RowIndex, column, GetRowCellValue(cell.RowIndex, column));
            CopyLook(row.Appearance, e.Appearance);
            RowCellStyle?.Invoke(this, e);
            var draw = new RowCellCustomDrawEventArgs(cell.RowIndex, column, e.CellValue, Convert.ToString(cell.Value));
            CustomDrawCell?.Invoke(this, draw);
            if (draw.DisplayText != Convert.ToString(cell.Value)) { cell.Value = draw.DisplayText; cell.FormattingApplied = true; }
            if (!e.Appearance.BackColor.IsEmpty) cell.CellStyle.BackColor = e.Appearance.BackColor;
            if (!e.Appearance.ForeColor.IsEmpty) cell.CellStyle.ForeColor = e.Appearance.ForeColor;
            if (e.Appearance.Font != null) cell.CellStyle.Font = e.Appearance.Font;
        }

        private static void CopyLook(AppearanceObject from, AppearanceObject to)
        {
            to.BackColor = from.BackColor; to.ForeColor = from.ForeColor; to.Font = from.Font;
        }

        internal void RaiseRowClick(DataGridViewCellMouseEventArgs e)
        {
            // The hit info always reports RowCell at the clicked row index, whichever part of the
            // row was clicked, rather than a computed hit test.
            var hi = new GridHitInfo { RowHandle = e.RowIndex, HitTest = GridHitTest.RowCell };
            RowClick?.Invoke(this, new RowClickEventArgs(new MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta), e.RowIndex) { HitInfo = hi });
        }

        /// <summary>The arguments of the PopupMenuShowing being raised (the AI sources' CustomizeMenu fills its menu).</summary>
        internal PopupMenuShowingEventArgs MenuShowing;

        /// <summary>Raises PopupMenuShowing for the point clicked and shows the menu the handlers leave.</summary>
        internal void ShowPopupMenu(Point pt)
        {
            var hi = CalcHitInfo(pt);
            GridViewMenu menu = null;
            var type = GridMenuType.User;
            if (hi.InColumnPanel) { type = GridMenuType.Column; menu = new GridViewColumnMenu(this) { Column = hi.Column }; }
            else if (hi.InRow) { type = GridMenuType.Row; menu = new GridViewMenu(this); if (hi.RowHandle != FocusedRowHandle) FocusedRowHandle = hi.RowHandle; }
            var e = new PopupMenuShowingEventArgs(menu, hi, type, pt);
            MenuShowing = e;
            try { PopupMenuShowing?.Invoke(this, e); } finally { MenuShowing = null; }
            if (e.Allow && e.Menu != null && e.Menu.Items.Count > 0 && GridControl != null)
                DevExpress.Utils.Menu.MenuManagerHelper.StandardEx?.ShowPopupMenu(e.Menu, GridControl, pt);
        }

        internal override XElement ViewOptionsXml() => new XElement("Options",
            new XAttribute("ColumnAutoWidth", OptionsView.ColumnAutoWidth), new XAttribute("ShowFooter", OptionsView.ShowFooter),
            new XAttribute("ShowGroupPanel", OptionsView.ShowGroupPanel), new XAttribute("ShowAutoFilterRow", OptionsView.ShowAutoFilterRow));

        internal override void ApplyViewOptionsXml(XElement e)
        {
            if (e == null) return;
            OptionsView.ColumnAutoWidth = (bool?)e.Attribute("ColumnAutoWidth") ?? OptionsView.ColumnAutoWidth;
            OptionsView.ShowFooter = (bool?)e.Attribute("ShowFooter") ?? OptionsView.ShowFooter;
            OptionsView.ShowGroupPanel = (bool?)e.Attribute("ShowGroupPanel") ?? OptionsView.ShowGroupPanel;
            OptionsView.ShowAutoFilterRow = (bool?)e.Attribute("ShowAutoFilterRow") ?? OptionsView.ShowAutoFilterRow;
        }
    }

    // ---- options (cosmetic except Editable, ReadOnly, MultiSelect, AllowAddRows, NewItemRowPosition, AutoPopulateColumns) ----
    public partial class GridOptionsBehavior
    {
        internal GridView View;
        bool editable = true;
        /// <summary>Applied to the shown table at once.</summary>
        public bool Editable { get => editable; set { editable = value; View?.SyncTable(); } }
        public bool ReadOnly { get; set; }
        public DefaultBoolean AllowAddRows { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean AllowDeleteRows { get; set; } = DefaultBoolean.Default;
        public bool AutoPopulateColumns { get; set; } = true;
        public bool CopyToClipboardWithColumnHeaders { get; set; } = true;
        public object UnboundColumnExpressionEditorMode { get; set; }
    }
    public partial class GridOptionsView
    {
        public bool ColumnAutoWidth { get; set; } = true;
        public bool RowAutoHeight { get; set; }
        public bool ShowAutoFilterRow { get; set; }
        public bool ShowColumnHeaders { get; set; } = true;
        public bool ShowFooter { get; set; }
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
        public DefaultBoolean ShowVerticalLines { get; set; } = DefaultBoolean.Default;
        public bool EnableAppearanceEvenRow { get; set; }
        public DefaultBoolean AllowCellMerge { get; set; }
        public GroupDrawMode GroupDrawMode { get; set; }
        public GroupFooterShowMode GroupFooterShowMode { get; set; }
        public NewItemRowPosition NewItemRowPosition { get; set; }
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
    }
    public partial class GridOptionsSelection
    {
        public bool MultiSelect { get; set; }
        public GridMultiSelectMode MultiSelectMode { get; set; }
        public int CheckBoxSelectorColumnWidth { get; set; }
        public string CheckBoxSelectorField { get; set; } = "";
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public DefaultBoolean EnableAppearanceHotTrackedRow { get; set; } = DefaultBoolean.Default;
    }
    public partial class GridOptionsDetail
    {
        public bool EnableMasterViewMode { get; set; } = true;
        public DetailExpandButtonMode SmartDetailExpandButtonMode { get; set; }
    }
    public partial class GridOptionsFind
    {
        public bool AllowFindPanel { get; set; } = true;
        public DefaultBoolean AllowFindInExpandedDetails { get; set; } = DefaultBoolean.Default;
        public bool AlwaysVisible { get; set; }
        public object Behavior { get; set; }
        public GridFindPanelLocation FindPanelLocation { get; set; }
        public bool ShowClearButton { get; set; } = true;
        public bool ShowFindButton { get; set; } = true;
    }
    public partial class GridOptionsLayout
    {
        public OptionsLayoutGridColumns Columns { get; } = new OptionsLayoutGridColumns();
    }
    public partial class OptionsLayoutGridColumns
    {
        public bool AddNewColumns { get; set; } = true;
        public bool RemoveOldColumns { get; set; } = true;
        public bool StoreAllOptions { get; set; }
    }
    public partial class GridOptionsMenu
    {
        public bool ShowConditionalFormattingItem { get; set; }
        public bool ShowGroupSummaryEditorItem { get; set; }
        public object ShowSummaryItemMode { get; set; }
    }
    public partial class GridOptionsNavigation
    {
        public bool EnterMoveNextColumn { get; set; }
    }
    public partial class GridOptionsScrollAnnotations
    {
        public DefaultBoolean ShowErrors { get; set; }
        public DefaultBoolean ShowFocusedRow { get; set; }
        public DefaultBoolean ShowSelectedRows { get; set; }
    }
    public partial class GridOptionsCustomization
    {
        public bool AllowSort { get; set; } = true;
    }
    public partial class GridOptionsPrint
    {
        public bool AutoWidth { get; set; } = true;
        public bool PrintDetails { get; set; }
    }
    public partial class GridOptionsFilter
    {
    }
    public partial class GridOptionsClipboard
    {
        public DefaultBoolean AllowCopy { get; set; }
        public DefaultBoolean CopyColumnHeaders { get; set; }
    }

    /// <summary>Stand-in: a GridView's appearances (cosmetic).</summary>
    public partial class GridViewAppearances
    {
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
    }

    // ---- event arguments ----
    public partial class RowCellStyleEventArgs : EventArgs
    {
        public RowCellStyleEventArgs(int rowHandle, GridColumn column, object cellValue) { RowHandle = rowHandle; Column = column; CellValue = cellValue; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object CellValue { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }
    public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);

    public partial class RowStyleEventArgs : EventArgs
    {
        public RowStyleEventArgs(int rowHandle) { RowHandle = rowHandle; }
        public int RowHandle { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }
    public delegate void RowStyleEventHandler(object sender, RowStyleEventArgs e);

    public partial class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(GridViewMenu menu, GridHitInfo hitInfo, GridMenuType menuType, Point point) { Menu = menu; HitInfo = hitInfo; MenuType = menuType; Point = point; }
        public GridViewMenu Menu { get; set; }
        public GridHitInfo HitInfo { get; }
        public GridMenuType MenuType { get; }
        public Point Point { get; }
        public bool Allow { get; set; } = true;
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public partial class RowClickEventArgs : MouseEventArgs
    {
        public RowClickEventArgs(MouseEventArgs me, int rowHandle) : base(me.Button, me.Clicks, me.X, me.Y, me.Delta) { RowHandle = rowHandle; }
        public int RowHandle { get; }
        public GridHitInfo HitInfo { get; internal set; }
        public bool Handled { get; set; }
        public Point Location => new Point(X, Y);
    }
    public delegate void RowClickEventHandler(object sender, RowClickEventArgs e);

    public partial class CustomRowCellEditEventArgs : EventArgs
    {
        public CustomRowCellEditEventArgs(int rowHandle, GridColumn column, DevExpress.XtraEditors.Repository.RepositoryItem repositoryItem) { RowHandle = rowHandle; Column = column; RepositoryItem = repositoryItem; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public DevExpress.XtraEditors.Repository.RepositoryItem RepositoryItem { get; set; }
        public object CellValue { get; internal set; }
    }
    public delegate void CustomRowCellEditEventHandler(object sender, CustomRowCellEditEventArgs e);

    public partial class InitNewRowEventArgs : EventArgs
    {
        public InitNewRowEventArgs(int rowHandle) { RowHandle = rowHandle; }
        public int RowHandle { get; }
    }
    public delegate void InitNewRowEventHandler(object sender, InitNewRowEventArgs e);

    public enum InsertType { None, Before, After, AsChild }

    /// <summary>Stand-in: drag-over information for a grid (drag and drop between rows).</summary>
    public partial class DragOverGridEventArgs : EventArgs
    {
        public DragDropEffects Action { get; set; }
        public Cursor Cursor { get; set; } = Cursors.Default;
        public bool Handled { get; set; }
        public InsertType InsertType { get; set; }
        public object InsertIndicatorLocation { get; set; }
        /// <summary>
        /// The argument is ignored, and a new object with default values is returned. DevExpress
        /// reads the insert position and drop effect from the drag event.
        /// </summary>
        public static DragOverGridEventArgs GetDragOverGridEventArgs(object dragOverEventArgs) => new DragOverGridEventArgs();
    }

    /// <summary>Stand-in: the Excel-style filter popup's template customization (the popup is not shown by the stand-in).</summary>
    public delegate void FilterPopupExcelCustomizeTemplateEventHandler(object sender, FilterPopupExcelCustomizeTemplateEventArgs e);

    /// <summary>Stand-in: the group summary items of a view.</summary>
    public partial class GridGroupSummaryItemCollection : System.Collections.ObjectModel.Collection<GridGroupSummaryItem>
    {
        public GridGroupSummaryItem Add(SummaryItemType summaryType, string fieldName) { var i = new GridGroupSummaryItem { SummaryType = summaryType, FieldName = fieldName ?? "" }; Add(i); return i; }
        /// <summary>
        /// showInColumn is ignored. DevExpress uses it to show the group summary in that column's
        /// group footer.
        /// </summary>
        public GridGroupSummaryItem Add(SummaryItemType summaryType, string fieldName, GridColumn showInColumn) => Add(summaryType, fieldName);
    }
    public partial class GridGroupSummaryItem : GridColumnSummaryItem { }

    public partial class FilterPopupExcelCustomizeTemplateEventArgs : EventArgs
    {
        public GridColumn Column { get; internal set; }
        /// <summary>
        /// Both editors are always null here. DevExpress returns the filter popup's value editors.
        /// </summary>
        public Control GetFromValueEditor() => null;
        public Control GetToValueEditor() => null;
    }
}
