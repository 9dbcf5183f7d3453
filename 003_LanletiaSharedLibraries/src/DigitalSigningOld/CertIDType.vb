' Lists three certificate lookup criteria, numbered from one.
Namespace DigitalSigningOld
Public Enum CertIDType
    FindBySubject = 1
    FindByIssuer = 2
    FindBySerialID = 3
End Enum
End Namespace
