' Lets the user choose an Outlook calendar folder. OnLoad fills the combo box from the cached path
' list, selects the first entry and wires the buttons to set the dialog result, after which the
' caller reads CalendarName.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.Outlook

Public Class SynchForm
    Inherits APopUpForm

    Property outlookPaths As String() = Nothing

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        CbCalendarFolderPaths.Properties.BeginUpdate()

        Try
            cbCalendarFolderPaths.Properties.Items.Clear()
            cbCalendarFolderPaths.Properties.Items.AddRange(OutlookCalendarPaths)

        Finally
            cbCalendarFolderPaths.Properties.EndUpdate()
            cbCalendarFolderPaths.SelectedIndex = 0

        End Try

        AddHandler btnCancel.Click, Sub() DialogResult = DialogResult.Cancel
        AddHandler btnSave.Click, Sub() DialogResult = DialogResult.OK

    End Sub

    ReadOnly Property OutlookCalendarPaths As String()
        Get
            ' Paths are fetched only once. A failed fetch caches an empty array, so later reads
            ' return that array without retrying.
            If outlookPaths IsNot Nothing Then Return outlookPaths
            Try
                outlookPaths = OutlookExchangeHelper.GetOutlookCalendarPaths()
            Catch ex As Exception
                outlookPaths = New String() {}
            End Try
            Return outlookPaths
        End Get
    End Property


    Friend ReadOnly Property CalendarName As String
        Get
            ' Returns the combo box's current text rather than checking it against the fetched
            ' paths.
            Return cbCalendarFolderPaths.Text
        End Get
    End Property

End Class
