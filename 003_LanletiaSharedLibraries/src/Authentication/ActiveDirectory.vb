' Authenticates users against Active Directory and mirrors them into the application's database.
' GetUser binds to the domain, optionally validates the password and loads the UserPrincipal.
' GetUserGroups then reads that principal's authorization group names. The Friend methods write
' user data to Utilizadores and UtPref, and group links to UtilizadoresLn, through DBHelper on the
' connection string given at construction. SyncDatabaseUserGroups takes a user ID such as the one
' SyncDatabaseUser returns. Failures in the AD methods surface as BErrorException, while the sync
' methods log them and carry on.
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports Lanletia.GalveTor.Shared.Libraries

Namespace Authentication

    ''' <summary>
    ''' Implementação de autenticação pelo Active Directory
    ''' </summary>
    Public Class ActiveDirectory
        ''' <summary>
        ''' Used by both sync methods for every DBHelper call; GetUser and GetUserGroups never touch
        ''' the database.
        ''' </summary>
        Private ConnectionString As String

        ''' <summary>
        ''' Obtém o nome completo do utilizador que foi autenticado
        ''' </summary>
        ''' <value>Nome de utilizador</value>
        ''' <returns>Nome de utilizador</returns>
        Public Property DisplayName() As String = String.Empty


#Region "AD Connection"

        ''' <summary>
        ''' Construtor
        ''' </summary>
        ''' <param name="connectionString">String de conexão à BD do GalveTor</param>
        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>
        ''' Sincroniza com a BD os dados de um utilizador no AD
        ''' </summary>
        ''' <param name="userName">Nome de utilizador</param>
        ''' <param name="displayName">Nome de exibição</param>
        ''' <param name="email">Email</param>
        ''' <returns>ID do utilizador, após sincronização</returns>
        Friend Function SyncDatabaseUser(ByVal userName As String, ByVal displayName As String, ByVal email As String) As Integer?
            ' The whole batch runs as one statement through ExecuteScalar. It returns the resolved
            ' user ID, or Nothing when no row was found or created.
            Try
                Dim query As New Text.StringBuilder
                query.Append("DECLARE @id AS INT; ")
                query.Append(" ")
                ' A new user is created only when the login is unknown and the Global
                ' CriaAuto_ADUser setting is 1 or absent, because ISNULL turns a missing row into
                ' 1.
                query.Append("IF NOT EXISTS ( ")
                query.Append("		SELECT 1 ")
                query.Append("		FROM Utilizadores ")
                query.Append("		WHERE LOGIN = @Login ")
                query.Append("		) ")
                query.Append("	AND isnull(( ")
                query.Append("			SELECT Valor ")
                query.Append("			FROM AMS_Configuracoes_Modulo ")
                query.Append("			WHERE modulo = 'Global' ")
                query.Append("				AND chave = 'CriaAuto_ADUser' ")
                query.Append("			), 1) = 1 ")
                query.Append("BEGIN ")
                query.Append("	SET @id = ( ")
                ' New IDs are taken as the current maximum plus one rather than from an identity
                ' column.
                query.Append("			SELECT max(id) + 1 ")
                query.Append("			FROM utilizadores ")
                query.Append("			); ")
                query.Append(" ")
                query.Append("	INSERT INTO Utilizadores ( ")
                query.Append("		id ")
                query.Append("		,Password ")
                query.Append("		,Nome ")
                query.Append("		,Activo ")
                query.Append("		,TipoUtilizador ")
                query.Append("		,LOGIN ")
                query.Append("		,UPDPASS ")
                query.Append("		,Email ")
                query.Append("		) ")
                query.Append("	VALUES ( ")
                query.Append("		@id ")
                query.Append("		,'' ")
                query.Append("		,@Nome ")
                query.Append("		,1 ")
                query.Append("		,20 ")
                query.Append("		,@Login ")
                query.Append("		,1 ")
                query.Append("		,@Email ")
                query.Append("		) ")
                query.Append(" ")
                ' Each auto-created user also gets a UtPref row with fixed default preferences
                ' keyed by the new ID.
                query.Append("	INSERT INTO UtPref ( ")
                query.Append("		ut ")
                query.Append("		,mostranotif ")
                query.Append("		,painelnav ")
                query.Append("		,painelpers ")
                query.Append("		) ")
                query.Append("	VALUES ( ")
                query.Append("		@id ")
                query.Append("		,0 ")
                query.Append("		,4 ")
                query.Append("		,1 ")
                query.Append("		) ")
                query.Append("END ")
                query.Append("ELSE ")
                query.Append("BEGIN ")
                ' This branch also runs when the login is unknown but auto-creation is disabled.
                ' The subquery then yields NULL, the updates match no row and the batch returns
                ' NULL.
                query.Append("	SET @id = ( ")
                query.Append("			SELECT id ")
                query.Append("			FROM Utilizadores ")
                query.Append("			WHERE LOGIN = @Login ")
                query.Append("			); ")
                ' An email already stored is kept, and only a null or empty one is replaced by the
                ' AD email. The name is always refreshed and the password cleared.
                query.Append(" If exists (select 1 from Utilizadores where Id = @id and Email is not null and Email <> '') ")
                query.Append(" Begin")
                query.Append("	UPDATE Utilizadores ")
                query.Append("	SET Password = '' ")
                query.Append("		,Nome = @Nome ")
                query.Append("		,UpdPass = 1 ")
                query.Append("	WHERE id = @id ")
                query.Append("END ")
                query.Append("ELSE ")
                query.Append("BEGIN ")
                query.Append("	UPDATE Utilizadores ")
                query.Append("	SET Password = '' ")
                query.Append("		,Nome = @Nome ")
                query.Append("		,Email = @Email ")
                query.Append("		,UpdPass = 1 ")
                query.Append("	WHERE id = @id ")
                query.Append("END ")
                query.Append("END; ")
                query.Append(" ")
                ' IntegrityCheck is recomputed for both new and existing users. It is the MD5 of
                ' ID, Login, Password, EntID and ColabID concatenated, stored as hex without the
                ' 0x prefix (CONVERT style 2), so it reflects the password just cleared.
                query.Append("UPDATE Utilizadores ")
                query.Append("SET IntegrityCheck = ( ")
                query.Append("		SELECT CONVERT(VARCHAR(128), Hashbytes('MD5', (Cast(ID AS VARCHAR) + [Login] + ISNULL([Password], '') + cast(ISNULL(EntID, 0) AS VARCHAR) + Cast(ISNULL(ColabID, 0) AS VARCHAR))), 2) ")
                query.Append("		) ")
                query.Append("WHERE id = @id ")
                query.Append(" ")
                query.Append("SELECT @id ")

                Dim parDefs As Object() = Nothing : DBHelper.LimpaParametros(parDefs)
                ' Nome falls back to the login when AD supplies no display name.
                DBHelper.AdicionaParametros(parDefs, "@Nome", SqlDbType.VarChar, IIf(String.IsNullOrEmpty(displayName), userName, displayName))
                DBHelper.AdicionaParametros(parDefs, "@Login", SqlDbType.VarChar, userName)
                DBHelper.AdicionaParametros(parDefs, "@Email", SqlDbType.VarChar, BUtils.ACStr(email))

                ' The scalar result is converted to a nullable integer, so a NULL @id comes back
                ' as Nothing.
                Return BUtils.ACIntNullable(DBHelper.ExecuteScalar(Me.ConnectionString, query.ToString, parDefs))

            Catch ex As Exception
                BError.LogSystemError(ex) 'Se ocorrer algum erro, não sincroniza o utilizador, nem permite o acesso do utilizador.
                ' Callers get the same Nothing as for a login that was neither found nor created.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Relaciona o utilizador de AD com os grupos do AD, aos quais o utilizador pertence, e cria os grupos em GalveTor, caso seja necessário
        ''' </summary>
        ''' <param name="UserName">Nome do utilizador</param>
        ''' <param name="ID">ID do utilizador</param>
        ''' <param name="Groups">Grupos de AD</param>
        Friend Sub SyncDatabaseUserGroups(ByVal UserName As String, ByVal ID As Integer, ByVal Groups As List(Of String))
            Try
                ' Only links to groups that carry an AD group name are removed first. Memberships
                ' in groups without an ADGroup survive each sync, while AD-derived ones are
                ' rebuilt from the list.
                Dim sqlQuery As New System.Text.StringBuilder("delete from UtilizadoresLn where UtilizadorId=@ID and exists (select 1 from GruposUt where GruposUt.GrupoUtId=UtilizadoresLn.GrupoUtId and ADGroup<>''); declare @grupo as varchar(200); ")
                Dim grupoIndex As Integer = 0
                Groups.ForEach(Sub(group)
                                   ' Parameter names are numbered by list position (@ADGroup0,
                                   ' @ADGroup1, ...). The loop below binds values by the same
                                   ' index, so both must walk Groups in the same order.
                                   Dim parNome As String = "@ADGroup" & grupoIndex
                                   grupoIndex += 1
                                   ' Matching ignores case. An AD group with no GruposUt row is
                                   ' skipped, and when several rows match only the one TOP 1
                                   ' returns is linked.
                                   sqlQuery.AppendFormat("IF EXISTS(SELECT 1 FROM gruposut WHERE upper(ADgroup)=upper({0})) ", parNome)
                                   sqlQuery.AppendFormat("BEGIN ")
                                   sqlQuery.AppendFormat("	SET @grupo=(select top 1 grupoutid from gruposut where upper(ADgroup)=upper({0})); ", parNome)
                                   sqlQuery.AppendFormat("	INSERT INTO UtilizadoresLn(UtilizadorID, GrupoUtID) VALUES (@ID, @grupo); ")
                                   sqlQuery.AppendFormat("end ")
                               End Sub)
                Dim parDefs As Object() = Nothing : DBHelper.LimpaParametros(parDefs)
                DBHelper.AdicionaParametros(parDefs, "@ID", SqlDbType.Int, ID)
                For i As Integer = 0 To Groups.Count - 1
                    DBHelper.AdicionaParametros(parDefs, "@ADGroup" & i, SqlDbType.VarChar, Groups(i))
                Next
                ' Deletion and inserts run as one batch. With an empty Groups list only the delete
                ' runs, and a Nothing list throws inside the Try and is only logged.
                DBHelper.ExecuteUpdate(Me.ConnectionString, sqlQuery.ToString, parDefs)
            Catch ex As Exception
                BError.LogSystemError(ex) 'Se ocorrer algum erro, não sincroniza os grupos do utilizador.
            End Try
        End Sub
#End Region


#Region "AD Methods"

        ''' <summary>
        ''' Carrega as informações de um utilizador no AD, especificado pela pesquisa de nome de utilizador
        ''' </summary>
        ''' <param name="domainName">Nome de domínio</param>
        ''' <param name="domaniUsername">Nome de utilizador de domínio (opcional)</param>
        ''' <param name="domainPassword">Palavra chave de acesso ao domínio (opcional)</param>
        ''' <param name="username">Conta de utilizador</param>
        ''' <param name="password">Palavra chave de acesso da conta de utilizador</param>
        ''' <param name="validatePassword">Indica se devem ser validadas as credenciais. Nos casos onde o 2FA está ativo, deve ser comportamento normal</param>
        ''' <returns>Utilizador ou null, caso tenha ocorrido um erro</returns>
        Public Function GetUser(ByVal domainName As String, ByVal domaniUsername As String, ByVal domainPassword As String, ByVal username As String, ByVal password As String, ByVal validatePassword As Boolean) As UserPrincipal

            ' The domain account name is used only when domainPassword is given, and then defaults
            ' to the user's own login.
            If String.IsNullOrEmpty(domaniUsername) Then domaniUsername = username


            'Carrega-se o utilizador com o Domain Context
            Dim contextoDominio As PrincipalContext
            Try
                ' Without a domain password the context binds with the running process's own
                ' credentials.
                If Not String.IsNullOrEmpty(domainPassword) Then
                    contextoDominio = New PrincipalContext(ContextType.Domain, domainName, domaniUsername, domainPassword)
                Else
                    contextoDominio = New PrincipalContext(ContextType.Domain, domainName)
                End If
            Catch ex As PrincipalServerDownException
                BError.LogSystemError(ex)
                Throw New Exceptions.BErrorException(New BError("Não foi possível conectar ao servidor, ou este não foi encontrado."))
            Catch ex As Exception
                BError.LogSystemError(ex)
                Throw New Exceptions.BErrorException(New BError("Erro ao conectar ao servidor."))
            End Try

            'Valida as credenciais
            Dim validado As Boolean = False
            ' With validatePassword False, as in two-factor flows, the password is not checked and
            ' loading proceeds straight away.
            If validatePassword Then
                validado = contextoDominio.ValidateCredentials(username, password, ContextOptions.Negotiate)
                If Not validado Then
                    ' The context is disposed before the invalid-credentials error because no
                    ' principal using it will be returned.
                    contextoDominio.Dispose()
                    Throw New Exceptions.BErrorException(New BError("Nome de utilizador ou palavra-passe inválidos."))
                End If
            Else
                validado = True
            End If


            'Obtém o utilizador de AD
            Dim utilizadorAD As UserPrincipal = Nothing
            If validado Then
                Try
                    ' A missing user is thrown as an exception, so the Catch below treats it like
                    ' a lookup failure and starts the fallbacks.
                    utilizadorAD = UserPrincipal.FindByIdentity(contextoDominio, username)
                    If utilizadorAD Is Nothing Then
                        Throw New Exceptions.BErrorException(New BError("Erro ao carregar o utilizador, ou este não foi encontrado."))
                    End If

                Catch ex As Exception
                    ' Fallbacks run in order, each entered only when the one before throws. First
                    ' the context is rebound with the user's own credentials and searched again,
                    ' then a UserPrincipal is built on that context, then one with login, password
                    ' and enabled flag. A constructed principal is accepted only if its Guid is
                    ' set.
                    Try
                        contextoDominio.Dispose()
                        contextoDominio = New PrincipalContext(ContextType.Domain, domainName, username, password)
                        utilizadorAD = UserPrincipal.FindByIdentity(contextoDominio, username)
                        If utilizadorAD Is Nothing Then
                            Throw New Exceptions.BErrorException(New BError("Erro ao carregar o utilizador, ou este não foi encontrado."))
                        End If
                    Catch ex1 As Exception
                        Try
                            utilizadorAD = New UserPrincipal(contextoDominio)
                            If utilizadorAD Is Nothing OrElse utilizadorAD.Guid Is Nothing Then
                                Throw New Exceptions.BErrorException(New BError("Erro ao carregar o utilizador, ou este não foi encontrado."))
                            End If
                        Catch ex2 As Exception
                            Try
                                utilizadorAD = New UserPrincipal(contextoDominio, username, password, True)
                                If utilizadorAD Is Nothing OrElse utilizadorAD.Guid Is Nothing Then
                                    Throw New Exceptions.BErrorException(New BError("Erro ao carregar o utilizador, ou este não foi encontrado."))
                                End If
                            Catch ex3 As Exception
                                ' Only after all four attempts fail are their four exceptions
                                ' logged together and one generic error thrown.
                                BError.LogSystemError(ex)
                                BError.LogSystemError(ex1)
                                BError.LogSystemError(ex2)
                                BError.LogSystemError(ex3)
                                contextoDominio.Dispose()
                                Throw New Exceptions.BErrorException(New BError("Erro ao carregar o utilizador, ou este não foi encontrado."))
                            End Try
                        End Try
                    End Try
                End Try
            End If

            ' On success the context is left undisposed, since the returned principal is bound to
            ' it.
            Return utilizadorAD
        End Function


        ''' <summary>
        ''' Devolve a lista de grupos de um utilizador
        ''' </summary>
        ''' <param name="user">Utilizador</param>
        ''' <returns>Lista de grupos a que o utilizador pertence</returns>
        Public Function GetUserGroups(ByVal user As UserPrincipal) As List(Of String)
            ' A Nothing user yields Nothing, not an empty list.
            If user Is Nothing Then
                Return Nothing
            End If

            Try
                ' GetAuthorizationGroups returns the security groups the user belongs to,
                ' including nested ones. ToList forces the full directory enumeration inside the
                ' Try, so its failures are caught here.
                Return user.GetAuthorizationGroups.ToList.Select(Function(g) g.Name).ToList
            Catch ex As Exception
                ' A failed lookup returns Nothing after logging, the same result as for a Nothing
                ' user.
                BError.LogSystemError("Erro ao carregar grupos de utilizadores.")
                BError.LogSystemError(ex)

                Return Nothing
            End Try
        End Function


#End Region

    End Class

End Namespace
