' A pop-up dialog lets the user type a hyperlink, downloads it synchronously inside the edit
' handler and previews it when the response reports a supported image content type. Every preview
' change goes through SetPreviewImage, which disposes the image being replaced. Save accepts only
' when the text is non-blank and a preview exists, then exposes the text through UrlImagem and
' closes with OK.
Imports DevExpress.XtraEditors
Imports Lanletia.GalveTor.Shared.Libraries
Imports System.Drawing
Imports System.Net

Public Class AdicionarImagemDeUrlForm
    Inherits APopUpForm
    Public Sub New()
        InitializeComponent()
        ' Without buffering, every keystroke would start a download of a partially typed address.
        editHiperligacao.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
    End Sub
    Public Property UrlImagem As String
    Private Sub OkCancelOperation1_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles OkCancelOperation1.SaveEvent
        ' A failed or rejected download clears the preview, so such an address can never be saved;
        ' otherwise the dialog simply stays open.
        If Not String.IsNullOrWhiteSpace(editHiperligacao.Text) AndAlso PictureEdit1.Image IsNot Nothing Then
            UrlImagem = editHiperligacao.Text
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub editHiperligacao_EditValueChanged(sender As Object, e As EventArgs) Handles editHiperligacao.EditValueChanged
        ' Each edit, once typing pauses, starts a new download.
        If Not String.IsNullOrWhiteSpace(editHiperligacao.EditValue) Then
            Try
                Dim request As WebRequest = WebRequest.Create(editHiperligacao.EditValue)
                Using response As WebResponse = request.GetResponse()
                    ' Lowercasing lets a header such as "Image/PNG" match the lowercase list.
                    Dim contentType As String = response.ContentType.ToLowerInvariant()
                    Dim validContentTypes As String() = New String() {"image/jpeg", "image/png", "image/bmp", "image/gif", "image/tiff"}
                    If Not validContentTypes.Contains(contentType) Then
                        SetPreviewImage(Nothing)
                        Dim errorService As BError = New BError()
                        Dim errorIndex As Integer = errorService.SetError("O tipo de imagem não é suportado. Utilize JPEG, PNG, BMP, GIF ou TIFF. Tipo recebido: {0}", BError.enumErrorType.Validate)
                        errorService.SetArgs(errorIndex, contentType, BError.enumArgType.Value)
                        MessageController.Instance.ShowMessage(errorService)
                        Return
                    End If
                    Using responseStream As IO.Stream = response.GetResponseStream()
                        ' Image.FromStream reads from the current position and needs its stream
                        ' kept alive for the image's lifetime, hence the rewind and the undisposed
                        ' memory copy.
                        Dim imageStream As New IO.MemoryStream()
                        responseStream.CopyTo(imageStream)
                        imageStream.Position = 0
                        SetPreviewImage(Image.FromStream(imageStream))
                    End Using
                End Using
            Catch ex As Exception
                ' Network, HTTP and decoding failures alike land here and clear the preview.
                SetPreviewImage(Nothing)
                Dim errorService As BError = New BError("Não foi possível carregar a imagem na hiperligação especificada. Tente outra imagem por favor.")
                errorService.SetError(ex.Message, BError.enumErrorType.Validate)
                MessageController.Instance.ShowMessage(errorService)
            End Try
        Else
            SetPreviewImage(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The identity check keeps a re-set of the current image from disposing what is still
    ''' displayed.
    ''' </summary>
    Private Sub SetPreviewImage(newImage As Image)
        Dim oldImage As Image = PictureEdit1.Image
        PictureEdit1.Image = newImage
        If oldImage IsNot Nothing AndAlso oldImage IsNot newImage Then
            oldImage.Dispose()
        End If
    End Sub
End Class
