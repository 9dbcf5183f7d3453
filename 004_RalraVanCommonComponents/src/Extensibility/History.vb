' Shows the change history of the controller's current attribute in a read-only grid popup.
' Initialize stores the controller, configures the grid and binds it to that attribute's
' AttributeHistory list through RefreshDataSource. The grid handlers pass the Value column's
' display text and editor to the shared Extensibility drawing helpers. A right-click on an HTML
' attribute row that has RTF text shows a single menu item that opens the RTF in a read-only
' editor. A double-click on a File attribute row raises FicheiroAAbrir. Every grid handler returns
' early until Initialize has supplied a controller.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Utils.Menu
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports Lanletia.Shared.Libraries.Extensibility
Imports DevExpress.Utils

Namespace Extensibility
Public Class History
    Inherits APopUpForm

    ''' <summary>
    ''' Set only by Initialize. While it is Nothing, the grid handlers do nothing and
    ''' RefreshDataSource empties the grid.
    ''' </summary>
    Private Property Controller As Lanletia.Shared.Libraries.ExtensibilityController
    Public Property HistoryList As List(Of AttributeChange)

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Only the Value column gets custom text. It is formatted by Extensibility.DrawCellText
    ''' according to the controller's current attribute, not each row's own data.
    ''' </summary>
    Private Sub grdViewExtensibility_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles grdViewExtensibility.CustomColumnDisplayText
        If Controller Is Nothing Then Exit Sub
        Select Case e.Column.FieldName
            Case "Value"
                Dim CurrentAttribute As Lanletia.Shared.Libraries.Extensibility.Attribute = Controller.Attribute
                If CurrentAttribute IsNot Nothing Then
                    Extensibility.DrawCellText(CurrentAttribute, DirectCast(sender, GridView), e)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Picks the in-cell editor for the Value column through Extensibility.DrawCell. The
    ''' controller's connection string, user, module name and attribute lists are passed through to
    ''' that helper.
    ''' </summary>
    Private Sub grdViewExtensibility_CustomRowCellEdit(sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles grdViewExtensibility.CustomRowCellEdit
        If Controller Is Nothing Then Exit Sub
        Select Case e.Column.FieldName
            Case "Value"
                Dim CurrentAttribute As Lanletia.Shared.Libraries.Extensibility.Attribute = Controller.Attribute
                If CurrentAttribute IsNot Nothing Then
                    Extensibility.DrawCell(CurrentAttribute, CType(sender, GridView), e, True, True, Nothing, Nothing, Controller.ConnectionString, Controller.UserId, Controller.ModuleName, Controller.AtributosSql, Nothing, Controller.Attributes)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The controller must be stored before RefreshDataSource runs, because that method reads it to
    ''' choose the data source. AllowUpdate is False, so the history is view-only.
    ''' </summary>
    Public Sub Initialize(Controller As Lanletia.Shared.Libraries.ExtensibilityController)
        Me.Controller = Controller
        Me.grdExtensibility.SetBaseConfiguration()
        Me.grdExtensibility.AllowGroup = False
        Me.grdExtensibility.AllowUpdate = False
        Me.grdExtensibility.ShowVerticalLines = DefaultBoolean.False
        Me.grdExtensibility.ShowIndicator = True
        Me.grdViewExtensibility.OptionsDetail.EnableMasterViewMode = False
        Me.grdViewExtensibility.OptionsNavigation.EnterMoveNextColumn = True
        RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Rebinds to the current attribute's history each time it is called. With no controller the
    ''' source is set to Nothing, so the grid shows no rows.
    ''' </summary>
    Public Sub RefreshDataSource()
        If Controller IsNot Nothing Then
            Me.grdExtensibility.DataSource = Controller.Attribute.AttributeHistory
            Me.grdExtensibility.RefreshDataSource()
        Else
            Me.grdExtensibility.DataSource = Nothing
            Me.grdExtensibility.RefreshDataSource()
        End If
    End Sub

    ''' <summary>
    ''' The payload comes from the Tag set by CreateExtensibilityMenuItem. ViewRtf is the only
    ''' operation handled, and it opens the row's RTF in a modal popup.
    ''' </summary>
    Public Sub OnExtensibilityMenuItemClick(sender As Object, e As EventArgs)
        Dim mi As ExtensibilityMenuColumnInfo = DirectCast(CType(sender, DXMenuCheckItem).Tag, ExtensibilityMenuColumnInfo)
        If mi Is Nothing Then Return
        Select Case mi.Operation
            Case ExtensibilityMenuColumnInfo.enumOperation.ViewRtf
                Dim attrib As AttributeChange = mi.AttributeChange
                Dim Editor As New MyRichTextEditor With {.Dock = DockStyle.Fill, .ReadOnly = True}
                Editor.RtfText = attrib.ValueRtf
                Dim Rc As RichEditControl = Editor.MyObjRichTextEditor
                ' Only the first section's page is changed, to landscape A5, before the editor is
                ' shown.
                Rc.Document.Sections(0).Page.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
                Rc.Document.Sections(0).Page.Landscape = True
                ' Using disposes the popup once ShowDialog returns. The editor is a child control,
                ' so it is disposed with the form.
                Using PopUp As New APopUpForm With {.Text = My.Resources.Errors.TextEditor, .Width = 880, .Height = 660}
                    PopUp.Controls.Add(Editor)
                    PopUp.ShowDialog()
                End Using
        End Select
    End Sub

    ''' <summary>
    ''' Stored in a menu item's Tag so the click handler knows which history row and which operation
    ''' were chosen.
    ''' </summary>
    Public Class ExtensibilityMenuColumnInfo

        Public AttributeChange As AttributeChange
        Public Operation As enumOperation

        Public Sub New(ByRef AttributeChange As AttributeChange, Operation As enumOperation)
            Me.AttributeChange = AttributeChange
            Me.Operation = Operation
        End Sub

        Public Enum enumOperation
            ViewRtf = 1
        End Enum

    End Class

    ''' <summary>
    ''' Raised by a double-click on a File attribute row, with that row's ValueRtf as the path.
    ''' </summary>
    Public Delegate Sub FicheiroAAbrirEventHandler(ByRef path As String)

    Public Event FicheiroAAbrir As FicheiroAAbrirEventHandler

    ''' <summary>
    ''' Creates an unchecked check item whose click goes to OnExtensibilityMenuItemClick.
    ''' </summary>
    Public Function CreateExtensibilityMenuItem(Caption As String, ByRef Attribute As AttributeChange, Image As Image, Operation As ExtensibilityMenuColumnInfo.enumOperation, BeginGroup As Boolean) As DXMenuCheckItem
        Dim Itm As New DXMenuCheckItem(Caption, False, Image, AddressOf OnExtensibilityMenuItemClick)
        Itm.Tag = New ExtensibilityMenuColumnInfo(Attribute, Operation)
        Itm.BeginGroup = BeginGroup
        Return Itm
    End Function

    ''' <summary>
    ''' The hit test only confirms that the click was inside a row; the row used is the focused one.
    ''' The default menu is cleared and replaced only for HTML attributes whose row has RTF text;
    ''' otherwise it is left as is.
    ''' </summary>
    Private Sub grdViewExtensibility_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles grdViewExtensibility.PopupMenuShowing
        If Controller Is Nothing Then Exit Sub
        With DirectCast(sender, GridView)
            Dim RowHi As GridHitInfo = .CalcHitInfo(e.Point)
            If RowHi.InRow Then
                Dim row As AttributeChange = .GetRow(.FocusedRowHandle)
                If row Is Nothing Then Exit Sub
                If Controller.Attribute.Type = Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.HTML AndAlso Not String.IsNullOrEmpty(row.ValueRtf) Then
                    With e.Menu
                        .Items.Clear()
                        .Items.Add(CreateExtensibilityMenuItem(My.Resources.Errors.SeeRTF, row, txtImageCollection.Images(0), ExtensibilityMenuColumnInfo.enumOperation.ViewRtf, False))
                    End With
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Only File-typed attributes react, and only when the focused row's ValueRtf is non-empty.
    ''' That text is the value handed to FicheiroAAbrir subscribers.
    ''' </summary>
    Private Sub grdViewExtensibility_DoubleClick(sender As Object, e As EventArgs) Handles grdViewExtensibility.DoubleClick
        If Controller Is Nothing Then Exit Sub
        Dim EvtArgs As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        With DirectCast(sender, GridView)
            Dim RowHi As GridHitInfo = .CalcHitInfo(EvtArgs.Location)
            If RowHi.InRow Then
                Dim row As AttributeChange = .GetRow(.FocusedRowHandle)
                If row Is Nothing Then Exit Sub
                If (Controller.Attribute.Type = Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.File) OrElse (Controller.Attribute.Type = Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.File) Then
                    If Not String.IsNullOrEmpty(row.ValueRtf) Then
                        RaiseEvent FicheiroAAbrir(row.ValueRtf)
                    End If
                End If
            End If
        End With
    End Sub

End Class
End Namespace
