''' <summary>
''' Dialog for capturing a signature drawn on a canvas. Saving copies the canvas image into
''' Assinatura and returns OK, clearing empties the canvas, and cancelling returns Cancel, leaving
''' Assinatura unchanged.
''' </summary>
Public Class PicSignature

    Public Property Assinatura As Image

    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnLimpar_Click(sender As Object, e As EventArgs) Handles btnLimpar.Click

        PictureCanvas1.Clear()

    End Sub

    Private Sub txtOkCancelOperation_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles txtOkCancelOperation.SaveEvent

        ' The image is stored before DialogResult is set, because setting DialogResult closes a
        ' modal dialog.
        Assinatura = PictureCanvas1.GetAssinatura()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    Private Sub txtOkCancelOperation_CancelEvent(sender As Object, e As System.EventArgs) Handles txtOkCancelOperation.CancelEvent

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub
End Class
