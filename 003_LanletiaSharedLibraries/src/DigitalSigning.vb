' Signs PDF streams with an X.509 certificate taken from the current user's or local machine's
' personal (My) store, or from a PFX file, and can stamp a signature image on the document first.
' A caller sets the find and signature properties on DigitalSigning and then calls CertifyPDF.
' CertifyPDF gets the certificate from GetCerticate and checks its expiry with
' ValidateCertificate. It then stamps the CertificateImage through PDFTools and saves a signed,
' permission-restricted copy with the DevExpress PdfDocumentProcessor. CertificateInfo holds the
' store listings built by GetAvaliableCertificates, and TestCertificateSigning runs the whole path
' on a generated empty PDF and reports the outcome as a BError.
Imports System.Runtime.Serialization.Formatters
Imports System.IO
Imports Lanletia.GalveTor.Shared.Libraries
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32.SafeHandles
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Security


''' <summary>
''' One row of a store listing built by GetCertificates; Location holds the CertificateLocation enum
''' name, such as "CurrentUser" or "LocalMachine".
''' </summary>
Public Class CertificateInfo
    Private _Name As String
    Private _SerialID As String
    Private _Subject As String
    Private _Issuer As String
    Private _Location As String

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property
    Public Property SerialID As String
        Get
            Return _SerialID
        End Get
        Set(value As String)
            _SerialID = value
        End Set
    End Property
    Public Property Subject As String
        Get
            Return _Subject
        End Get
        Set(value As String)
            _Subject = value
        End Set
    End Property
    Public Property Issuer As String
        Get
            Return _Issuer
        End Get
        Set(value As String)
            _Issuer = value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return _Location
        End Get
        Set(ByVal value As String)
            _Location = value
        End Set
    End Property
End Class

''' <summary>
''' Describes the picture to stamp before signing: X, Y, Width and Height are passed unchanged to
''' PDFTools.Image, Image holds the encoded picture bytes, and PageNumber picks the first or last
''' page.
''' </summary>
Public Class CertificateImage
    Implements IDisposable
    Private _X As Integer
    Private _Y As Integer
    Private _Width As Decimal
    Private _Height As Decimal
    Private _Image As Stream
    Private _PageNumber As Page

    Public Property X() As Integer
        Get
            Return _X
        End Get
        Set(ByVal value As Integer)
            _X = value
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return _Y
        End Get
        Set(ByVal value As Integer)
            _Y = value
        End Set
    End Property

    Public Property Width() As Decimal
        Get
            Return _Width
        End Get
        Set(ByVal value As Decimal)
            _Width = value
        End Set
    End Property

    Public Property Height() As Decimal
        Get
            Return _Height
        End Get
        Set(ByVal value As Decimal)
            _Height = value
        End Set
    End Property

    Public Property Image() As Stream
        Get
            Return _Image
        End Get

        Set(ByVal value As Stream)
            _Image = value
        End Set
    End Property

    Public Property PageNumber() As Page
        Get
            Return _PageNumber
        End Get
        Set(ByVal value As Page)
            _PageNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Disposing releases the picture stream as well, so a CertificateImage must not be disposed
    ''' while a signing call still needs Image.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        Me.Image.Dispose()
        Me.Image = Nothing
    End Sub
    ''' <summary>
    ''' The values start at 1, so a newly created CertificateImage has PageNumber 0, which matches
    ''' neither member.
    ''' </summary>
    Public Enum Page
        FirstPage = 1
        LastPage = 2
    End Enum
End Class
Public Class DigitalSigning
    Implements IDisposable

    ''' <summary>
    ''' Chooses which X509FindType GetCerticate(Location) uses to match CertificateFindValue.
    ''' </summary>
    Public Enum FindType As Integer
        SerialID = 1
        Subject = 2
        Issuer = 3
    End Enum
    ''' <summary>
    ''' All searches CurrentUser first and then LocalMachine; PfxFile skips the stores and loads
    ''' CertificateFileName with CertificatePassword.
    ''' </summary>
    Public Enum CertificateLocation
        All
        LocalMachine
        CurrentUser
        PfxFile
    End Enum

    ''' <summary>
    ''' When set, CertifyPDF stamps this image onto the document before signing, and Dispose
    ''' disposes it.
    ''' </summary>
    Public Property CertificateImage() As CertificateImage = Nothing
    ''' <summary>
    ''' Matched against the field chosen by CertificateFindType; for SerialID this is the hex serial
    ''' string, which SafeHexString can produce from a formatted serial.
    ''' </summary>
    Public Property CertificateFindValue() As String
    Public Property CertificateFindType() As FindType = FindType.SerialID
    Public Property CertificateFindLocation() As CertificateLocation = CertificateLocation.All

    Public Property Location As String = String.Empty
    Public Property ContactInfo As String = String.Empty
    Public Property Reason As String = String.Empty
    Public Property Name() As String = String.Empty
    Public Property CertificateFileName() As String
    Public Property CertificatePassword() As String

    ''' <summary>
    ''' Returns a new MemoryStream holding the signed PDF. GetCerticate and ValidateCertificate
    ''' throw rather than return Nothing or False, so when this method returns, ret has always been
    ''' set.
    ''' </summary>
    Public Function CertifyPDF(Document As Stream) As Stream

        Dim signature As DevExpress.Pdf.PdfSignature
        Dim ret As System.IO.MemoryStream = Nothing
        Dim certificate As System.Security.Cryptography.X509Certificates.X509Certificate2

        certificate = GetCerticate()

        If ValidateCertificate(certificate) Then

            ' The image is stamped before the signature is built, so it becomes part of the signed
            ' content, and Document is replaced by the stamped copy that the processor loads
            ' below.
            If Me.CertificateImage IsNot Nothing Then
                Using pdftool As New PDFTools(Document)
                    Using img As New PDFTools.Image With {
                        .X = Me.CertificateImage.X, .Y = Me.CertificateImage.Y,
                        .Height = Me.CertificateImage.Height, .Width = Me.CertificateImage.Width, .ImageContent = Me.CertificateImage.Image, .ImageEffect = PDFTools.Image.enumImageEffect.Normal,
                        .ImageType = PDFTools.Image.enumImageType.Signature}
                        ' FirstPage maps to First. Every other value, including an unset 0, maps
                        ' to Last in the PDFTools page option.
                        pdftool.AddImage(New PDFTools.PDFOptions With {.ApplyToPage = If(Me.CertificateImage.PageNumber = Global.Lanletia.Shared.Libraries.CertificateImage.Page.FirstPage, PDFTools.PDFOptions.enumApplyToPage.First, PDFTools.PDFOptions.enumApplyToPage.Last)}, img)
                        Document = pdftool.Document
                    End Using
                End Using
            End If


            Using pdf As New DevExpress.Pdf.PdfDocumentProcessor
                pdf.LoadDocument(Document)
                ' The saved copy may be printed, but content extraction, modification and
                ' interactive changes are marked as not allowed.
                Dim encryptionOptions As New DevExpress.Pdf.PdfEncryptionOptions() With {
                    .PrintingPermissions = DevExpress.Pdf.PdfDocumentPrintingPermissions.Allowed,
                    .DataExtractionPermissions = DevExpress.Pdf.PdfDocumentDataExtractionPermissions.NotAllowed,
                    .ModificationPermissions = DevExpress.Pdf.PdfDocumentModificationPermissions.NotAllowed,
                    .InteractivityPermissions = DevExpress.Pdf.PdfDocumentInteractivityPermissions.NotAllowed
                }

                signature = New DevExpress.Pdf.PdfSignature(certificate) With {
                    .Location = Me.Location,
                    .ContactInfo = Me.ContactInfo,
                    .Reason = Me.Reason,
                    .Name = Me.Name}

                ret = New IO.MemoryStream
                ' The signature and the encryption options are applied in the same save, so the
                ' caller's input stream is never changed.
                pdf.SaveDocument(ret, New DevExpress.Pdf.PdfSaveOptions() With {.Signature = signature, .EncryptionOptions = encryptionOptions})
            End Using

        End If

        Return ret

    End Function

    ''' <summary>
    ''' PfxFile returns straight from the X509Certificate2 constructor without the Nothing check
    ''' below. For the other locations, a failed search throws "No certificate found.". For example,
    ''' with All, a miss in CurrentUser falls through to LocalMachine, and only a miss in both
    ''' throws.
    ''' </summary>
    Public Function GetCerticate() As System.Security.Cryptography.X509Certificates.X509Certificate2
        Dim certificate As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing

        If Me.CertificateFindLocation = CertificateLocation.PfxFile Then
            Return New System.Security.Cryptography.X509Certificates.X509Certificate2(CertificateFileName, CertificatePassword)
        Else
            Select Case CertificateFindLocation
                Case CertificateLocation.All
                    certificate = GetCerticate(CertificateLocation.CurrentUser)
                    If certificate Is Nothing Then
                        certificate = GetCerticate(CertificateLocation.LocalMachine)
                    End If

                Case CertificateLocation.CurrentUser
                    certificate = GetCerticate(CertificateLocation.CurrentUser)

                Case CertificateLocation.LocalMachine
                    certificate = GetCerticate(CertificateLocation.LocalMachine)
            End Select
        End If


        If certificate Is Nothing Then
            Throw New Exception("No certificate found.")
        End If

        Return certificate
    End Function

    ''' <summary>
    ''' Every Location other than CurrentUser (All, LocalMachine and PfxFile alike) opens the
    ''' LocalMachine store. The store is opened read-only. Find is called with validOnly False, so
    ''' expired or untrusted certificates also match. When several certificates match, the first one
    ''' in the collection is returned, and when none match the result is Nothing.
    ''' </summary>
    Public Function GetCerticate(Location As CertificateLocation) As System.Security.Cryptography.X509Certificates.X509Certificate2
        Dim cert As System.Security.Cryptography.X509Certificates.X509Certificate2

        Dim store As System.Security.Cryptography.X509Certificates.X509Store
        If Location = CertificateLocation.CurrentUser Then
            store = New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
        Else
            store = New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine)
        End If

        store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)

        Dim scollection As System.Security.Cryptography.X509Certificates.X509Certificate2Collection = Nothing
        Select Case CertificateFindType
            Case FindType.SerialID
                scollection = store.Certificates.Find(System.Security.Cryptography.X509Certificates.X509FindType.FindBySerialNumber, CertificateFindValue, False)
            Case FindType.Subject
                scollection = store.Certificates.Find(System.Security.Cryptography.X509Certificates.X509FindType.FindBySubjectName, CertificateFindValue, False)
            Case FindType.Issuer
                scollection = store.Certificates.Find(System.Security.Cryptography.X509Certificates.X509FindType.FindByIssuerName, CertificateFindValue, False)
        End Select

        If (scollection.Count > 0) Then
            cert = scollection(0)
        Else
            cert = Nothing
        End If

        Return cert
    End Function

    ''' <summary>
    ''' With All, the CurrentUser list comes first and the LocalMachine list follows, and a
    ''' certificate in both stores appears twice. PfxFile matches no case and yields an empty list.
    ''' </summary>
    Public Function GetAvaliableCertificates(Location As CertificateLocation) As List(Of CertificateInfo)
        Dim certificates As New List(Of CertificateInfo)

        Select Case Location
            Case CertificateLocation.All
                certificates.AddRange(GetCertificates(CertificateLocation.CurrentUser))
                certificates.AddRange(GetCertificates(CertificateLocation.LocalMachine))
            Case CertificateLocation.CurrentUser
                certificates = GetCertificates(CertificateLocation.CurrentUser)
            Case CertificateLocation.LocalMachine
                certificates = GetCertificates(CertificateLocation.LocalMachine)
        End Select

        Return certificates
    End Function
    ''' <summary>
    ''' IIf returns Object, hence the CType back to StoreLocation; any Location other than
    ''' CurrentUser reads LocalMachine. The lambda captures Location, so every row carries the same
    ''' store name.
    ''' </summary>
    Private Function GetCertificates(Location As CertificateLocation) As List(Of CertificateInfo)

        Dim store As New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, CType(IIf(Location = CertificateLocation.CurrentUser, System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser, System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine), System.Security.Cryptography.X509Certificates.StoreLocation))
        store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)

        Return store.Certificates.
            Cast(Of System.Security.Cryptography.X509Certificates.X509Certificate2)().
            Select(Of CertificateInfo)(
                Function(cert)
                    Return New CertificateInfo With {
                        .Name = cert.FriendlyName,
                        .SerialID = cert.SerialNumber,
                        .Subject = cert.Subject,
                        .Issuer = cert.Issuer,
                        .Location = Location.ToString}
                End Function).ToList
    End Function
    ''' <summary>
    ''' Looks up the certificate with the current find settings; GetCerticate throws first if
    ''' nothing is found.
    ''' </summary>
    Public Function ValidateCertificate() As Boolean
        Return ValidateCertificate(GetCerticate)
    End Function
    ''' <summary>
    ''' GetExpirationDateString is parsed with DateTime.Parse under the current culture and compared
    ''' with local time. An expired certificate throws instead of returning False, so the only
    ''' possible return value is True.
    ''' </summary>
    Public Function ValidateCertificate(Certificate As System.Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
        If DateTime.Parse(Certificate.GetExpirationDateString()) < DateTime.Now Then
            Throw New Exception("Certificate was expired.")
        End If


        Return True
    End Function
    Public Function TestCertificateSigning(type As FindType, findValue As String) As BError
        Return TestCertificateSigning(type, findValue, Nothing, Nothing)
    End Function
    ''' <summary>
    ''' Uses the current CertificateFindLocation but overwrites CertificateFindType,
    ''' CertificateFindValue and CertificateImage on this instance, so later calls keep these
    ''' values. The signed test PDF is written to a temp file that the Finally block deletes, so
    ''' only the returned BError shows the outcome: Success if signing worked, Validate (with the
    ''' exception logged) if anything threw.
    ''' </summary>
    Public Function TestCertificateSigning(type As FindType, findValue As String, pdffilename As String, cImage As CertificateImage) As BError

        Dim err As New BError
        Dim safehandle As SafeFileHandle = Nothing
        Dim fs As System.IO.FileStream = Nothing
        Dim ms As MemoryStream = Nothing
        Dim fn As String = String.Empty

        Try
            Dim pdftool As New PDFTools

            ' GetTempFileName already creates an empty file, and the FileStream below opens it
            ' with Create; its handle is passed to getEmptyPDF.
            fn = IO.Path.GetTempFileName
            safehandle = New FileStream(fn, System.IO.FileMode.Create).SafeFileHandle

            ' Buscar pelo Numero de Serie ou pelo Assunto
            CertificateFindType = type
            CertificateFindValue = findValue


            ' Cria um PDF em lembrança
            fs = pdftool.getEmptyPDF(safehandle, pdffilename)

            If Not IsNothing(fs) Then
                ' Informa o valor da assinatura
                Me.CertificateImage = cImage
                ' Certifica o pdf criado
                ms = CType(Me.CertifyPDF(fs), System.IO.MemoryStream)
                ' Fecha o stream que continha o pdf teste
                fs.Close()
                ' Salva o PDF certificado de teste para teste
                My.Computer.FileSystem.WriteAllBytes(fn, ms.ToArray(), False)
                ms.Close()
            End If

            safehandle.Close()

            err.SetError("Certificado válido", BError.enumErrorType.Success)

        Catch ex As Exception
            err.SetError("Erro ao certificar, verifique 'Log' para mais detalhes.", BError.enumErrorType.Validate)
            BError.LogSystemError(ex)

            If Not IsNothing(fs) Then
                fs.Close()
            End If
            If Not IsNothing(ms) Then
                ms.Close()
            End If
            If Not IsNothing(safehandle) Then
                safehandle.Close()
            End If
            ' The Finally block still runs after this Return, so the temp file is deleted on
            ' failure as well.
            Return err
        Finally
            If My.Computer.FileSystem.FileExists(fn) Then
                My.Computer.FileSystem.DeleteFile(fn)
            End If
        End Try
        Return err

    End Function

    ''' <summary>
    ''' Loads the file into a Bitmap and stores it as BMP in a new MemoryStream. PageNumber is left
    ''' at 0, so CertifyPDF places this image on the last page.
    ''' </summary>
    Public Function getCertificateImage(ByVal imagefile As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As CertificateImage
        Dim img As New CertificateImage
        Dim bmp As New Bitmap(imagefile)

        img.X = x
        img.Y = y
        img.Width = w
        img.Height = h
        img.Image = New IO.MemoryStream
        bmp.Save(img.Image, Imaging.ImageFormat.Bmp)
        Return img
    End Function
    ''' <summary>
    ''' Keeps only the ASCII digits and uppercase letters after upper-casing, which turns a
    ''' formatted serial such as "1a:2b 3c" into "1A2B3C". Characters outside ASCII become '?' when
    ''' encoded, so they are dropped as well.
    ''' </summary>
    Public Function SafeHexString(SerialID As String) As String
        Dim ret As New StringBuilder
        Dim bytes = System.Text.Encoding.ASCII.GetBytes(SerialID.ToUpper)

        For Each b As Byte In bytes
            If (b >= 48 AndAlso b <= 57) OrElse (b >= 65 AndAlso b <= 90) Then
                ret.Append(Chr(b))
            End If
        Next

        Return ret.ToString
    End Function
#Region "IDisposable Support"
    ''' <summary>
    ''' Only the image and the four signature text fields are reset; the find settings and the PFX
    ''' file settings keep their values.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Me.CertificateImage IsNot Nothing Then
            Me.CertificateImage.Dispose()
        End If
        Location = String.Empty
        ContactInfo = String.Empty
        Reason = String.Empty
        Name = String.Empty
    End Sub
#End Region
End Class
