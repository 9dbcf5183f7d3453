' Creates a Resource subclass that copies a given resource's properties and adds a DataGridChecked
' flag, which starts false.
Imports Lanletia.Shared.Libraries.Scheduler

Namespace Scheduler.Models

    Public Class ResourceView
        Inherits Resource

        Public Property DataGridChecked As Boolean = False

        Public Sub New(ByVal scheduler As Resource)

            DataGridChecked = False

            ' Copies seven properties one by one, so any other Resource members keep their
            ' defaults.
            Me.Email = scheduler.Email
            Me.EmployeeId = scheduler.EmployeeId
            Me.Id = scheduler.Id
            Me.Name = scheduler.Name
            Me.NameAndType = scheduler.NameAndType
            Me.Type = scheduler.Type
            Me.Photo = scheduler.Photo

        End Sub
    End Class

End Namespace
