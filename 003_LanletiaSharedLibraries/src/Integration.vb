' Reads rows of the AMS_Integra table into AMSIntegra objects, filtered by optional column values.
' The connection-string overload opens its own connection and transaction, hands the work to the
' private transaction overload, then rolls the transaction back because only reading takes place.
' The transaction overload builds a parameterized query in which each Nothing filter field
' switches its condition off. The single-item functions pass an Id-only filter and return the
' first match, or Nothing if there is none.
Imports System.Text
Imports Lanletia.QuavaTia
Imports Lanletia.QuavaTia.OfficeTools.Libraries
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.Exceptions
Imports Microsoft.Data.SqlClient

Public Class Integration
    ''' <summary>
    ''' Used both in the FROM clause and as the DataSet table name that the rows are read back from,
    ''' so both always follow this value.
    ''' </summary>
    Public Shared TableName As String = "AMS_Integra"

    Public Class AMSIntegra

        ''' <summary>
        ''' Each property left as Nothing drops that column's condition, so an empty Filter returns
        ''' every row.
        ''' </summary>
        Public Class Filter
            Public Property Id As Integer? = Nothing
            Public Property IntegraEntidades As Boolean? = Nothing
            Public Property IntegraColaboradores As Boolean? = Nothing
            Public Property IntegraUtentesDonor As Boolean? = Nothing
        End Class
        ''' <summary>
        ''' Holds the row's ConnectionString column after it has passed through
        ''' BUtils.TrataConexaoDesencriptada.
        ''' </summary>
        Public Property ConnectionString As String
        Public Property Id As Integer?
        Public Property IntegraEntidades As Boolean?
        Public Property IntegraColaboradores As Boolean?
        Public Property IntegraUtentesDonor As Boolean?

    End Class
    ''' <summary>
    ''' An Id of Nothing sets no Id condition, so this returns the first row of the whole table.
    ''' </summary>
    Public Shared Function GetAmsIntegra(ConnectionString As String, UserId As Integer, Id As Integer?) As AMSIntegra
        Return GetAmsIntegras(ConnectionString, UserId, New AMSIntegra.Filter With {.Id = Id}).FirstOrDefault
    End Function
    ''' <summary>
    ''' Runs inside the caller's transaction and neither commits nor rolls it back.
    ''' </summary>
    Public Shared Function GetAmsIntegra(Transaction As SqlTransaction, UserId As Integer, Id As Integer) As AMSIntegra
        Return GetAmsIntegras(Transaction, UserId, New AMSIntegra.Filter With {.Id = Id}).FirstOrDefault
    End Function

    Public Shared Function GetAmsIntegras(ConnectionString As String, UserId As Integer, Filter As AMSIntegra.Filter) As List(Of AMSIntegra)
        Dim oResult As List(Of AMSIntegra) = Nothing

        Dim oBuilder As New SqlConnectionStringBuilder(ConnectionString)
        ' Keeps the password in the connection's ConnectionString after the connection is opened.
        oBuilder.PersistSecurityInfo = True
        Dim oTransaction As SqlTransaction = Nothing
        Dim oConnection As SqlConnection = Nothing
        Try
            oConnection = New SqlConnection(oBuilder.ConnectionString)
            oConnection.Open()
            oTransaction = oConnection.BeginTransaction
            oResult = GetAmsIntegras(oTransaction, UserId, Filter)
            ' Nothing was written, so rolling back only ends the transaction before the connection
            ' closes.
            oTransaction.Rollback()
        Catch ex As Exception
            ' Any error is passed on to the caller once the transaction is rolled back.
            If oTransaction IsNot Nothing Then oTransaction.Rollback()
            Throw
        Finally
            oConnection.Close()
            oTransaction = Nothing
        End Try
        Return oResult
    End Function

    Private Shared Function GetAmsIntegras(Transaction As SqlTransaction, UserId As Integer, Filter As AMSIntegra.Filter) As List(Of AMSIntegra)
        Dim ds As New DataSet
        Try
            Dim oParam() As Object = Nothing
            DBHelper.LimpaParametros(oParam)
            DBHelper.AdicionaParametros(oParam, "@Id", SqlDbType.Int, BUtils.ACNullableInt(Filter.Id))
            DBHelper.AdicionaParametros(oParam, "@IntegraEntidades", SqlDbType.Bit, BUtils.ACNullableBool(Filter.IntegraEntidades))
            DBHelper.AdicionaParametros(oParam, "@IntegraColaboradores", SqlDbType.Bit, BUtils.ACNullableBool(Filter.IntegraColaboradores))
            DBHelper.AdicionaParametros(oParam, "@IntegraUtentesDonor", SqlDbType.Bit, BUtils.ACNullableBool(Filter.IntegraUtentesDonor))
            Dim oStringBuilder As New StringBuilder
            oStringBuilder.Append("select ")
            oStringBuilder.Append("	* ")
            oStringBuilder.Append("from  ")
            oStringBuilder.AppendFormat("	{0} T ", TableName)
            oStringBuilder.Append("where ")
            ' Each condition is true when its parameter is null. For example, Filter {Id = 5}
            ' matches only row 5, and the three flag conditions accept any value.
            oStringBuilder.Append("	(Id=@Id or @Id is null) ")
            oStringBuilder.Append("	and (IntegraEntidades=@IntegraEntidades or @IntegraEntidades is null) ")
            oStringBuilder.Append("	and (IntegraColaboradores=@IntegraColaboradores or @IntegraColaboradores is null) ")
            oStringBuilder.Append("	and (IntegraUtentesDonor=@IntegraUtentesDonor or @IntegraUtentesDonor is null) ")
            ' Fills a DataTable named after TableName in ds, which is the name the mapping below
            ' reads from.
            DBHelper.FillDataSet(Transaction, oStringBuilder.ToString, oParam, ds, TableName)

            ' With no matching rows this returns an empty list, not Nothing.
            Return (From CurrentRow As DataRow In ds.Tables(TableName).Select
                    Select New AMSIntegra With {
                        .ConnectionString = BUtils.TrataConexaoDesencriptada(CurrentRow.Item("ConnectionString")),
                        .Id = BUtils.ACIntNullable(CurrentRow.Item("Id")),
                        .IntegraEntidades = BUtils.ACBoolNullable(CurrentRow.Item("IntegraEntidades")),
                        .IntegraColaboradores = BUtils.ACBoolNullable(CurrentRow.Item("IntegraColaboradores")),
                        .IntegraUtentesDonor = BUtils.ACBoolNullable(CurrentRow.Item("IntegraUtentesDonor"))
                    }).ToList
        Catch ex As Exception
            ' Every failure reaches callers as a BErrorException built from the original
            ' exception.
            Throw New BErrorException(ex)
        End Try
    End Function

End Class
