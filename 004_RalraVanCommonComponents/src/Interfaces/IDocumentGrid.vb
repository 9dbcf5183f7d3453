' Declares a grid contract: load a DataSet, optionally by id, and add a DataRow paired with a
' document id.
Imports System.Windows.Forms

Namespace Interfaces
Public Interface IDocumentGrid
    Property TabelaAnexo As String
    Sub AdicionaDocAGrelha(ByVal p As DataRow, ByVal docExtId As Integer)
    Sub LoadData(ByVal ds As DataSet, Optional ByVal id As String = Nothing)
End Interface
End Namespace
