''' <summary>
''' Contexts (module ids) under which multimedia items are stored.
''' </summary>
Public Enum ContextosMultimedia
    Attributes = 20074
End Enum

Namespace Controladores

    ''' <summary>
    ''' Entry point for multimedia galleries: hands on to the IServicoMultimedia and IGaleria that the application
    ''' sets (the product's implementations are not in this library).
    ''' </summary>
    Public Class ControladorMultimedia

        Public Shared Property Servico As Interfaces.Multimedia.IServicoMultimedia
        Public Shared Property Galeria As Interfaces.Multimedia.IGaleria

        Public Shared Function SetMultimedias(transacao As Microsoft.Data.SqlClient.SqlTransaction, moduloId As Integer, chave As String, multimedias As IEnumerable(Of Interfaces.Multimedia.IMultimedia)) As BError
            If Servico Is Nothing Then Return New BError("Não está definido o serviço de multimédia.")
            Return Servico.SetMultimedias(transacao, moduloId, chave, multimedias)
        End Function

        Public Shared Function ApagaMultimedias(transacao As Microsoft.Data.SqlClient.SqlTransaction, moduloId As Integer, chave As String) As BError
            If Servico Is Nothing Then Return New BError("Não está definido o serviço de multimédia.")
            Return Servico.ApagaMultimedias(transacao, moduloId, chave)
        End Function

        Public Shared Function AbreGaleria(conexao As String, utilizadorId As Integer, contexto As ContextosMultimedia, soLeitura As Boolean, chave As String, multimedias As IEnumerable(Of Interfaces.Multimedia.IMultimedia), usaAtributos As Boolean, codGrupoAtributosGaleria As Integer?) As IEnumerable(Of Interfaces.Multimedia.IMultimedia)
            If Galeria Is Nothing Then Return multimedias
            Return Galeria.AbreGaleria(conexao, utilizadorId, contexto, soLeitura, chave, multimedias, usaAtributos, codGrupoAtributosGaleria)
        End Function

    End Class

End Namespace
