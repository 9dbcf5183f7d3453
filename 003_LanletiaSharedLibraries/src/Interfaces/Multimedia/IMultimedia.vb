' Describes multimedia items attached to a record by module ID and key, a gallery that edits them,
' and a service that loads, saves and deletes them. Items carry notes in HTML, RTF and text, image
' bytes, extra attribute values, and flags saying which parts are loaded. Service calls take a
' caller's SqlTransaction, so saving and deleting can share one transaction with the caller's
' other work.
Namespace Interfaces.Multimedia

    Public Interface IMultimedia

        Property ID As Integer
        Property Key As String
        Property ModuloID As Integer
        Property Nome As String
        Property Notes_HTML As String
        Property Notes_RTF As String
        Property Notes_TXT As String

        Property Photo As Byte()
        Property Thumbnail As Byte()
        Property CamposAdicionais As IEnumerable(Of Extensibility.AttributeValue)

        Property IdentificadorTemporario As Guid?

        ReadOnly Property AllowNew As Boolean
        ReadOnly Property AllowRemove As Boolean
        ReadOnly Property AllowUpdate As Boolean

        ''' <summary>
        ''' Load state is changed by calls, not properties, and each setter has a matching getter:
        ''' this one with DetalhesParciaisCarregados, AtualizaFotoCarregada with FotoCarregada.
        ''' </summary>
        Sub AtualizaDetalhesParciaisCarregados(ByVal todosOsCamposCarregados As Boolean)
        Sub AtualizaFotoCarregada(ByVal fotoCarregada As Boolean)
        Function Clone() As Object
        Function GetCodigoHash() As String
        ''' <summary>
        ''' Together with GetCodigoHash, lets a caller compare the current hash with the initial
        ''' one.
        ''' </summary>
        Function GetCodigoHashInicial() As String
        Function TodosOsCamposCarregados() As Boolean
        Function FotoCarregada() As Boolean
        Function DetalhesParciaisCarregados() As Boolean


    End Interface

    Public Interface IGaleria

        Property Multimedias As IEnumerable(Of IMultimedia)

        ''' <summary>
        ''' Returns an item list, while the non-modal variant below returns the gallery itself,
        ''' whose Multimedias and GaleriaAberta can then be queried.
        ''' </summary>
        Function AbreGaleria(conexao As String, utilizadorId As Integer, moduloId As Integer, soLeitura As Boolean, chave As String, multimedias As IEnumerable(Of IMultimedia), usaAtributos As Boolean, codGrupoAtributosGaleria As Nullable(Of Integer)) As IEnumerable(Of IMultimedia)
        Function AbreOuAtulizaGaleriaNaoModal(conexao As String, utilizadorId As Integer, moduloId As Integer, chave As String, multimedias As IEnumerable(Of IMultimedia), usaAtributos As Boolean, codGrupoAtributosGaleria As Nullable(Of Integer)) As IGaleria
        Function GaleriaAberta() As Boolean

    End Interface

    Public Interface IServicoMultimedia

        Function GetMultimedias(transacao As Microsoft.Data.SqlClient.SqlTransaction, moduloId As Integer, chave As String) As IEnumerable(Of IMultimedia)
        Function SetMultimedias(transacao As Microsoft.Data.SqlClient.SqlTransaction, moduloId As Integer, chave As String, multimedias As IEnumerable(Of IMultimedia)) As GalveTor.Shared.Libraries.BError
        Function ApagaMultimedias(transacao As Microsoft.Data.SqlClient.SqlTransaction, moduloId As Integer, chave As String) As GalveTor.Shared.Libraries.BError

    End Interface

End Namespace
