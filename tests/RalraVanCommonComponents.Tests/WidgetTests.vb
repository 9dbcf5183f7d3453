''' <summary>Small controls: QR code image, signature canvas, photo, rating and the like.</summary>
<Collection("i15 janelas")>
Public Class WidgetTests

    <Fact>
    Public Sub QRCode_ReadsBackAsTheTextGiven()
        Dim texto = "https://lanletia.example/doc?id=42&lingua=pt"
        Using img = DirectCast(Reporting.Utils.CreateQRCodeBarCodeAsImage(texto, 240, 240, False), Bitmap)
            Assert.Equal(texto, New ZXing.BarcodeReader().Decode(img)?.Text)
        End Using
        Dim png = Reporting.Utils.CreateQRCodeBarCodeAsByte(texto, 200, 200, False, Imaging.ImageFormat.Png)
        Using ms As New MemoryStream(png), img As New Bitmap(ms)
            Assert.Equal(texto, New ZXing.BarcodeReader().Decode(img)?.Text)
        End Using
    End Sub

End Class
