Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Namespace Signing

End Namespace
