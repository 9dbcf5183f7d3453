' Declares survey operations. The helper is started with a connection, a module name and a user.
' It then opens, clears, notifies or returns the URL of a survey by token, and adds participants
' by record key.
Imports Lanletia.GalveTor.Shared.Libraries

Namespace Interfaces

    Public Interface IInqueritoHelper

        Sub Inicia(conexao As String,
                     modulo As String,
                     utilizadorId As Integer)

        ''' <summary>
        ''' Same as the overload above, plus a module ID.
        ''' </summary>
        Sub Inicia(conexao As String,
                     modulo As String,
                     utilizadorId As Integer,
                     moduloId As Integer)

        Sub AbrirInquerito(token As String, form As Object)
        Function ApagaRespostasParticipante(token As String) As BError

        Function NovoParticipanteInquerito(chaveRegisto As String, gestaoParticipantesId As Integer) As String
        Function CarregaNomeInquerito(gestaoParticipantesId As Integer) As String

        Function ObterUrlInquerito(token As String) As String
        Function NotificaInquerito(gestaoParticipantesId As Integer, token As String) As BError

    End Interface

End Namespace
