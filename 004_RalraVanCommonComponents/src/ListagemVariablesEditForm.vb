' Pop-up dialog that lists Key objects in a two-column grid and can also show a read-only timeout.
' In the grid the name is fixed and the value can be edited. The caller sets Variables and
' timeoutConfigurado after construction and before showing the form. OnLoad then binds the grid to
' that list, and OnShown decides whether the timeout row appears. Escape ends the dialog with
' Cancel, and the save event of the OK/cancel control ends it with OK.
Imports RalraVan.CommonComponents.Extensions
Imports DevExpress.XtraEditors
Imports Lanletia.GalveTor.Shared.Libraries
Imports System.ComponentModel

Public Class ListagemVariablesEditForm
    Inherits APopUpForm

    ''' <summary>
    ''' Rows to display. The caller may replace this list before the form loads, and the grid binds
    ''' to whichever list is set at that point.
    ''' </summary>
    Public Property Variables As New List(Of Key)
    ''' <summary>
    ''' When Nothing, the timeout row is hidden. Otherwise its value is shown read-only.
    ''' </summary>
    Public Property timeoutConfigurado As Integer?
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Replaces the binding made in the constructor, which wrapped the list present at
        ' construction, so a list assigned by the caller afterwards is the one shown.
        Me.grdVariables.DataSource = Variables
    End Sub
    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        MyBase.OnKeyUp(e)

        If e.KeyCode = Keys.Escape Then DialogResult = DialogResult.Cancel
    End Sub
    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.grdVariables.SetBaseConfiguration()
        Me.grdVariables.AllowUpdate = True

        With Me.grdVariablesView
            .OptionsView.ShowFooter = False
            .OptionsView.ShowIndicator = True
            .OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.True
            ' Columns are not generated from the properties of Key, so only the two columns added
            ' below appear.
            .OptionsBehavior.AutoPopulateColumns = False
        End With

        Me.grdVariablesView.AddColumn(New Extensions.Column() With {
                                     .FieldName = "Name",
                                     .Caption = "Variável",
                                     .Width = 80,
                                     .Visible = True
                                   })

        Me.grdVariablesView.AddColumn(New Extensions.Column() With {
                                        .FieldName = "Value",
                                        .Caption = "Valor",
                                        .Width = 80,
                                        .Visible = True
                                   })

        ' Only the Value column accepts edits in the grid.
        Me.grdVariablesView.Columns("Name").OptionsColumn.AllowEdit = False
        Me.grdVariables.DataSource = New BindingList(Of Key)(Variables)
        txtTimeout.ReadOnly = True
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)

        ' Visibility is settled here, not in the constructor, because the caller sets
        ' timeoutConfigurado after construction.
        If timeoutConfigurado.HasValue Then
            lciTimeout.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
        Else
            lciTimeout.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        End If

        txtTimeout.EditValue = timeoutConfigurado
    End Sub

    Private Sub txtOkCancelOperation_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles txtOkCancelOperation.SaveEvent
        ' Setting DialogResult closes a modal form and reports OK to the code that showed it.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        e.Cancel = True
    End Sub
End Class
