''' <summary>
''' Contexts (module ids) under which multimedia items are stored.
''' </summary>
Public Enum ContextosMultimedia
    Attributes = 20074
End Enum

Namespace Controladores

    ''' <summary>
    ''' Entry point for multimedia galleries: the items (images with name, notes and thumbnail) are kept in AMS_Multimedia
    ''' under a module id and a key; the gallery window is the IGaleria that the application sets (the product's window is
    ''' not in this library).
    ''' </summary>
    Public Class ControladorMultimedia

        ''' <summary>
        ''' Set by the application. While it is Nothing, AbreGaleria returns the items it was given
        ''' unchanged.
        ''' </summary>
        Public Shared Property Galeria As Interfaces.Multimedia.IGaleria

        ''' <summary>The items given become the ones under the module and key: others are deleted, known ids updated (the
        ''' photo only when it was loaded), new ones added with the next id.</summary>
        Public Shared Function SetMultimedias(transacao As Microsoft.Data.SqlClient.SqlTransaction, moduloId As Integer, chave As String, multimedias As IEnumerable(Of Interfaces.Multimedia.IMultimedia)) As BError
            Dim result As New BError
            ' A Nothing list counts as empty, so every item under the module and key is deleted.
            Dim lista = If(multimedias, New List(Of Interfaces.Multimedia.IMultimedia)).ToList()
            Dim mantidos = Parametros(moduloId, chave)
            For i = 0 To lista.Count - 1
                ' This adds one kept-id parameter per item, @ID0 to @IDn-1, to the same array that
                ' holds the module and key.
                DBHelper.AdicionaParametros(mantidos, "ID" & i, SqlDbType.Int, lista(i).ID)
            Next
            ' The leading 0 keeps the NOT IN list valid when there are no items. For example, two
            ' items with ids 5 and 0 give "not in (0, @ID0, @ID1)". Deletion runs before ids are
            ' assigned, so new items keep no existing row.
            DBHelper.ExecuteUpdate(transacao, "delete from AMS_Multimedia where ModuloID=@ModuloID and [Key]=@Key and ID not in (0" & String.Concat(lista.Select(Function(m, i) ", @ID" & i)) & ")", mantidos)
            For Each m In lista
                Dim existe() As Object = Nothing
                DBHelper.LimpaParametros(existe)
                DBHelper.AdicionaParametros(existe, "ID", SqlDbType.Int, m.ID)
                ' An item is new when its id is 0 or no row has that id in the whole table. If the
                ' id exists under another module or key, the row is updated and moved here.
                Dim novo = m.ID = 0 OrElse BUtils.ACInt(DBHelper.ExecuteScalar(transacao, "select count(1) from AMS_Multimedia where ID=@ID", existe)) = 0
                ' The next id is the highest in the table plus one: 41 gives 42, and an empty
                ' table gives 1. Under updlock and holdlock, the range stays locked until the
                ' transaction ends. A non-zero id that is not in the table is inserted as it is.
                If m.ID = 0 Then m.ID = BUtils.ACInt(DBHelper.ExecuteScalar(transacao, "select isnull(max(ID), 0) + 1 from AMS_Multimedia with (updlock, holdlock)"))
                ' The caller's objects are changed in place, so they end up with the stored id,
                ' module and key.
                m.ModuloID = moduloId : m.Key = chave
                Dim p = Parametros(moduloId, chave)
                DBHelper.AdicionaParametros(p, "ID", SqlDbType.Int, m.ID)
                DBHelper.AdicionaParametros(p, "Nome", SqlDbType.NVarChar, BUtils.ACNullableStr(m.Nome))
                DBHelper.AdicionaParametros(p, "Notes_HTML", SqlDbType.NVarChar, BUtils.ACNullableStr(m.Notes_HTML))
                DBHelper.AdicionaParametros(p, "Notes_RTF", SqlDbType.NVarChar, BUtils.ACNullableStr(m.Notes_RTF))
                DBHelper.AdicionaParametros(p, "Notes_TXT", SqlDbType.NVarChar, BUtils.ACNullableStr(m.Notes_TXT))
                DBHelper.AdicionaParametros(p, "Photo", SqlDbType.VarBinary, If(CObj(m.Photo), DBNull.Value))
                DBHelper.AdicionaParametros(p, "Thumbnail", SqlDbType.VarBinary, If(CObj(m.Thumbnail), DBNull.Value))
                ' Only the update uses this flag. Inserts always write the photo. For an update
                ' whose photo wasn't loaded, the stored Photo and Thumbnail are kept instead of
                ' being overwritten with what the item holds.
                DBHelper.AdicionaParametros(p, "FotoCarregada", SqlDbType.Bit, novo OrElse m.FotoCarregada())
                DBHelper.ExecuteUpdate(transacao, If(novo, "insert into AMS_Multimedia (ID, ModuloID, [Key], Nome, Notes_HTML, Notes_RTF, Notes_TXT, Photo, Thumbnail) values (@ID, @ModuloID, @Key, @Nome, @Notes_HTML, @Notes_RTF, @Notes_TXT, @Photo, @Thumbnail)",
                    "update AMS_Multimedia set ModuloID=@ModuloID, [Key]=@Key, Nome=@Nome, Notes_HTML=@Notes_HTML, Notes_RTF=@Notes_RTF, Notes_TXT=@Notes_TXT, Photo=case when @FotoCarregada=1 then @Photo else Photo end, Thumbnail=case when @FotoCarregada=1 then @Thumbnail else Thumbnail end where ID=@ID"), p)
            Next
            ' EditedRecord is reported whatever mix of inserts, updates and deletes ran. Database
            ' errors are not caught here.
            result.SetSuccess(BError.enumOperSuccess.EditedRecord)
            Return result
        End Function

        ''' <summary>The items stored under the module and key, photos loaded.</summary>
        Public Shared Function GetMultimedias(transacao As Microsoft.Data.SqlClient.SqlTransaction, moduloId As Integer, chave As String) As List(Of Interfaces.Multimedia.IMultimedia)
            ' Ordered by ID. Each row becomes a Multimedia with both loaded flags True and its
            ' starting hash taken from the row's values.
            Dim dados = DBHelper.ExecuteDataSet(transacao, "select * from AMS_Multimedia where ModuloID=@ModuloID and [Key]=@Key order by ID", Parametros(moduloId, chave), "AMS_Multimedia")
            Return dados.Tables(0).AsEnumerable().Select(Function(r) CType(New Multimedia(r), Interfaces.Multimedia.IMultimedia)).ToList()
        End Function

        Public Shared Function ApagaMultimedias(transacao As Microsoft.Data.SqlClient.SqlTransaction, moduloId As Integer, chave As String) As BError
            Dim result As New BError
            ' Removes every item under the module and key. DeletedRecord is reported even when
            ' none existed.
            DBHelper.ExecuteUpdate(transacao, "delete from AMS_Multimedia where ModuloID=@ModuloID and [Key]=@Key", Parametros(moduloId, chave))
            result.SetSuccess(BError.enumOperSuccess.DeletedRecord)
            Return result
        End Function

        Private Shared Function Parametros(moduloId As Integer, chave As String) As Object()
            ' Each call starts from a new array. SetMultimedias uses one for the delete and one
            ' per row, so their parameters never mix.
            Dim p() As Object = Nothing
            DBHelper.LimpaParametros(p)
            DBHelper.AdicionaParametros(p, "ModuloID", SqlDbType.Int, moduloId)
            DBHelper.AdicionaParametros(p, "Key", SqlDbType.VarChar, chave)
            Return p
        End Function

        Public Shared Function AbreGaleria(conexao As String, utilizadorId As Integer, contexto As ContextosMultimedia, soLeitura As Boolean, chave As String, multimedias As IEnumerable(Of Interfaces.Multimedia.IMultimedia), usaAtributos As Boolean, codGrupoAtributosGaleria As Integer?) As IEnumerable(Of Interfaces.Multimedia.IMultimedia)
            If Galeria Is Nothing Then Return multimedias
            Return Galeria.AbreGaleria(conexao, utilizadorId, contexto, soLeitura, chave, multimedias, usaAtributos, codGrupoAtributosGaleria)
        End Function

    End Class

    ''' <summary>An item of a gallery, as AMS_Multimedia keeps it.</summary>
    Public Class Multimedia
        Implements Interfaces.Multimedia.IMultimedia

        ''' <summary>
        ''' Both flags start True, so an item counts as fully loaded until the gallery changes them
        ''' through the Atualiza methods.
        ''' </summary>
        Private _fotoCarregada As Boolean = True
        Private _detalhesCarregados As Boolean = True
        ''' <summary>
        ''' The hash is taken at construction. When GetCodigoHash differs from GetCodigoHashInicial,
        ''' the name, notes, photo or thumbnail changed after the item was built.
        ''' </summary>
        Private ReadOnly _hashInicial As String

        Sub New()
            _hashInicial = GetCodigoHash()
        End Sub

        Friend Sub New(r As DataRow)
            ID = CInt(r("ID")) : ModuloID = CInt(r("ModuloID")) : Key = BUtils.ACStr(r("Key"))
            Nome = BUtils.ACStrNullable(r("Nome")) : Notes_HTML = BUtils.ACStrNullable(r("Notes_HTML")) : Notes_RTF = BUtils.ACStrNullable(r("Notes_RTF")) : Notes_TXT = BUtils.ACStrNullable(r("Notes_TXT"))
            ' TryCast gives Nothing for a DBNull column.
            Photo = TryCast(r("Photo"), Byte()) : Thumbnail = TryCast(r("Thumbnail"), Byte())
            _hashInicial = GetCodigoHash()
        End Sub

        Property ID As Integer Implements Interfaces.Multimedia.IMultimedia.ID
        Property Key As String Implements Interfaces.Multimedia.IMultimedia.Key
        Property ModuloID As Integer Implements Interfaces.Multimedia.IMultimedia.ModuloID
        Property Nome As String Implements Interfaces.Multimedia.IMultimedia.Nome
        Property Notes_HTML As String Implements Interfaces.Multimedia.IMultimedia.Notes_HTML
        Property Notes_RTF As String Implements Interfaces.Multimedia.IMultimedia.Notes_RTF
        Property Notes_TXT As String Implements Interfaces.Multimedia.IMultimedia.Notes_TXT
        Property Photo As Byte() Implements Interfaces.Multimedia.IMultimedia.Photo
        Property Thumbnail As Byte() Implements Interfaces.Multimedia.IMultimedia.Thumbnail
        Property CamposAdicionais As IEnumerable(Of Extensibility.AttributeValue) Implements Interfaces.Multimedia.IMultimedia.CamposAdicionais
        Property IdentificadorTemporario As Guid? Implements Interfaces.Multimedia.IMultimedia.IdentificadorTemporario
        ReadOnly Property AllowNew As Boolean = True Implements Interfaces.Multimedia.IMultimedia.AllowNew
        ReadOnly Property AllowRemove As Boolean = True Implements Interfaces.Multimedia.IMultimedia.AllowRemove
        ReadOnly Property AllowUpdate As Boolean = True Implements Interfaces.Multimedia.IMultimedia.AllowUpdate

        Sub AtualizaDetalhesParciaisCarregados(todosOsCamposCarregados As Boolean) Implements Interfaces.Multimedia.IMultimedia.AtualizaDetalhesParciaisCarregados
            _detalhesCarregados = todosOsCamposCarregados
        End Sub
        Sub AtualizaFotoCarregada(fotoCarregada As Boolean) Implements Interfaces.Multimedia.IMultimedia.AtualizaFotoCarregada
            _fotoCarregada = fotoCarregada
        End Sub
        Function Clone() As Object Implements Interfaces.Multimedia.IMultimedia.Clone
            ' MemberwiseClone is shallow. The clone shares the Photo and Thumbnail arrays and
            ' CamposAdicionais, and it keeps the same starting hash and loaded flags.
            Return MemberwiseClone()
        End Function
        Function GetCodigoHash() As String Implements Interfaces.Multimedia.IMultimedia.GetCodigoHash
            Using sha = Security.Cryptography.SHA256.Create()
                ' The hash leaves out ID, ModuloID, Key and CamposAdicionais. The text fields are
                ' joined with "|", the byte arrays enter as Base64, and a Nothing array counts as
                ' empty.
                Return Convert.ToBase64String(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(String.Join("|", Nome, Notes_HTML, Notes_RTF, Notes_TXT, Convert.ToBase64String(If(Photo, New Byte() {})), Convert.ToBase64String(If(Thumbnail, New Byte() {}))))))
            End Using
        End Function
        Function GetCodigoHashInicial() As String Implements Interfaces.Multimedia.IMultimedia.GetCodigoHashInicial
            Return _hashInicial
        End Function
        Function TodosOsCamposCarregados() As Boolean Implements Interfaces.Multimedia.IMultimedia.TodosOsCamposCarregados
            Return _fotoCarregada AndAlso _detalhesCarregados
        End Function
        Function FotoCarregada() As Boolean Implements Interfaces.Multimedia.IMultimedia.FotoCarregada
            Return _fotoCarregada
        End Function
        Function DetalhesParciaisCarregados() As Boolean Implements Interfaces.Multimedia.IMultimedia.DetalhesParciaisCarregados
            Return _detalhesCarregados
        End Function
    End Class

End Namespace
