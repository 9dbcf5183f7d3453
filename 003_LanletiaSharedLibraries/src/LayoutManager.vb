' Stores and reads saved layouts, each a DL_Layouts row keyed by ModuleName and Property that
' holds text and binary values, plus DL_LayoutUsers rows that share a layout with other users. It
' also decides who may change, delete, create or set a layout as default. Many operations come in
' pairs: a connection-string overload opens a connection and transaction and passes them to a
' transaction overload that does the work, so several calls can share one transaction. GetLayouts
' loads layouts with their user rows and computes flags for the calling user. SetLayout validates,
' may clear competing layouts when a supervisor saves, and then writes through data adapters;
' DeleteLayout removes a layout together with its user rows. The permission helpers read the
' Supervisor column of Utilizadores and look for supervisor-saved layouts assigned to a user, and
' several methods call SetLayout or DeleteLayout again inside the caller's transaction.
Imports System.Text
Imports Lanletia.GalveTor.[Shared].Libraries
Imports Lanletia.GalveTor.[Shared].Libraries.DBHelper
Imports Lanletia.GalveTor.[Shared].Libraries.Exceptions
Imports Lanletia.GalveTor.[Shared].Libraries.BError
Imports Microsoft.Data.SqlClient


''' <summary>
''' Every method here is Shared. The state lives in the database and in the Layout objects that
''' callers pass in and get back.
''' </summary>
Public Class LayoutManager

    ''' <summary>
    ''' In-memory form of one DL_Layouts row plus its DL_LayoutUsers rows. Id, UserId, AllowUpdate
    ''' and UtilizadorPodePredefinirLayout can only be set from inside this assembly, by GetLayouts
    ''' and SetLayout; the one exception is SetID.
    ''' </summary>
    Public Class Layout

        ''' <summary>
        ''' One DL_LayoutUsers row: a user the layout is shared with. IsDefault is nullable and is
        ''' written back through ACNullableBool in SetLayout.
        ''' </summary>
        Public Class User
            Public Property UserId As Integer
            Public Property IsDefault As Boolean?
        End Class

        ''' <summary>
        ''' Criteria for GetLayouts and the permission queries. Each field goes through
        ''' ACNullableInt or ACNullableStr, and the where clauses ignore a criterion whose parameter
        ''' is null. CarregaTodosOsCampos set to False makes GetLayouts select null in place of
        ''' BinaryValue.
        ''' </summary>
        Public Class Filter
            Public Property Id As Integer? = Nothing
            Public Property ModuleName As String = Nothing
            Public Property [Property] As String = Nothing
            Public Property CarregaTodosOsCampos As Boolean = True
        End Class

        ''' <summary>
        ''' 0 marks a layout that has not been stored yet. SetLayout then makes the caller the owner
        ''' and assigns the next Id, max(Id)+1.
        ''' </summary>
        Friend _Id As Integer
        Public ReadOnly Property Id As Integer
            Get
                Return _Id
            End Get
        End Property

        ''' <summary>Sets the Id; Nothing gives 0, so the next save writes the layout as a new row.</summary>
        Public Sub SetID(id As Integer?)
            _Id = id.GetValueOrDefault()
        End Sub

        ''' <summary>
        ''' GetLayouts fills this in two steps: first from the SQL AllowUpdate column, then it
        ''' overwrites it with UtilizadorPodeManipularLayout for the querying user.
        ''' </summary>
        Friend _AllowUpdate As Boolean
        Public ReadOnly Property AllowUpdate As Boolean
            Get
                Return _AllowUpdate
            End Get
        End Property

        Public Property Description As String

        ''' <summary>
        ''' Owner of the layout. SetLayout gives a new layout (Id 0) the caller as owner, and both
        ''' SetLayout and DeleteLayout refuse to act when the owner differs from the caller.
        ''' </summary>
        Friend _UserId As Integer
        Public ReadOnly Property UserId As Integer
            Get
                Return _UserId
            End Get
        End Property

        Public Property ModuleName As String = String.Empty
        Public Property [Property] As String = String.Empty
        Public Property Value As String = String.Empty
        ''' <summary>
        ''' When GetLayouts runs with CarregaTodosOsCampos set to False, the column comes back null
        ''' and this becomes Nothing. Saving such a layout then keeps the stored bytes rather than
        ''' clearing them.
        ''' </summary>
        Public Property BinaryValue As Byte() = New Byte(-1) {}
        ''' <summary>
        ''' GetLayouts always selects null for this column and never assigns it, so loaded layouts
        ''' keep the empty default. GetValorBinarioOpcoesImpressaoLayouts reads the stored value
        ''' separately.
        ''' </summary>
        Public Property ValorBinarioOpcoesImpressao As Byte() = New Byte(-1) {}
        Public Property VisibleForAll As Boolean = False
        Public Property IsDefault As Boolean = False
        ''' <summary>
        ''' When True, only an owner who is also a supervisor may change the layout. A new save with
        ''' this flag set makes SetLayout delete or detach competing layouts for the same ModuleName
        ''' and Property.
        ''' </summary>
        Public Property GravadoPorSupervisor As Boolean?
        Public Property Users As List(Of User) = New List(Of User)

        ''' <summary>
        ''' Computed by GetLayouts for the querying user. DefinirLayoutPrefedinido refuses to act
        ''' unless it is set.
        ''' </summary>
        Friend Property _UtilizadorPodePredefinirLayout As Boolean = False

        Public ReadOnly Property UtilizadorPodePredefinirLayout As Boolean
            Get
                Return _UtilizadorPodePredefinirLayout
            End Get
        End Property

        ''' <summary>
        ''' True when the user owns the layout and it is marked default, or when the user appears in
        ''' Users with IsDefault set. For example, owner 5 with IsDefault False and Users holding
        ''' {UserId 7, IsDefault True} gives True for 7 and False for 5.
        ''' </summary>
        Public Function DefaultParaUtilizador(utilizadorId As Integer) As Boolean
            Return (Me.UserId = utilizadorId AndAlso Me.IsDefault) OrElse
                (Not Me.Users Is Nothing AndAlso Me.Users.Any(Function(u) u.UserId = utilizadorId AndAlso BUtils.ACBool(u.IsDefault)))
        End Function

        ''' <summary>
        ''' Only a supervisor-saved layout restricts this. GravadoPorSupervisor False gives True for
        ''' anyone; True gives True only when utilizadorId equals UserId.
        ''' </summary>
        Public Function UtilizadorPodeSelecionarColunas(utilizadorId As Integer) As Boolean
            Return Not BUtils.ACBool(GravadoPorSupervisor) OrElse UserId = utilizadorId
        End Function

        ''' <summary>
        ''' Opens its own connection and transaction just to run the check, and never commits them.
        ''' Any exception is logged through BError.LogSystemError and the result is False.
        ''' </summary>
        Public Function UtilizadorPodeManipularLayout(conexao As String, utilizadorId As Integer) As Boolean

            Try
                Using cnn As New SqlConnection(conexao)
                    cnn.Open()
                    Using tr = cnn.BeginTransaction()
                        Return Me.UtilizadorPodeManipularLayout(tr, utilizadorId)
                    End Using
                End Using
            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try

            Return False

        End Function

        ''' <summary>
        ''' The caller must always be the owner. For a supervisor-saved layout the owner must also
        ''' be a supervisor according to UtilizadorEAdmin. For example, owner 5 with
        ''' GravadoPorSupervisor True and Supervisor 0 for user 5 gives False.
        ''' </summary>
        Public Function UtilizadorPodeManipularLayout(transacao As SqlTransaction, utilizadorId As Integer) As Boolean
            Return (Not BUtils.ACBool(GravadoPorSupervisor) OrElse LayoutManager.UtilizadorEAdmin(transacao, utilizadorId)) AndAlso utilizadorId = Me.UserId
        End Function

    End Class

    ''' <summary>
    ''' Row shape returned by GetUsers: user id, name, username, group name and the unit name looked
    ''' up in AMS_Unidades.
    ''' </summary>
    Public Class LayoutUser
        Public Property IDUser As Integer
        Public Property Nome As String
        Public Property Username As String
        Public Property Grupo As String
        Public Property UnidadeLab As String
    End Class

    ''' <summary>
    ''' These names appear both in SQL text and as DataSet table keys, so every fill and every
    ''' ds.Tables lookup must use the same constant.
    ''' </summary>
    Private Const TableName As String = "DL_Layouts"
    Private Const TableName_Users As String = "DL_LayoutUsers"


#Region "Sync [DL_Layouts] and [DL_LayoutUsers]"

    ''' <summary>
    ''' Returns Nothing when no layout with that Id is visible to UserId, or when the public
    ''' GetLayouts returns Nothing after an exception.
    ''' </summary>
    Public Shared Function GetLayout(ConnectionString As String, UserId As Integer, Id As Integer) As Layout
        Return GetLayouts(ConnectionString, UserId, New Layout.Filter() With {.Id = Id})?.FirstOrDefault()
    End Function

    ''' <summary>
    ''' The private GetLayouts returns a list, possibly empty, or throws. FirstOrDefault gives
    ''' Nothing when the Id is missing or not visible to UserId.
    ''' </summary>
    Public Shared Function GetLayout(Transaction As SqlTransaction, UserId As Integer, Id As Integer) As Layout
        Return GetLayouts(Transaction, UserId, New Layout.Filter() With {.Id = Id}).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Read-only wrapper around the private GetLayouts. After a successful load it rolls the
    ''' transaction back, since nothing was written. On an exception it rolls back and returns
    ''' Nothing instead of rethrowing.
    ''' </summary>
    Public Shared Function GetLayouts(ConnectionString As String, UserId As Integer, Filter As Layout.Filter) As List(Of Layout)
        Dim lst As List(Of Layout) = Nothing

        Dim cnn = New SqlConnectionStringBuilder(ConnectionString)
        ' Without this, ADO.NET removes the password from ConnectionString once the connection is
        ' open. Code that reads Transaction.Connection.ConnectionString needs it intact.
        cnn.PersistSecurityInfo = True
        Dim tr As SqlTransaction = Nothing
        Dim dbConn As SqlConnection = Nothing

        Try
            dbConn = New SqlConnection(cnn.ConnectionString)
            dbConn.Open()
            tr = dbConn.BeginTransaction()
            lst = GetLayouts(tr, UserId, Filter)
            tr.Rollback()
        Catch ex As Exception
            If (Not tr Is Nothing) Then
                tr.Rollback()
            End If
        Finally
            dbConn.Close()
            tr = Nothing
        End Try

        Return lst

    End Function

    ''' <summary>
    ''' Loads the layouts that match the filter and are visible to userId, attaches their
    ''' DL_LayoutUsers rows and computes the per-user flags. A Nothing userId lifts the visibility
    ''' restriction; SetLayout uses this to reach every owner's layouts. Errors are logged and
    ''' rethrown wrapped in BErrorException.
    ''' </summary>
    Private Shared Function GetLayouts(transaction As SqlTransaction, userId As Integer?, filter As Layout.Filter) As List(Of Layout)

        Dim ds As New DataSet()

        Try

            Dim Parm As Object() = Nothing
            LimpaParametros(Parm)

            AdicionaParametros(Parm, "@Id", SqlDbType.Int, BUtils.ACNullableInt(filter.Id))
            AdicionaParametros(Parm, "@ModuleName", SqlDbType.VarChar, BUtils.ACNullableStr(filter.ModuleName))
            AdicionaParametros(Parm, "@UserId", SqlDbType.Int, BUtils.ACNullableInt(userId))
            AdicionaParametros(Parm, "@Property", SqlDbType.VarChar, BUtils.ACNullableStr(filter.Property))

            Dim strSql As New StringBuilder

            strSql.Append("select ")
            ' The two column lists differ only in BinaryValue. Because the name is the same in
            ' both, the mapping below can read row("BinaryValue") either way and gets DBNull in
            ' the short form.
            If (filter.CarregaTodosOsCampos) Then
                strSql.AppendLine("	Id")
                strSql.AppendLine("	, Description")
                strSql.AppendLine("	, UserId")
                strSql.AppendLine("	, ModuleName")
                strSql.AppendLine("	, Property")
                strSql.AppendLine("	, Value")
                strSql.AppendLine("	, BinaryValue")
                strSql.AppendLine("	, null ValorBinarioOpcoesImpressao")
                strSql.AppendLine("	, VisibleForAll")
                strSql.AppendLine("	, IsDefault")
                strSql.AppendLine("	, GravadoPorSupervisor")
            Else
                strSql.AppendLine("	Id")
                strSql.AppendLine("	, Description")
                strSql.AppendLine("	, UserId")
                strSql.AppendLine("	, ModuleName")
                strSql.AppendLine("	, Property")
                strSql.AppendLine("	, Value")
                strSql.AppendLine("	, null BinaryValue")
                strSql.AppendLine("	, null ValorBinarioOpcoesImpressao")
                strSql.AppendLine("	, VisibleForAll")
                strSql.AppendLine("	, IsDefault")
                strSql.AppendLine("	, GravadoPorSupervisor")
            End If
            ' 1 only for rows owned by @UserId. With @UserId null the comparison is unknown, so
            ' the case yields 0.
            strSql.Append("	,convert(bit, case ")
            strSql.Append("						when UserId=@UserId then 1 ")
            strSql.Append("						else 0 ")
            strSql.Append("					end) as AllowUpdate ")
            strSql.Append("from  ")
            strSql.AppendFormat("	{0} T ", TableName)
            strSql.Append("where ")
            ' A row is returned when the user owns it, when it is visible for all, when it is
            ' shared with the user through DL_LayoutUsers, or when @UserId is null. Id, ModuleName
            ' and Property each restrict only when their parameter is not null.
            strSql.Append("	(Id=@Id or @Id is null) ")
            strSql.Append("	and (ModuleName=@ModuleName or @ModuleName is null) ")
            strSql.Append("	and (UserId=@UserId or VisibleForAll = 1 or @UserId is null or exists (select ")
            strSql.Append("															1 ")
            strSql.Append("														from ")
            strSql.Append("															DL_LayoutUsers ")
            strSql.Append("														where ")
            strSql.Append("															LayoutId=T.Id ")
            strSql.Append("															and UserId=@UserId)) ")
            strSql.Append("	and (Property=@Property or @Property is null) ")
            ' Owner-default layouts come first and newer Ids break ties, so callers that take the
            ' first row get a default layout whenever one matches.
            strSql.Append("order by IsDefault desc, Id desc ")

            FillDataSet(transaction, strSql.ToString(), Parm, ds, TableName)

            Dim rows = ds.Tables(TableName).Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)
            Dim ids = rows.Select(Function(row) CInt(row("Id"))).ToList()
            ' An empty list would produce "in ()", which is invalid SQL. -1 keeps the statement
            ' valid, and any user rows it matches are ignored because no loaded layout refers to
            ' them.
            If ids.Any() = False Then
                ids.Add(-1)
            End If

            strSql = New StringBuilder
            strSql.Append("select ")
            strSql.Append("	* ")
            strSql.Append("from  ")
            strSql.AppendFormat("	{0} ", TableName_Users)
            strSql.Append("where ")
            ' The ids are CInt values, so the inlined list holds only digits, commas and minus
            ' signs.
            strSql.Append(String.Format("	LayoutId in ({0}) ", String.Join(", ", ids.Select(Function(Id) CStr(Id)))))

            ' Loads the user rows into their own DataSet table, keyed by TableName_Users. Parm is
            ' passed again even though this statement uses no parameters.
            FillDataSet(transaction, strSql.ToString(), Parm, ds, TableName_Users)

            ' Each layout's user rows are picked from the table already loaded, with a
            ' DataTable.Select on LayoutId, so they need no extra query. The permission flags
            ' below can still run up to two queries per layout.
            Return ds.Tables(TableName).Select().Select(Function(currentRow)

                                                            Dim novoLayout As New Layout() With {
                                                                ._Id = CInt(currentRow("Id")),
                                                                .Description = CStr(currentRow("Description")),
                                                                ._UserId = CInt(currentRow("UserId")),
                                                                .ModuleName = CStr(currentRow("ModuleName")),
                                                                .Property = CStr(currentRow("Property")),
                                                                .Value = BUtils.ACStrNullable(currentRow("Value")),
                                                                .BinaryValue = If(IsDBNull(currentRow("BinaryValue")), Nothing, CType(currentRow("BinaryValue"), Byte())),
                                                                .VisibleForAll = CBool(currentRow("VisibleForAll")),
                                                                .IsDefault = CBool(currentRow("IsDefault")),
                                                                ._AllowUpdate = CBool(currentRow("AllowUpdate")),
                                                                .GravadoPorSupervisor = BUtils.ACBool(currentRow("GravadoPorSupervisor"))
                                                            }

                                                            novoLayout.Users = ds.Tables(TableName_Users).Select(String.Format("LayoutId={0}", CInt(currentRow("Id")))).
                                                                Select(Function(userRow) New Layout.User() With {.UserId = CInt(userRow("UserId")),
                                                                                                                 .IsDefault = BUtils.ACBool(userRow("IsDefault"))}).ToList()

                                                            ' Locks on the transaction object around the two
                                                            ' checks that run further commands on it. Other code
                                                            ' that locks the same object therefore cannot issue
                                                            ' commands on it at the same time.
                                                            SyncLock transaction
                                                                ' Replaces the SQL AllowUpdate value. Ownership is
                                                                ' not enough when the layout was saved by a
                                                                ' supervisor and the owner is not a supervisor.
                                                                novoLayout._AllowUpdate = novoLayout.UtilizadorPodeManipularLayout(transaction, BUtils.ACInt(userId))
                                                                ' The owner may always make the layout their
                                                                ' default. A user it is shared with may do so only
                                                                ' if they have no supervisor-saved layout assigned
                                                                ' for the same ModuleName and Property, and this
                                                                ' layout itself counts, because no layout is
                                                                ' excluded. A user who sees it only through
                                                                ' VisibleForAll gets False.
                                                                novoLayout._UtilizadorPodePredefinirLayout = (novoLayout.UserId = BUtils.ACInt(userId)) OrElse
                                                                    (Not UtilizadorTemLayoutSupervisorAtribuido(transaction, BUtils.ACInt(userId), New Layout.Filter() With {.ModuleName = novoLayout.ModuleName,
                                                                                                                                                                          .Property = novoLayout.Property}) AndAlso
                                                                     Not novoLayout.Users Is Nothing AndAlso
                                                                     novoLayout.Users.Any(Function(u) u.UserId = BUtils.ACInt(userId)))
                                                            End SyncLock

                                                            Return novoLayout

                                                        End Function).ToList()
        Catch ex As Exception
            BError.LogSystemError(ex)
            ' Callers of the transaction overloads therefore receive a BErrorException, not an
            ' empty or Nothing list.
            Throw New BErrorException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same filter and order as GetLayouts but selects only ValorBinarioOpcoesImpressao,
    ''' on its own connection with no transaction. It returns the first row's bytes, or Nothing when
    ''' no row matches or the value is null.
    ''' </summary>
    Public Shared Function GetValorBinarioOpcoesImpressaoLayouts(connectionString As String, userId As Integer?, filter As Layout.Filter) As Byte()

        Dim ds = New DataSet()

        Try

            Dim Parm As Object() = Nothing
            LimpaParametros(Parm)

            AdicionaParametros(Parm, "@Id", SqlDbType.Int, BUtils.ACNullableInt(filter.Id))
            AdicionaParametros(Parm, "@ModuleName", SqlDbType.VarChar, BUtils.ACNullableStr(filter.ModuleName))
            AdicionaParametros(Parm, "@UserId", SqlDbType.Int, BUtils.ACNullableInt(userId))
            AdicionaParametros(Parm, "@Property", SqlDbType.VarChar, BUtils.ACNullableStr(filter.Property))

            Dim strSql As New StringBuilder

            strSql.Append("select ")
            strSql.AppendLine("	ValorBinarioOpcoesImpressao")
            strSql.Append("from  ")
            strSql.AppendFormat("	{0} T ", TableName)
            strSql.Append("where ")
            strSql.Append("	(Id=@Id or @Id is null) ")
            strSql.Append("	and (ModuleName=@ModuleName or @ModuleName is null) ")
            strSql.Append("	and (UserId=@UserId or VisibleForAll = 1 or @UserId is null or exists (select ")
            strSql.Append("															1 ")
            strSql.Append("														from ")
            strSql.Append("															DL_LayoutUsers ")
            strSql.Append("														where ")
            strSql.Append("															LayoutId=T.Id ")
            strSql.Append("															and UserId=@UserId)) ")
            strSql.Append("	and (Property=@Property or @Property is null) ")
            strSql.Append("order by IsDefault desc, Id desc ")

            FillDataSet(connectionString, strSql.ToString(), Parm, ds, TableName)

            Dim row = ds.Tables(TableName).Select().FirstOrDefault()
            ' The first row follows "IsDefault desc, Id desc", so a default layout wins over newer
            ' non-default ones.
            If (Not row Is Nothing AndAlso row("ValorBinarioOpcoesImpressao") IsNot DBNull.Value) Then
                Return CType(row("ValorBinarioOpcoesImpressao"), Byte())
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
            Throw New BErrorException(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Commits when err.HasErrors() is False and rolls back otherwise. An exception rolls back and
    ''' is recorded in the returned BError instead of being thrown.
    ''' </summary>
    Public Shared Function SetLayout(ConnectionString As String, UserId As Integer, Layout As Layout) As BError

        Dim err = New BError()
        Dim cnn = New SqlConnectionStringBuilder(ConnectionString)
        ' The inner SetLayout opens its adapters and fills from
        ' Transaction.Connection.ConnectionString, which would otherwise have lost any password
        ' once the connection was opened.
        cnn.PersistSecurityInfo = True
        Dim tr As SqlTransaction = Nothing
        Dim dbConn As SqlConnection = Nothing

        Try
            dbConn = New SqlConnection(cnn.ConnectionString)
            dbConn.Open()
            tr = dbConn.BeginTransaction()
            err.Merge(SetLayout(tr, UserId, Layout))

            If (err.HasErrors() = False) Then
                tr.Commit()
            Else
                tr.Rollback()
            End If
        Catch ex As Exception
            If (Not tr Is Nothing) Then
                tr.Rollback()
            End If
            err.SetError(ex)
        Finally
            dbConn.Close()
            tr = Nothing
        End Try

        Return err

    End Function

    ''' <summary>
    ''' The checks add warnings instead of stopping early: supervisor lock, ownership, an existing
    ''' layout that is visible for all and default, and supervisor layouts already assigned to the
    ''' listed users. Any error or warning skips the write, and the BError returns with all of them.
    ''' Otherwise it inserts or updates the layout row, syncs its user rows and reports
    ''' CreatedRecord or EditedRecord with the Id.
    ''' </summary>
    Public Shared Function SetLayout(Transaction As SqlTransaction, UserId As Integer, Layout As Layout) As BError

        Dim e As New BError()

        ' Making the caller the owner before the checks lets a new layout pass the ownership test
        ' and the owner condition in UtilizadorPodeManipularLayout.
        If (Layout.Id = 0) Then
            Layout._UserId = UserId
        End If

        If (Not Layout.UtilizadorPodeManipularLayout(Transaction, UserId)) Then
            e.SetError("O layout atual foi gravado por um Supervisor, não pode ser alterado.", BError.enumErrorType.Warning)
        End If

        If (Layout.UserId <> UserId) Then
            e.SetError("Não pode gravar layouts de outro utilizador.", BError.enumErrorType.Warning)
        End If

        Dim layouts = GetLayouts(Transaction, UserId, New Layout.Filter() With {.ModuleName = Layout.ModuleName,
                                                                                  .Property = Layout.Property})
        ' Excluding Layout.Id lets the layout that is already the visible-for-all default be saved
        ' again. Any other such layout for the same ModuleName and Property blocks
        ' non-supervisors, even when the layout being saved is neither default nor visible for
        ' all.
        Dim defaultParaTodos = layouts?.Any(Function(l) l.VisibleForAll AndAlso l.IsDefault AndAlso l.Id <> Layout.Id)
        If (defaultParaTodos Is Nothing OrElse defaultParaTodos) Then
            ' A Nothing result passes the outer test but fails the inner one, so it never adds the
            ' warning.
            If (Not UtilizadorEAdmin(Transaction, UserId) AndAlso Not defaultParaTodos Is Nothing) Then
                e.SetError("Já existe, para o mesmo componente, um layout que está visivel para todos e é default.", BError.enumErrorType.Warning)
            End If
        End If

        ' For each shared user, a supervisor-saved layout for the same ModuleName and Property
        ' other than this one adds a warning. This includes, for non-supervisors, one that is
        ' visible for all. Layout.Id 0 excludes nothing, since no stored row has Id 0.
        Layout.Users?.ForEach(Sub(u)
                                  If (UtilizadorTemLayoutSupervisorAtribuido(Transaction, u.UserId, New Layout.Filter() With {.ModuleName = Layout.ModuleName,
                                                                                                                .Property = Layout.Property}, Layout.Id)) Then
                                      ' SetError returns the message's index, and SetArgs puts the
                                      ' user id into that message's {0} placeholder.
                                      Dim index As Integer = e.SetError("O utilizador {0} já tem um layout atribuído por supervisor.", BError.enumErrorType.Warning)
                                      e.SetArgs(index, BUtils.ACStr(u.UserId), BError.enumArgType.Value)
                                  End If
                              End Sub)

        ' The write goes ahead only when neither HasErrors() nor HasErrors(Warning) is set.
        If Not (e.HasErrors() OrElse e.HasErrors(BError.enumErrorType.Warning)) Then

            Dim ds As New DataSet()
            Dim dataAdapters As New Dictionary(Of String, SqlDataAdapter)

            ' Registers an adapter for each of the two tables in dataAdapters. They get the
            ' transaction later and write ds back.
            SetDataAdapter(Transaction.Connection.ConnectionString, dataAdapters, ds, TableName)
            SetDataAdapter(Transaction.Connection.ConnectionString, dataAdapters, ds, TableName_Users)

            Dim newLayout As Boolean = (Layout.Id = 0)

            Dim Parm As Object() = Nothing
            LimpaParametros(Parm)
            AdicionaParametros(Parm, "@Id", SqlDbType.Int, Layout.Id)
            AdicionaParametros(Parm, "@UserId", SqlDbType.Int, Layout.UserId)
            AdicionaParametros(Parm, "@ModuleName", SqlDbType.VarChar, Layout.ModuleName)
            AdicionaParametros(Parm, "@Property", SqlDbType.VarChar, Layout.Property)

            ' Loads the stored row for Layout.Id and its user rows. For a new layout with Id 0
            ' both come back empty unless a row with Id 0 exists.
            FillDataSet(Transaction.Connection.ConnectionString, String.Format("select * from {0} where Id=@Id", TableName), Parm, ds, TableName)
            FillDataSet(Transaction.Connection.ConnectionString, String.Format("select * from {0} where LayoutId=@Id", TableName_Users), Parm, ds, TableName_Users)

            ' A non-zero Id with no stored row also counts as new, for example an Id set through
            ' SetID or a row deleted meanwhile. It is then renumbered below, not inserted under
            ' the old Id. ds.Tables(0) is the DL_Layouts table, the first one set up and filled.
            newLayout = newLayout Or (ds.Tables(0).Rows.Count = 0)

            If (newLayout) Then

                ' A user who has a supervisor-saved layout assigned for this ModuleName and
                ' Property may not create another one there.
                If (Not UtilizadorPodeGravarNovoLayout(Transaction, UserId, New Layout.Filter() With {.ModuleName = Layout.ModuleName,
                                                                                                        .Property = Layout.Property})) Then
                    e.SetError("Não tem permissões para gravar um novo layout.", BError.enumErrorType.Warning)
                End If

            End If

            If Not (e.HasErrors() OrElse e.HasErrors(BError.enumErrorType.Warning)) Then

                If (newLayout) Then

                    ' A new supervisor-saved layout takes over its ModuleName and Property. If it
                    ' is visible for all, every existing layout there, of any owner, is deleted.
                    ' Otherwise each listed user is removed from layouts shared with them and
                    ' their own layouts there are deleted. The new row is not inserted yet, so it
                    ' is never among those removed.
                    If (Layout.GravadoPorSupervisor.HasValue AndAlso Layout.GravadoPorSupervisor.Value) Then

                        Dim filtro = New Layout.Filter() With {.ModuleName = Layout.ModuleName,
                                                                .Property = Layout.Property}

                        If (Layout.VisibleForAll) Then
                            ' A Nothing userId lifts the visibility filter. Passing each layout's
                            ' own owner to DeleteLayout satisfies its ownership check.
                            Dim layoutsParaEliminar = GetLayouts(Transaction, Nothing, filtro)

                            If (Not layoutsParaEliminar Is Nothing) Then
                                For Each ltd In layoutsParaEliminar

                                    If (e.HasNoErrors) Then
                                        e.Merge(DeleteLayout(Transaction, ltd.UserId, ltd))
                                    End If

                                Next
                            End If
                        ElseIf (Not Layout.Users Is Nothing) Then

                            For Each dlu In Layout.Users

                                If (e.HasNoErrors) Then
                                    ' This re-saves each affected layout through SetLayout within
                                    ' the same transaction, so SetLayout's checks run again for
                                    ' every one.
                                    e.Merge(RemoverUtilizadorDeLayouts(Transaction, dlu.UserId, filtro))

                                    If (e.HasNoErrors) Then
                                        e.Merge(EliminarLayoutsCriadosPeloUtilizador(Transaction, dlu.UserId, filtro))
                                    End If
                                End If
                            Next

                        End If

                    End If

                End If

                Dim row As DataRow = Nothing

                If (newLayout) Then
                    row = ds.Tables(TableName).NewRow()

                    ' updlock and holdlock keep the range locked until the transaction ends, so
                    ' concurrent saves cannot read the same maximum. For example, with Ids 3 and 8
                    ' stored the new layout gets 9, and with an empty table it gets 1.
                    Layout._Id = CInt(DBHelper.ExecuteScalar(Transaction, String.Format("select isnull(max(Id), 0)+1 from {0} with (updlock, holdlock)", TableName)))
                Else
                    row = ds.Tables(TableName).Rows(0)
                End If

                row("Id") = Layout.Id
                ' Description, ModuleName and Property are cut to 200 characters; a 250-character
                ' description keeps its first 200.
                row("Description") = BUtils.ACStr(Left(Layout.Description, 200))
                ' Equal to Layout.UserId at this point, because a mismatch would have stopped the
                ' write.
                row("UserId") = UserId
                row("ModuleName") = BUtils.ACStr(Left(Layout.ModuleName, 200))
                row("Property") = BUtils.ACStr(Left(Layout.Property, 200))
                row("Value") = Layout.Value
                ' On an edit, a Nothing byte array leaves the stored column unchanged, while an
                ' empty array overwrites it. The print options are only overwritten on an edit
                ' when not empty, since loaded layouts carry an empty array for them.
                If (Not Layout.BinaryValue Is Nothing) Then
                    row("BinaryValue") = Layout.BinaryValue
                End If
                If (Not Layout.ValorBinarioOpcoesImpressao Is Nothing AndAlso (newLayout OrElse Layout.ValorBinarioOpcoesImpressao.Length > 0)) Then
                    row("ValorBinarioOpcoesImpressao") = Layout.ValorBinarioOpcoesImpressao
                End If
                row("VisibleForAll") = Layout.VisibleForAll
                row("IsDefault") = Layout.IsDefault
                row("GravadoPorSupervisor") = BUtils.ACNullableBool(Layout.GravadoPorSupervisor)

                If (newLayout) Then
                    ds.Tables(TableName).Rows.Add(row)
                Else
                    ds.Tables(TableName).Rows(0).ItemArray = row.ItemArray
                End If

                ' Requires Layout.Users to be non-Nothing from here on. Stored user rows missing
                ' from it are marked deleted, and the adapters issue the deletes.
                ds.Tables(TableName_Users).Select().ToList().ForEach(Sub(r)
                                                                         If (Not Layout.Users.Any(Function(a) a.UserId = CType(r("UserId"), Integer))) Then
                                                                             r.Delete()
                                                                         End If
                                                                     End Sub)

                ' Upserts one row per listed user, matched by UserId among current rows. For
                ' example, stored users {3,4} and Users {4,6} delete 3, update 4's IsDefault and
                ' add 6 with LayoutId set. A user listed twice ends with a single row carrying the
                ' last entry's IsDefault.
                Layout.Users.ForEach(Sub(u)

                                         Dim where As String = String.Format("UserId={0}", u.UserId)

                                         Dim newUser As Boolean =
                                             ds.Tables(TableName_Users).
                                                     Select(where, String.Empty, DataViewRowState.CurrentRows).Length = 0

                                         Dim _row As DataRow = Nothing
                                         If (newUser) Then
                                             _row = ds.Tables(TableName_Users).NewRow()
                                             _row("LayoutId") = Layout.Id
                                         Else
                                             _row = ds.Tables(TableName_Users).Select(where, String.Empty, DataViewRowState.CurrentRows)(0)
                                         End If

                                         _row("UserId") = u.UserId
                                         _row("IsDefault") = BUtils.ACNullableBool(u.IsDefault)

                                         If (newUser) Then
                                             ds.Tables(TableName_Users).Rows.Add(_row)
                                         Else
                                             ds.Tables(TableName_Users).Select(where, String.Empty, DataViewRowState.CurrentRows)(0).ItemArray = _row.ItemArray
                                         End If

                                     End Sub)

                ' Gives each adapter the transaction before the updates below.
                dataAdapters.Keys.ToList().ForEach(Sub(k)

                                                       SetDataAdapterTransaction(dataAdapters(k), Transaction)

                                                   End Sub)

                ' GetChanges keeps only the added, modified and deleted rows of both tables, and
                ' each adapter is handed this same change set.
                Dim changes = ds.GetChanges()

                For Each key In dataAdapters.Keys
                    dataAdapters(key).Update(changes)
                Next

                ' Making this the owner's default clears IsDefault on the owner's other layouts
                ' with the same ModuleName and Property. DL_LayoutUsers defaults are left as they
                ' are.
                If (Layout.IsDefault) Then
                    DBHelper.ExecuteUpdate(Transaction, String.Format("update {0} set IsDefault=0 where Id <> {1} and (UserId=@UserId and ModuleName=@ModuleName and Property=@Property)", TableName, Layout.Id), Parm)
                End If

                e.SetID(CStr(Layout.Id))

                If (newLayout) Then
                    e.SetSuccess(BError.enumOperSuccess.CreatedRecord, Layout.Id)
                Else
                    e.SetSuccess(BError.enumOperSuccess.EditedRecord, Layout.Id)
                End If

            End If

        End If

        Return e

    End Function

    ''' <summary>
    ''' Commits when err.HasErrors() is False and rolls back otherwise. An exception rolls back and
    ''' is recorded in the returned BError.
    ''' </summary>
    Public Shared Function DeleteLayout(ConnectionString As String, UserId As Integer, Layout As Layout) As BError

        Dim err = New BError()
        Dim cnn = New SqlConnectionStringBuilder(ConnectionString)
        cnn.PersistSecurityInfo = True
        Dim tr As SqlTransaction = Nothing
        Dim dbConn As SqlConnection = Nothing

        Try
            dbConn = New SqlConnection(cnn.ConnectionString)
            dbConn.Open()
            tr = dbConn.BeginTransaction()
            err.Merge(DeleteLayout(tr, UserId, Layout))

            If (err.HasErrors() = False) Then
                tr.Commit()
            Else
                tr.Rollback()
            End If
        Catch ex As Exception
            If (Not tr Is Nothing) Then
                tr.Rollback()
            End If
            err.SetError(ex)
        Finally
            dbConn.Close()
            tr = Nothing
        End Try

        Return err

    End Function

    ''' <summary>
    ''' Only the owner may delete. The method marks the layout row and all its user rows deleted and
    ''' pushes this through the adapters. A missing row is not an error: GetChanges returns Nothing,
    ''' no update runs, and DeletedRecord is still reported with the Id.
    ''' </summary>
    Public Shared Function DeleteLayout(Transaction As SqlTransaction, UserId As Integer, Layout As Layout) As BError

        Dim e As New BError()

        If (Layout.UserId <> UserId) Then
            e.SetError("Não pode apagar o layout de outro utilizador.", BError.enumErrorType.Warning)
        End If

        If Not (e.HasErrors() OrElse e.HasErrors(BError.enumErrorType.Warning)) Then

            Dim Parm As Object() = Nothing
            LimpaParametros(Parm)

            AdicionaParametros(Parm, "@Id", SqlDbType.Int, Layout.Id)
            AdicionaParametros(Parm, "@UserId", SqlDbType.Int, UserId)

            Dim ds As New DataSet()

            Dim dataAdapters As New Dictionary(Of String, SqlDataAdapter)

            SetDataAdapter(Transaction.Connection.ConnectionString, dataAdapters, ds, TableName)
            SetDataAdapter(Transaction.Connection.ConnectionString, dataAdapters, ds, TableName_Users)

            FillDataSet(Transaction.Connection.ConnectionString, String.Format("select * from {0} where Id=@Id", TableName), Parm, ds, TableName)
            FillDataSet(Transaction.Connection.ConnectionString, String.Format("select * from {0} where LayoutId=@Id", TableName_Users), Parm, ds, TableName_Users)

            If (ds.Tables(TableName).Rows.Count <> 0) Then
                ds.Tables(TableName).Rows(0).Delete()
                ds.Tables(TableName_Users).Select().ToList().ForEach(Sub(r) r.Delete())
            End If

            dataAdapters.Keys.ToList().ForEach(Sub(k) SetDataAdapterTransaction(dataAdapters(k), Transaction))

            Dim changes = ds.GetChanges()

            If (Not changes Is Nothing) Then
                For Each key In dataAdapters.Keys
                    changes.EnforceConstraints = False
                    dataAdapters(key).Update(changes)
                Next
            End If

            e.SetID(CStr(Layout.Id))
            e.SetSuccess(BError.enumOperSuccess.DeletedRecord, Layout.Id)

        End If

        Return e

    End Function


#End Region

    ''' <summary>
    ''' Lists users with their group names. A user in several groups appears once per group, and
    ''' users with no group are left out by the inner joins. Users with no AMS_Funcionarios row are
    ''' kept, because ISNULL treats them as 'A'; those linked to a row whose Estado is not 'A' are
    ''' dropped.
    ''' </summary>
    Public Shared Function GetUsers(connectionString As String) As List(Of LayoutUser)

        Dim data As List(Of LayoutUser) = New List(Of LayoutUser)()

        Dim strSQL As StringBuilder = New StringBuilder()
        strSQL.Append("SELECT ")
        strSQL.Append("  U.IDUser ")
        strSQL.Append(" ,U.Name AS Nome ")
        strSQL.Append(" ,U.Username ")
        strSQL.Append(" ,G.Name AS Grupo ")
        strSQL.Append(" ,(SELECT ")
        strSQL.Append("      Nome ")
        strSQL.Append("    FROM AMS_Unidades ")
        strSQL.Append("    WHERE CodUnidade = AMS_Funcionarios.CodUnidade) ")
        strSQL.Append("  AS UnidadeLab ")
        strSQL.Append("FROM AUT_Users AS U ")
        strSQL.Append("JOIN AUT_UserGroups AS UG ")
        strSQL.Append("  ON U.IDUser = UG.IDUser ")
        strSQL.Append("JOIN AUT_Groups AS G ")
        strSQL.Append("  ON UG.IDGroup = G.IDGroup ")
        strSQL.Append("LEFT OUTER JOIN AMS_Funcionarios ")
        strSQL.Append("  ON AMS_Funcionarios.CodUser = U.IDUser ")
        strSQL.Append("WHERE ISNULL(AMS_Funcionarios.Estado, 'A') = 'A' ")

        ' The loop reads by column position, so the select list order must match indexes 0 to 4.
        Dim reader As SqlDataReader = DBHelper.ExecuteReader(connectionString, strSQL.ToString(), -1)
        While reader.Read()
            data.Add(New LayoutUser With {
                     .IDUser = reader.GetInt32(0),
                     .Nome = BUtils.ACStr(reader.GetValue(1)),
                     .Username = BUtils.ACStr(reader.GetValue(2)),
                     .Grupo = BUtils.ACStr(reader.GetValue(3)),
                     .UnidadeLab = BUtils.ACStr(reader.GetValue(4))
                 })
        End While

        reader.Close()

        Return data

    End Function

    ''' <summary>
    ''' Loads the layouts visible to the user for the filter, strips the user from those shared with
    ''' them, and re-saves each through SetLayout under its owner's id. Remaining layouts are
    ''' skipped once e.HasNoErrors is False. SetLayout's checks still apply; for example, a
    ''' supervisor-saved layout whose owner is not a supervisor is left unchanged with a warning.
    ''' </summary>
    Public Shared Function RemoverUtilizadorDeLayouts(transacao As SqlTransaction,
                                                      utilizadorId As Integer,
                                                      filtro As Layout.Filter) As BError

        Dim e As New BError()

        Try

            Dim ltds = GetLayouts(transacao, utilizadorId, filtro)

            If (Not ltds Is Nothing) Then
                For Each layout In ltds
                    If (e.HasNoErrors AndAlso (Not layout Is Nothing) AndAlso (Not layout.Users Is Nothing) AndAlso (layout.Users.Any(Function(u) u.UserId = utilizadorId))) Then
                        layout.Users.RemoveAll(Function(u) u.UserId = utilizadorId)
                        e.Merge(SetLayout(transacao, layout.UserId, layout))
                    End If
                Next
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
            e.SetError(ex)
        End Try

        Return e

    End Function

    ''' <summary>
    ''' Deletes each layout the user owns among those visible to them for the filter, stopping once
    ''' e.HasNoErrors is False. Layouts owned by others are skipped.
    ''' </summary>
    Public Shared Function EliminarLayoutsCriadosPeloUtilizador(transacao As SqlTransaction,
                                                                utilizadorId As Integer,
                                                                filtro As Layout.Filter) As BError

        Dim e As New BError()

        Try

            Dim ltds = GetLayouts(transacao, utilizadorId, filtro)

            If (Not ltds Is Nothing) Then
                For Each layout In ltds
                    If (e.HasNoErrors AndAlso (Not layout Is Nothing) AndAlso (layout.UserId = utilizadorId)) Then
                        e.Merge(DeleteLayout(transacao, utilizadorId, layout))
                    End If
                Next
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return e

    End Function

    ''' <summary>
    ''' Commits only when e.HasNoErrors. Otherwise the Using block disposes the transaction
    ''' uncommitted, which rolls it back.
    ''' </summary>
    Public Shared Function DefinirLayoutPrefedinido(conexao As String, utilizadorId As Integer, layoutId As Integer, predefinido As Boolean) As BError

        Dim e As New BError()

        Try

            Using cnn As New SqlConnection(conexao)

                cnn.Open()

                Using transacao As SqlTransaction = cnn.BeginTransaction()

                    e.Merge(DefinirLayoutPrefedinido(transacao, utilizadorId, layoutId, predefinido))

                    If (e.HasNoErrors) Then
                        transacao.Commit()
                    End If

                End Using

            End Using

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return e

    End Function


    ''' <summary>
    ''' Loads the layout as seen by utilizadorId and acts only if UtilizadorPodePredefinirLayout is
    ''' set. When setting the default, it first clears the user's other defaults for that ModuleName
    ''' and Property. It then flags the layout or the user's Users entry and re-saves under the
    ''' owner's id. For example, user 7 on layout 12 owned by 5 gets entry 7 set and SetLayout runs
    ''' with owner 5, whose checks still apply.
    ''' </summary>
    Public Shared Function DefinirLayoutPrefedinido(transacao As SqlTransaction, utilizadorId As Integer, layoutId As Integer, predefinido As Boolean) As BError

        Dim e As New BError()

        Try

            Dim layout As Layout = GetLayout(transacao, utilizadorId, layoutId)

            If (Not layout Is Nothing AndAlso layout.UtilizadorPodePredefinirLayout) Then

                If (predefinido) Then
                    e.Merge(ResetLayoutsDefaultParaUtilizador(transacao, utilizadorId, New Layout.Filter() With {.ModuleName = layout.ModuleName,
                                                                                                                .Property = layout.Property,
                                                                                                                .CarregaTodosOsCampos = False}))
                End If

                If (e.HasNoErrors) Then

                    ' The owner's default is the layout's own IsDefault, while a shared user's
                    ' default lives on their Users entry. Each is changed only in its own place.
                    If (layout.UserId = utilizadorId) Then
                        layout.IsDefault = predefinido
                    ElseIf (layout.UserId <> utilizadorId AndAlso Not layout.Users Is Nothing) Then
                        layout.Users.ForEach(Sub(u)
                                                 If (u.UserId = utilizadorId) Then
                                                     u.IsDefault = predefinido
                                                 End If
                                             End Sub)
                    End If

                    e.Merge(SetLayout(transacao, layout.UserId, layout))
                End If
            Else
                e.SetError("Não tem permissões para predefinir o layout.", BError.enumErrorType.Warning)
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
            e.SetError(ex)
        End Try

        Return e

    End Function

    Public Shared Function ResetLayoutsDefaultParaUtilizador(conexao As String, utilizadorId As Integer, filtro As Layout.Filter) As BError

        Dim e As New BError()

        Try

            Using cnn As New SqlConnection(conexao)

                cnn.Open()

                Using transacao As SqlTransaction = cnn.BeginTransaction()

                    e.Merge(ResetLayoutsDefaultParaUtilizador(transacao, utilizadorId, filtro))

                    If (e.HasNoErrors) Then
                        transacao.Commit()
                    End If

                End Using

            End Using

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return e

    End Function

    ''' <summary>
    ''' Clears IsDefault for one user, both on the layouts they own and on their shared entries, for
    ''' one ModuleName and Property. Both updates run as one batch. A null ModuleName or Property
    ''' matches nothing here, because the comparisons use = and there is no "or is null" branch.
    ''' </summary>
    Public Shared Function ResetLayoutsDefaultParaUtilizador(transacao As SqlTransaction, utilizadorId As Integer, filtro As Layout.Filter) As BError

        Dim e As New BError()

        Try

            Dim Parms As Object() = Nothing
            LimpaParametros(Parms)

            AdicionaParametros(Parms, "@ModuleName", SqlDbType.VarChar, BUtils.ACNullableStr(filtro.ModuleName))
            AdicionaParametros(Parms, "@Property", SqlDbType.VarChar, BUtils.ACNullableStr(filtro.Property))
            AdicionaParametros(Parms, "@UserId", SqlDbType.Int, utilizadorId)

            Dim str As New StringBuilder()
            str.AppendLine("update DL_Layouts set IsDefault = 0 where UserId = @UserId and ModuleName = @ModuleName and Property = @Property and IsDefault = 1; ")
            str.AppendLine(" ")
            str.AppendLine("update ")
            str.AppendLine("	lu ")
            str.AppendLine("set ")
            str.AppendLine("	IsDefault = 0 ")
            str.AppendLine("from ")
            str.AppendLine("	DL_LayoutUsers lu ")
            str.AppendLine("where ")
            str.AppendLine("	UserId = @UserId ")
            str.AppendLine("	and IsDefault = 1 ")
            str.AppendLine("	and exists ( ")
            str.AppendLine("		select 1 from DL_Layouts l ")
            str.AppendLine("		where ")
            str.AppendLine("			l.Id = lu.LayoutId ")
            str.AppendLine("			and ModuleName = @ModuleName ")
            str.AppendLine("			and Property = @Property ")
            str.AppendLine("	) ")

            DBHelper.ExecuteUpdate(transacao, str.ToString(), Parms)

        Catch ex As Exception
            BError.LogSystemError(ex)
            e.SetError(ex)
        End Try

        Return e

    End Function

    ''' <summary>
    ''' Opens a transaction only to run the query and never commits it. Any exception is logged and
    ''' gives False.
    ''' </summary>
    Public Shared Function UtilizadorEAdmin(conexao As String, utilizadorId As Integer) As Boolean

        Try

            Using cnn As New SqlConnection(conexao)

                cnn.Open()

                Using transacao As SqlTransaction = cnn.BeginTransaction()

                    Return UtilizadorEAdmin(transacao, utilizadorId)

                End Using

            End Using

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' A missing user or a null Supervisor value becomes 0 through isnull. Any exception is logged
    ''' and reported as False.
    ''' </summary>
    Public Shared Function UtilizadorEAdmin(transacao As SqlTransaction, utilizadorId As Integer) As Boolean

        Try

            Dim Parms As Object() = Nothing
            LimpaParametros(Parms)

            AdicionaParametros(Parms, "@UserId", SqlDbType.Int, utilizadorId)

            Return BUtils.ACBool(
                DBHelper.ExecuteScalar(transacao,
                                        "select isnull((select Supervisor from Utilizadores where ID = @UserId), 0)",
                                        Parms))

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return False

    End Function

    Public Shared Function UtilizadorPodeGravarNovoLayout(conexao As String, utilizadorId As Integer, filtro As Layout.Filter) As Boolean

        Try

            Using cnn As New SqlConnection(conexao)

                cnn.Open()

                Using transacao As SqlTransaction = cnn.BeginTransaction()

                    Return UtilizadorPodeGravarNovoLayout(transacao, utilizadorId, filtro)

                End Using

            End Using

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' A user may create a layout exactly when no supervisor-saved layout is assigned to them for
    ''' the filter.
    ''' </summary>
    Public Shared Function UtilizadorPodeGravarNovoLayout(transacao As SqlTransaction, utilizadorId As Integer, filtro As Layout.Filter) As Boolean
        Return Not UtilizadorTemLayoutSupervisorAtribuido(transacao, utilizadorId, filtro)
    End Function

    ''' <summary>
    ''' True when some supervisor-saved layout matching the filter, other than layoutAExcluir, is
    ''' shared with the user or is visible for all while the user is not a supervisor. In SQL, AND
    ''' binds tighter than or, which gives that grouping. A Nothing filter matches any module and
    ''' property, and errors are logged and give False.
    ''' </summary>
    Public Shared Function UtilizadorTemLayoutSupervisorAtribuido(transacao As SqlTransaction, utilizadorId As Integer, filtro As Layout.Filter, Optional layoutAExcluir As Integer? = Nothing) As Boolean

        Try

            If (filtro Is Nothing) Then
                filtro = New Layout.Filter()
            End If

            Dim Params As Object() = Nothing
            LimpaParametros(Params)
            AdicionaParametros(Params, "@UserId", SqlDbType.Int, BUtils.ACNullableInt(utilizadorId))
            AdicionaParametros(Params, "@LayoutId", SqlDbType.Int, BUtils.ACNullableInt(layoutAExcluir))
            AdicionaParametros(Params, "@ModuleName", SqlDbType.VarChar, BUtils.ACNullableStr(filtro.ModuleName))
            AdicionaParametros(Params, "@Property", SqlDbType.VarChar, BUtils.ACNullableStr(filtro.Property))

            Dim str As New StringBuilder()
            str.AppendLine("select ")
            ' ISNULL turns "no matching layout" into 0, so the scalar is always a bit.
            str.AppendLine("	cast(ISNULL(( ")
            str.AppendLine("		select 1 ")
            str.AppendLine("		from ")
            str.AppendLine("			DL_Layouts l ")
            str.AppendLine("		where ")
            str.AppendLine("			l.GravadoPorSupervisor = 1 ")
            ' A null @LayoutId excludes nothing. SetLayout passes the saved layout's Id so that it
            ' does not count against its own users.
            str.AppendLine("			and (@LayoutId is null or (@LayoutId is not null and l.Id <> @LayoutId )) ")
            str.AppendLine("			and (l.ModuleName = @ModuleName or @ModuleName is null) ")
            str.AppendLine("			and (l.Property = @Property or @Property is null) ")
            str.AppendLine("			and ( ")
            str.AppendLine("				exists ( ")
            str.AppendLine("					select 1 ")
            str.AppendLine("					from ")
            str.AppendLine("						DL_LayoutUsers lu ")
            str.AppendLine("					where ")
            str.AppendLine("						l.Id = lu.LayoutId ")
            str.AppendLine("						and lu.UserId = @UserId ")
            str.AppendLine("				) ")
            str.AppendLine("				or l.VisibleForAll = 1 ")
            str.AppendLine("				AND (isnull((select Supervisor from Utilizadores where ID = @UserId), 0) = 0) ")
            str.AppendLine("			) ")
            str.AppendLine("	), 0) as bit) ")

            Return BUtils.ACBool(DBHelper.ExecuteScalar(transacao, str.ToString(), Params))

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns the ids of rows in Utilizadores with Activo = 1. If the load fails, or the DataSet
    ''' has no table, it returns an empty list.
    ''' </summary>
    Public Shared Function CarregarUtilizadoresParaLayoutVisivelParaTodos(conexao As String) As List(Of Integer)

        Try

            Dim ds As New DataSet()
            DBHelper.FillDataSet(conexao, "select ID from Utilizadores where Activo = 1", ds, "Utilizadores")
            If (Not ds Is Nothing AndAlso ds.Tables.Count > 0) Then
                Dim rows As DataRow() = ds.Tables(0).Select()
                Return rows.Select(Function(r) BUtils.ACInt(r("ID"))).ToList()
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
        End Try

        Return New List(Of Integer)()

    End Function

End Class
