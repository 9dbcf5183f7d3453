Namespace Scheduler
Partial Public Class Schedule

    ''' <summary>Saving a layout stores the filter the controls show now.</summary>
    Private Sub LayoutController_FillLayout(ByRef layout As SearchFilter)
        ' BuildFilter rebuilds _SearchFilter from the checked grid rows and the filter controls
        ' first, so the saved layout gets current values instead of those from the last applied
        ' layout.
        BuildFilter()
        layout = _SearchFilter
    End Sub

    Private Sub DoBtPrint_Click(sender As Object, e As EventArgs)
        PrintWeekView()
    End Sub

    Private Sub DuplicateAppointmendBtn_Click(sender As Object, e As EventArgs)
        DuplicateAppointment()
    End Sub

    Private Sub DoBtNotify_Click(sender As Object, e As EventArgs)
        NotifySelectedAppointment()
    End Sub

    ''' <summary>Who created the appointment and who changed it last, and when.</summary>
    Private Sub DetailsItem_Click(createdBy As String, changedBy As String, appt As Lanletia.Shared.Libraries.Scheduler.Appointment)
        ' The four String.Format arguments fill {0} to {3} in order: createdBy, DataCriacao,
        ' changedBy, DataAlt. The second translated line must keep {2} and {3}.
        MessageController.Instance.ShowMessage(String.Format(DictionaryController.Instance.GetDictionaryValue("Criado por {0} em {1}") & vbNewLine &
                                                             DictionaryController.Instance.GetDictionaryValue("Alterado por {2} em {3}"),
                                                             createdBy, appt.DataCriacao, changedBy, appt.DataAlt), MessageController.enumIcon.Information)
    End Sub

    ''' <summary>The appointment's additional attributes, in their dialog.</summary>
    Private Sub AdditionalFieldsItem_Click(appt As Lanletia.Shared.Libraries.Scheduler.Appointment)
        ' Any earlier dialog is disposed before a new one is made, and ?. skips this on first use,
        ' when none exists.
        formAdditionalFields?.Dispose()
        formAdditionalFields = New AdditionalFieldsForm()
        ' extensibilityController is created by Schedule.Initialize, so this needs that call to
        ' have run first.
        formAdditionalFields.Initialize(extensibilityController, appt)
        ' ShowDialog blocks until the dialog closes, with this control as owner.
        formAdditionalFields.ShowDialog(Me)
    End Sub

End Class
End Namespace
