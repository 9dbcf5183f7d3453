' Shows an Audit's recorded changes as one captioned grid per change table, stacked in the flow
' layout. Setting the Audit property builds the grids, labels them with dictionary-translated
' table names and colours rows whose NodeKey starts with "PRE-" or "POS-". The save button only
' closes the form with an OK result.
Imports Lanletia.Shared.Libraries.AuditLog
Imports DevExpress.Utils
Imports Lanletia.QuavaTia.Dictionary.Libraries

Public Class AuditDiffForm

    Private _Audit As Audit

    Property Audit() As Audit
        Get
            Return _Audit
        End Get

        Set(ByVal value As Audit)
            _Audit = value

            ' The grids are appended in table order, and each label is placed directly before its
            ' grid.
            For Each dt As DataTable In _Audit.Changes.Tables
                Dim grid As New MyDXGrid
                Dim view As New DevExpress.XtraGrid.Views.Grid.GridView
                grid.ViewCollection.Add(view)
                grid.MainView = view
                view.GridControl = grid
                grid.SetBaseConfiguration()
                grid.AllowGroup = False
                grid.Height = 90
                ' The width is computed once from the layout's width at the time the value is set.
                grid.Width = txtFlowLayout.Width - 6
                view.OptionsBehavior.AutoPopulateColumns = True
                view.OptionsView.ColumnAutoWidth = False

                AddHandler view.RowStyle, Sub(s2 As Object, e2 As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs)
                                              ' Negative row handles have no DataRow behind them,
                                              ' so only real data rows are styled.
                                              If e2.RowHandle >= 0 Then
                                                  Dim row As DataRow = view.GetDataRow(e2.RowHandle)
                                                  ' Every table needs a NodeKey column. "PRE-" rows
                                                  ' get a green second colour and "POS-" rows a yellow
                                                  ' one, while other rows keep the default look.
                                                  If CStr(row.Item("NodeKey")).StartsWith("PRE-") Then
                                                      e2.Appearance.BackColor = Color.Transparent
                                                      e2.Appearance.BackColor2 = ColorTranslator.FromHtml("#A0C680")
                                                  ElseIf CStr(row.Item("NodeKey")).StartsWith("POS-") Then
                                                      e2.Appearance.BackColor = Color.Transparent
                                                      e2.Appearance.BackColor2 = ColorTranslator.FromHtml("#F8D985")
                                                  End If
                                              End If
                                          End Sub

                ' For example, a table named "Clients | 7" becomes the translation of "Clients"
                ' followed by " | 7". Any text after a second "|" is dropped.
                Dim trozos() As String = dt.TableName.Split("|"c)

                If trozos.Length > 1 Then
                    trozos(0) = String.Format("{0} | {1}", DictionaryController.Instance.GetDictionaryValue(Trim(trozos(0))), Trim(trozos(1)))
                Else
                    trozos(0) = DictionaryController.Instance.GetDictionaryValue(Trim(trozos(0)))
                End If

                txtFlowLayout.Controls.Add(New DevExpress.XtraEditors.LabelControl() With {.Text = trozos(0)})
                txtFlowLayout.Controls.Add(grid)

                ' Binding happens after AutoPopulateColumns is set, so the columns come from dt
                ' before captions are set and BestFitColumns runs.
                grid.DataSource = dt

                For Each col As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
                    col.Caption = col.GetCaption()
                Next

                DictionaryController.Instance.TranslateControl(grid)

                view.BestFitColumns()
            Next
        End Set
    End Property

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' On a modal form, setting DialogResult closes it and returns OK to the caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
