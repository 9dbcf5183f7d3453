' Wraps the library's PKCS#7 signer for an X509 certificate, passing the certificate and the
' signature size straight to the base class.
Imports DevExpress.Pdf
Imports System.Security.Cryptography.X509Certificates


Namespace Signing
Public Class MyPkcs7Signer
    Inherits Pkcs7Signer

    Public Sub New(certificate As X509Certificate2)
        MyBase.New(certificate)

    End Sub

    Public Overrides Function GetSignatureSize() As Integer
        Return MyBase.GetSignatureSize()
    End Function


End Class
End Namespace
