' Contract for a report permission: a nullable ColabID plus string SetorID and RespID, with
' reprint, change-reason and preview flags.
Namespace Interfaces.Reporting
    Public Interface IPermissao
        Property ID() As Int32
        Property ListagemID() As Int32
        Property ColabID() As Int32?
        Property SetorID() As String
        Property RespID() As String
        Property PermiteReimpressao() As Boolean
        Property PedeMotivoAlteracao() As Boolean
        Property PodePrevisualizar() As Boolean
    End Interface
End Namespace
