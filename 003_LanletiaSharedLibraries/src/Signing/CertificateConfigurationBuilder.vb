' Collects optional signature settings through chained With… calls, each of which returns the same
' instance. BuildPdfSignature then turns those settings into a PdfSignatureBuilder around a
' certificate. Any setting left as Nothing keeps the library builder's default. Giving a location
' places a visible signature field on a page, and giving an image path loads image bytes. If the
' bytes cannot be read, the path itself is passed to the builder, and any error is logged instead
' of thrown.
Imports DevExpress.Pdf
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports Lanletia.GalveTor.Shared.Libraries
Imports System.IO.Path

Namespace Signing
Public Class CertificateConfigurationBuilder

    Private Property Reason As String
    Private Property Location As String
    Private Property ImagePath As String
    Private Property SignatureLocation As SignatureImageLocation
    Private Property ContactInfo As String
    Private Property Name As String

    ''' <summary>
    ''' Returns the value set by WithSerialId; BuildPdfSignature does not read it.
    ''' </summary>
    Public ReadOnly Property SerialId As String
        Get
            Return _Id
        End Get
    End Property
    Private _Id As String

    Public Function WithReason(reasonValue As String) As CertificateConfigurationBuilder
        Reason = reasonValue
        Return Me
    End Function
    Public Function WithName(nameValue As String) As CertificateConfigurationBuilder
        Name = nameValue
        Return Me
    End Function


    Public Function WithLocation(locationValue As String) As CertificateConfigurationBuilder
        Location = locationValue
        Return Me
    End Function

    Public Function WithSignatureImagePath(imagePathValue As String) As CertificateConfigurationBuilder
        ImagePath = imagePathValue
        Return Me
    End Function

    Public Function WithSerialId(SerialIdValue As String) As CertificateConfigurationBuilder
        _Id = SerialIdValue
        Return Me
    End Function


    Public Function WithContactInformation(contactInfoValue As String) As CertificateConfigurationBuilder
        ContactInfo = contactInfoValue
        Return Me
    End Function

    Public Function WithSignatureImageLocation(signatureImageLocation As SignatureImageLocation) As CertificateConfigurationBuilder
        SignatureLocation = signatureImageLocation
        Return Me
    End Function

    Public Function BuildPdfSignature(certificate As X509Certificate2) As PdfSignatureBuilder
        Dim signer = New MyPkcs7Signer(certificate)
        Dim builder As PdfSignatureBuilder = New PdfSignatureBuilder(signer)

        ' Without a location, the builder created above stays in use, with no signature field
        ' information.
        If SignatureLocation IsNot Nothing Then
            Dim fieldInfo As New PdfSignatureFieldInfo(SignatureLocation.PageNumber)
            ' Corners run from (PosX, PosY) to (PosX+PosW, PosY+PosH); for example X=50, Y=100,
            ' W=200, H=80 gives a rectangle from (50,100) to (250,180).
            fieldInfo.SignatureBounds = New PdfRectangle(
                        SignatureLocation.PosX,
                        SignatureLocation.PosY,
                        SignatureLocation.PosX + SignatureLocation.PosW,
                        SignatureLocation.PosY + SignatureLocation.PosH
                    )
            fieldInfo.RotationAngle = SignatureLocation.RotationAngle


            ' The builder is rebuilt with the field information; this happens before the
            ' properties below are set, so those values are not lost.
            builder = New PdfSignatureBuilder(signer, fieldInfo)
        End If

        If Reason IsNot Nothing Then
            builder.Reason = Reason
        End If

        If Location IsNot Nothing Then
            builder.Location = Location
        End If

        If ContactInfo IsNot Nothing Then
            builder.ContactInfo = ContactInfo
        End If
        If Name IsNot Nothing Then
            builder.Name = Name
        End If

        If ImagePath IsNot Nothing Then
            Try
                ' A path that does not exist gives Nothing instead of an exception, so the
                ' base-directory retry below can run.
                Dim imageData As Byte() = If(File.Exists(ImagePath), File.ReadAllBytes(ImagePath), Nothing)
                ' A missing or empty file triggers a second read relative to the application base directory.
                If imageData Is Nothing OrElse imageData.Length = 0 Then
                    ' Tenta localmente relativo ao executável
                    Dim alt = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ImagePath)
                    ' Path.Combine returns ImagePath unchanged when it is absolute; a relative
                    ' "sig.png" becomes BaseDirectory\sig.png. A missing file here throws into the
                    ' Catch.
                    imageData = File.ReadAllBytes(alt)
                End If
                builder.SetImageData(imageData)
            Catch ex As Exception
                BError.LogSystemError(ex)
                ' The second attempt passes the path string to the builder; if that also fails,
                ' the builder is returned without an image.
                Try
                    ' Fallback: assinatura com caminho original
                    builder.SetImageData(ImagePath)
                Catch ex2 As Exception
                    BError.LogSystemError(ex2)
                End Try
            End Try
        End If

        Return builder
    End Function


    Public Class SignatureImageLocation
        Public Property PosX As Int32
        Public Property PosY As Int32
        Public Property PosH As Int32
        Public Property PosW As Int32
        Public Property PageNumber As Int32

        Public Property RotationAngle As PdfAcroFormFieldRotation

        ''' <summary>
        ''' The parameters take height before width, unlike the X, Y, W, H order used for the
        ''' bounds; the page defaults to 1 and the rotation to 0.
        ''' </summary>
        Public Sub New(posX As Integer, posY As Integer, posH As Integer, posW As Integer, Optional pageNumber As Integer = 1, Optional rotationAngle As PdfAcroFormFieldRotation = PdfAcroFormFieldRotation.Rotate0)
            Me.PosX = posX
            Me.PosY = posY
            Me.PosH = posH
            Me.PosW = posW
            Me.PageNumber = pageNumber
            Me.RotationAngle = rotationAngle
        End Sub

    End Class
End Class
End Namespace
