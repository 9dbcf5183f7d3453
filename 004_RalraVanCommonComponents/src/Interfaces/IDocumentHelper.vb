' Declares a document service that is first initialised with a connection string, employee and
' user ids and optionally a default folder id. It then creates, attaches, opens, loads or
' temp-saves documents by id, and creation and attachment return nullable ids.
Namespace Interfaces
Public Interface IDocumentHelper
    Sub Initialize(ByVal ConnectionString As String, ByVal EmployeeId As Integer, ByVal UserId As Integer)
    Sub Initialize(ByVal ConnectionString As String, ByVal EmployeeId As Integer, ByVal UserId As Integer, ByVal idPastaDefault As Integer?)
    Function AttachDocument() As Integer?
    Function LoadDocument(ByVal Id As Integer) As String
    Function NewDocument() As Integer?
    Function NewDocument(ByVal idPasta As Integer?) As Integer?
    Function NewDocumentWithFile(ByVal FileName As String, ByVal FileBytes() As Byte) As Integer?
    Sub OpenDocument(ByVal Id As Integer)
    Function SaveDocumentTemp(ByVal Id As Integer) As String
End Interface
End Namespace
