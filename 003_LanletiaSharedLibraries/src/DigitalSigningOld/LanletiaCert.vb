' Legacy signing entry point, marked Obsolete, that turns SignVars and SigSetup into a
' DigitalSigning instance and hands the work to CertifyPDF. SignPDF always searches both stores by
' serial number, using SerialID when it is given and otherwise a pair-reversed CertID. The
' signature image, if any, is re-encoded into a memory stream and placed on the first page. A
' separate CertificateInfo data class, with SqlDateTime validity fields, is declared in the same
' namespace.
Imports System.Linq
Imports System.IO
Imports System.Drawing.Imaging


Namespace DigitalSigningOld

#Disable Warning CA1307
    ''' <summary>
    ''' In SignPDF, a non-Nothing SerialID takes precedence over CertID.
    ''' </summary>
    Public Class SignVars
        Public PDF As MemoryStream
        Public CertID As String
        Public CertIDType As CertIDType = CertIDType.FindBySubject
        Public StorageType As StorageType = StorageType.Storage_MY
        Public SerialID As String = Nothing
    End Class
    ''' <summary>
    ''' posX, posY, posW and posH become the X, Y, Width and Height of the CertificateImage, which
    ''' SignPDF always puts on the first page.
    ''' </summary>
    Public Class SigSetup
        Public iReason As String
        Public iContactInfo As String
        Public iLocation As String
        Public iImage As Drawing.Image
        Public posX As Integer
        Public posY As Integer
        Public posW As Integer
        Public posH As Integer
        Public WarningExpirationDays As Integer
    End Class
    Public Class SignRet
        Public PDF As MemoryStream
        Public IsExpiring As Boolean = False
        Public ExpirationDate As DateTime
    End Class

    <Obsolete("Metodo descontinuado. Usar DigitalSigning do Lanletia.Shared.Libraries")>
    Public Class LanletiaCert

#Region " ************************* FUNÇÕES INTERNAS *****************************"
        ''' <summary>
        ''' Same filter as DigitalSigning.SafeHexString: only '0'–'9' and 'A'–'Z' remain after
        ''' upper-casing.
        ''' </summary>
        Private Shared Function SafeHexString(s As String) As String
            Dim ret As String = String.Empty
            Dim bytes = Text.Encoding.ASCII.GetBytes(s.ToUpper)

            For Each b As Byte In bytes
                If (b >= 48 And b <= 57) Or (b >= 65 And b <= 90) Then
                    ret = ret & Chr(b)
                End If
            Next

            Return ret
        End Function

        ''' <summary>
        ''' Reverses the order of two-character pairs and upper-cases the result, e.g. "a1b2c3"
        ''' gives "C3B2A1". The input must have an even length: with an odd length the loop reaches
        ''' i = 0 and reads index -1, which throws.
        ''' </summary>
        Private Shared Function StringInverter(str As String) As String
            Dim retVal As String = String.Empty

            For i As Integer = str.Length() - 1 To 0 Step -2
                retVal += str(i - 1)
                retVal += str(i)
            Next

            Return retVal.ToUpper()
        End Function
#End Region


        Public Shared Function SignPDF(svars As SignVars, sigsetup As SigSetup) As SignRet
            Dim rRet As New SignRet
            Dim rFindValue As String
            Dim rCertificateFindLocation As DigitalSigning.CertificateLocation
            Dim rCertificateFindType As DigitalSigning.FindType
            Dim MSImage As New IO.MemoryStream

            ' Whichever input is given, the certificate is always searched by serial number across
            ' CurrentUser and then LocalMachine.
            rCertificateFindLocation = DigitalSigning.CertificateLocation.All
            rCertificateFindType = DigitalSigning.FindType.SerialID
            If IsNothing(svars.SerialID) = False Then

                rFindValue = SafeHexString(svars.SerialID)
            Else
                rFindValue = StringInverter(svars.CertID)
            End If

            ' Name is not set here, so the signature keeps DigitalSigning's empty default.
            Dim dignsig As New DigitalSigning With {.CertificateFindLocation = rCertificateFindLocation, .CertificateFindType = rCertificateFindType, .CertificateFindValue = rFindValue, .ContactInfo = sigsetup.iContactInfo, .Reason = sigsetup.iReason, .Location = sigsetup.iLocation}

            If sigsetup.iImage IsNot Nothing Then
                ' RawFormat keeps the image in its own encoding instead of converting it; in-memory
                ' bitmaps have no encoder of their own and are saved as PNG.
                Dim saveFormat As ImageFormat = sigsetup.iImage.RawFormat
                If saveFormat.Guid = ImageFormat.MemoryBmp.Guid Then saveFormat = ImageFormat.Png
                sigsetup.iImage.Save(MSImage, saveFormat)
                dignsig.CertificateImage = New CertificateImage With {.Height = sigsetup.posH, .Width = sigsetup.posW, .X = sigsetup.posX, .Y = sigsetup.posY, .Image = MSImage, .PageNumber = CertificateImage.Page.FirstPage}
            End If

            rRet.PDF = CType(dignsig.CertifyPDF(svars.PDF), MemoryStream)

            ' CertifyPDF has already stamped and saved the document by this point, so the image
            ' stream is no longer needed.
            MSImage.Dispose()

            Return rRet
        End Function
        ''' <summary>
        ''' Converts each two-character hex pair to one byte, e.g. "0A1F" gives {&amp;H0A,
        ''' &amp;H1F}.
        ''' </summary>
        Private Shared Function StringToByteArray(hex As String) As Byte()
            Dim NumberChars As Integer = hex.Length
            Dim bytes As Byte() = New Byte(CInt(NumberChars / 2 - 1)) {}
            For i As Integer = 0 To NumberChars - 1 Step 2
                bytes(CInt(i / 2)) = Convert.ToByte(hex.Substring(i, 2), 16)
            Next
            Return bytes
        End Function
    End Class

    ''' <summary>
    ''' This shares its name with Lanletia.Shared.Libraries.CertificateInfo. Inside this namespace
    ''' the unqualified name resolves to this class.
    ''' </summary>
    Public Class CertificateInfo
        Private _ID As String
        Private _IssuerName As String
        Private _SubjectName As String
        ''' <summary>
        ''' SqlDateTime can hold SQL Null and covers a narrower range than DateTime.
        ''' </summary>
        Private _ValidFrom As Data.SqlTypes.SqlDateTime
        Private _ValidTo As Data.SqlTypes.SqlDateTime

        Public Property ID As String
            Get
                Return _ID
            End Get
            Set(value As String)
                _ID = value
            End Set
        End Property
        Public Property IssuerName As String
            Get
                Return _IssuerName
            End Get
            Set(value As String)
                _IssuerName = value
            End Set
        End Property
        Public Property SubjectName As String
            Get
                Return _SubjectName
            End Get
            Set(value As String)
                _SubjectName = value
            End Set
        End Property
        Public Property ValidFrom As Data.SqlTypes.SqlDateTime
            Get
                Return _ValidFrom
            End Get
            Set(value As Data.SqlTypes.SqlDateTime)
                _ValidFrom = value
            End Set
        End Property
        Public Property ValidTo As Data.SqlTypes.SqlDateTime
            Get
                Return _ValidTo
            End Get
            Set(value As Data.SqlTypes.SqlDateTime)
                _ValidTo = value
            End Set
        End Property

    End Class

End Namespace
