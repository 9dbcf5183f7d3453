' Reads user-related lists from the database and returns them as small nested classes. Each shared
' function builds a SQL string, fills a new DataSet through DBHelper, projects the first table's
' rows into objects, and rethrows any failure as BErrorException. GetUsers and GetUnits bind no
' parameters and return every row. GetUtilizadorPassword binds a login and an ID and returns at
' most one record, including its stored encrypted password and admin flag.
Imports Lanletia.GalveTor.Shared.Libraries

Public Class Users

    ''' <summary>
    ''' A row of Utilizadores as read by GetUtilizadorPassword; PasswordEncriptada holds the
    ''' Password column.
    ''' </summary>
    Public Class UtilizadorPassword

        ''' <summary>
        ''' Either member can be left unset: the query ignores an empty or null Login and a null or
        ''' zero ID.
        ''' </summary>
        Public Class [Filter]

            Public Property [Login] As String
            Public Property [ID] As Integer

        End Class

        Public Property [ID] As Integer
        Public Property [Login] As String
        Public Property [PasswordEncriptada] As String

        Public Property [Admin] As Boolean

    End Class

    Public Class User
        Public Class [Filter]

        End Class

        Public Property [ID] As Integer
        Public Property [Name] As String
    End Class

    Public Class Unit
        Public Class [Filter]

        End Class

        ''' <summary>
        ''' Kept as a String, unlike User.ID, and GetUnits reads it with CStr.
        ''' </summary>
        Public Property [ID] As String
        Public Property [Name] As String
    End Class

    ''' <summary>
    ''' Obtem a Lista de Utilizadores
    ''' </summary>
    Public Shared Function GetUsers(ConnectionString As String, Filter As User.Filter) As List(Of User)
        Dim ds As New DataSet
        Try
            Dim parameters() As Object = Nothing
            ' No parameter is added after this, since the SELECT has no placeholders.
            DBHelper.LimpaParametros(parameters)

            Dim SQL As New System.Text.StringBuilder

            SQL = New System.Text.StringBuilder
            SQL.Append("SELECT ")
            SQL.Append("	Id ")
            SQL.Append("	,Name ")
            SQL.Append("FROM ")
            SQL.Append("	AuditLogUsers ")

            ' ds starts empty and is filled once, so Tables(0) below is the table filled here.
            DBHelper.FillDataSet(ConnectionString, SQL.ToString, parameters, ds, "User")

            ' Select() with no filter returns every row. CInt and CStr throw on a DBNull value,
            ' and that error surfaces as the BErrorException below.
            Return ds.Tables(0).Select().Select(
                Function(row) New User With {
                .ID = CInt(row("Id")),
                .Name = CStr(row("Name"))
            }).ToList

        Catch ex As Exception
            ' Any failure, from the connection to a bad cast, reaches the caller as a
            ' BErrorException wrapping the original.
            Throw New Exceptions.BErrorException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Obtem a Lista de Unidades
    ''' </summary>
    Public Shared Function GetUnits(ConnectionString As String, Filter As Unit.Filter) As List(Of Unit)
        Dim ds As New DataSet
        Try
            Dim parameters() As Object = Nothing
            DBHelper.LimpaParametros(parameters)

            Dim SQL As New System.Text.StringBuilder

            SQL = New System.Text.StringBuilder
            SQL.Append("SELECT ")
            SQL.Append("	Id ")
            SQL.Append("	,Name ")
            SQL.Append("FROM  ")
            SQL.Append("	DigitalLab_Units ")

            DBHelper.FillDataSet(ConnectionString, SQL.ToString, parameters, ds, "Unit")

            ' Same projection as GetUsers, except ID stays a string.
            Return ds.Tables(0).Select().Select(
                Function(row) New Unit With {
                .ID = CStr(row("Id")),
                .Name = CStr(row("Name"))
            }).ToList

        Catch ex As Exception
            Throw New Exceptions.BErrorException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when no row matches. When several rows match, only the first one returned is
    ''' used.
    ''' </summary>
    Public Shared Function GetUtilizadorPassword(conexao As String, filtro As UtilizadorPassword.Filter) As UtilizadorPassword

        Dim ds As New DataSet
        Try
            Dim parameters() As Object = Nothing
            DBHelper.LimpaParametros(parameters)

            DBHelper.AdicionaParametros(parameters, "@Login", SqlDbType.VarChar, BUtils.ACNullableStr(filtro.Login))
            DBHelper.AdicionaParametros(parameters, "@ID", SqlDbType.Int, BUtils.ACNullableInt(filtro.ID))

            Dim SQL As New System.Text.StringBuilder

            SQL = New System.Text.StringBuilder
            SQL.Append("SELECT ")
            SQL.Append("	ID ")
            SQL.Append("	,Login ")
            SQL.Append("	,Password ")
            SQL.Append("	,Admin ")
            SQL.Append("FROM  ")
            SQL.Append("	Utilizadores ")
            SQL.Append("	WHERE ")
            ' For example, Login 'abc' with ID 0 matches every row whose Login is 'abc', because
            ' the ID test is true for any row when @ID is 0.
            SQL.Append("	(Login = @Login or @Login = '' or @Login is null) ")
            SQL.Append("	AND (ID = @ID or @ID is null or @ID = 0) ")

            DBHelper.FillDataSet(conexao, SQL.ToString, parameters, ds, "Utilizadores")

            Return ds.Tables(0).Select.Select(Function(row) New UtilizadorPassword With {
                                                  .ID = BUtils.ACInt(row("Id")),
                                                  .Login = BUtils.ACStr(row("Login")),
                                                  .PasswordEncriptada = BUtils.ACStr(row("Password")),
                                                  .Admin = BUtils.ACBool(row("Admin"))
                                              }).FirstOrDefault

        Catch ex As Exception
            Throw New Exceptions.BErrorException(ex)
        End Try
    End Function

End Class
