' Extends the scheduler's appointment form controller with a list of external resource names and a
' way to read the source appointment's persisted id.
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.UI

Public Class ScheduleAppointmentFormController
    Inherits AppointmentFormController

    Public Sub New(control As SchedulerControl, apt As Appointment)
        MyBase.New(control, apt)
        ExternalResources = New List(Of String)
    End Sub

    Public Property ExternalResources As List(Of String)

    Public Function ScheduleId() As String
        Return CStr(CType(SourceAppointment, IPersistentObject).Id)
    End Function
End Class
