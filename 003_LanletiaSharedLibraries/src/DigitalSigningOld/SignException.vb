' Lists two signing failure kinds, numbered from zero.
Namespace DigitalSigningOld
Public Enum SignException
    GetCertificateStore = 0
    InvalidCertDate = 1
End Enum
End Namespace
