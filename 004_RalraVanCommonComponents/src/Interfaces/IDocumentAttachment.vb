' Declares a contract with a Campo string, DocExtID and SetDocumento.
Namespace Interfaces
Public Interface IDocumentAttachment
    Property Campo As String
    Property DocExtID As Integer

    Sub SetDocumento(ByVal docExtId As Integer)
End Interface
End Namespace
