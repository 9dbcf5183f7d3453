' Base class that lets the AI text behaviors work on the main GridView of a GridControl. It hooks
' the view's popup menu so behaviors can add items, and it reports the grid's data as
' semicolon-separated CSV text. It always asks for a dialog. Register ties the custom-prompt grid
' behavior to the GridControl type. The constructor subscribes to the menu event, and Dispose
' unsubscribes before dropping the grid reference.
Imports DevExpress.Utils.Behaviors
Imports DevExpress.AIIntegration
Imports DevExpress.AIIntegration.WinForms
Imports DevExpress.AIIntegration.Internal
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Views.Grid
Imports System.IO
Imports System.Text
Imports DevExpress.XtraGrid

Public MustInherit Class GridViewTextModificationBehaviorSourceBase
    Inherits ChangeTextBehaviorSourceBase

    Protected gridControl As GridControl

    Public Shared Sub Register()
        BehaviorManager.Register(Of GridControl, CustomPromptGrelhaBehavior, CustomPromptGrelhaBehaviorSource)(Function(ByVal source) New CustomPromptGrelhaBehaviorSource(source))
    End Sub


    Public Overrides ReadOnly Property UseDialog As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' DirectCast gives Nothing when MainView is Nothing, which the constructor and Dispose check
    ''' before touching the menu event.
    ''' </summary>
    Public ReadOnly Property View As GridView
        Get
            Return DirectCast(gridControl.MainView, GridView)
        End Get
    End Property

    Public Overrides ReadOnly Property Control As Control
        Get
            Return gridControl
        End Get
    End Property

    Public Overrides ReadOnly Property ControlButtons As Desktop.CustomAIRequestControlButtons
        Get
            Return Desktop.CustomAIRequestControlButtons.Custom
        End Get
    End Property

    ''' <summary>
    ''' The selection argument is ignored, so the operation is allowed whenever the grid has any
    ''' data source.
    ''' </summary>
    Public Overrides ReadOnly Property IsOperationAllowed As Boolean
        Get
            Return GetMenuEnabled(Nothing)
        End Get
    End Property

    Protected Sub New(ByVal source As GridControl)
        gridControl = source

        If View IsNot Nothing Then
            AddHandler View.PopupMenuShowing, AddressOf OnPopupMenuShowing
        End If
    End Sub

    Protected Overridable Function GetMenuEnabled(ByVal selection As DocumentRange) As Boolean

        Return gridControl.DataSource IsNot Nothing
    End Function

    Private Sub OnPopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs)
        ' A grid that has its own ContextMenuStrip gets no AI menu items.
        If gridControl.ContextMenuStrip IsNot Nothing Then

            Return
        End If
        ' Creates a grid menu when the view supplies none, so the customization has a menu to
        ' fill.
        If e.Menu Is Nothing Then
            e.Menu = New DevExpress.XtraGrid.Menu.GridViewMenu(DirectCast(sender, GridView))
        End If

        RaiseCustomizeMenu(sender, New CustomizeMenuEventArgs())
    End Sub

    Public Overrides Sub Dispose()
        If gridControl IsNot Nothing Then
            If View IsNot Nothing Then
                ' Unsubscribes before gridControl is cleared, because View reads through
                ' gridControl. A second Dispose call skips this block and OnDisposing.
                RemoveHandler View.PopupMenuShowing, AddressOf OnPopupMenuShowing
            End If
            OnDisposing()
        End If

        gridControl = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub OnDisposing()
    End Sub

    Public Overrides Function GetText() As String

        Dim result As String = String.Empty

        Using memStream As New MemoryStream()
            ' Exports the whole view as text with ";" between cells, so a row with cells A and 7
            ' becomes "A;7". The UTF-8 bytes are then decoded back into the result.
            View.ExportToCsv(memStream, New CsvExportOptions() With {
                .TextExportMode = TextExportMode.Text,
                .Encoding = Encoding.UTF8,
            .Separator = ";"})
            result = Encoding.UTF8.GetString(memStream.ToArray())
        End Using

        Return result
    End Function


End Class
