' Shows and saves the extensibility attribute values of one scheduler appointment under the
' SCHEDULE module. Initialize titles the form, binds the controller to the editor and loads the
' values. The save handler writes the same list back, so Initialize must run first or saving only
' raises a warning.
Imports Lanletia.GalveTor.Shared.Libraries
Imports RalraVan.CommonComponents.Extensibility

Public Class AdditionalFieldsForm
    Inherits APopUpForm

    Public Const ExtensibilityModuleName As String = "SCHEDULE"

#Region "Private Variables"
    Dim CurrentAppointmentId As String
    Dim Controller As Lanletia.Shared.Libraries.ExtensibilityController

#End Region

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub Initialize(ByVal controller As Lanletia.Shared.Libraries.ExtensibilityController, ByVal appointment As Lanletia.Shared.Libraries.Scheduler.Appointment)

        Me.Text = String.Format("{0} - {1}", DictionaryController.Instance.GetDictionaryValue("Mais informação"), appointment.Subject)
        Me.Controller = controller
        txtExtensibility.Initialize(controller)
        txtExtensibility.ReadOnly = False
        EditAttributes(appointment.Id)
    End Sub

    Private Property _Attributes As List(Of Lanletia.Shared.Libraries.Extensibility.AttributeValue)

    Private Sub EditAttributes(appointmentId As String)
        CurrentAppointmentId = appointmentId
        WaitFormController.Instance.CloseWaitForm()
        WaitFormController.Instance.ShowWaitForm()

        ' Layout stays suspended while the values load and is resumed after the Try block, so it
        ' is resumed even when loading fails.
        txtExtensibility.SuspendLayout()

        Try
            _Attributes = Lanletia.Shared.Libraries.Extensibility.GetAttributesValues(Controller.ConnectionString, ExtensibilityModuleName, CurrentAppointmentId)
            ' The controller and _Attributes now hold the same list object, so the values loaded
            ' here are the ones the save handler writes.
            Controller.Attributes = _Attributes

            Controller.LoadFixed()
        Catch ex As Exception
            ' A failed load is logged and reported but not rethrown, and the editor is still
            ' refreshed with whatever the controller holds.
            BError.LogSystemError(ex)
            MessageController.Instance.ShowMessage(ex.Message, MessageController.enumIcon.Error)
        End Try

        txtExtensibility.RefreshDataSource()
        txtExtensibility.ResumeLayout()
        WaitFormController.Instance.CloseWaitForm()
    End Sub

    Private Sub btnSaveCancel_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles btnSaveCancel.SaveEvent
        Dim oError As New BError

        ' Without an appointment id nothing is written and only a warning is collected.
        If Not String.IsNullOrEmpty(CurrentAppointmentId) Then
            oError.Merge(Lanletia.Shared.Libraries.Extensibility.SetAttributesValues(Controller.ConnectionString, Controller.UserId, ExtensibilityModuleName, CurrentAppointmentId, _Attributes))
        Else
            oError.SetError(DictionaryController.Instance.GetDictionaryValue("Agendamento atual não definido."), BError.enumErrorType.Warning)
        End If

        ' A message appears only when the save or the id check reported an error; a successful
        ' save shows nothing.
        If oError.HasErrors Then
            MessageController.Instance.ShowMessage(oError)
        End If
    End Sub

End Class
