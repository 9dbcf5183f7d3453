' Reads, inserts or updates, and deletes a user's trusted-machine rows in one table, mapping each
' row to a TrustworthyMachine. Each operation has a connection-string overload and a transaction
' overload. The connection-string overload opens a connection and a transaction, calls the
' transaction overload, and then commits or rolls back according to the returned BError. Writes
' load the affected rows into a DataSet through DBHelper adapters, change them in memory, and push
' the changes with the adapters bound to the caller's transaction.
Imports Lanletia.[Shared].Libraries.TwoFactorAuthentication.Models
Imports Lanletia.[Shared].Libraries.TwoFactorAuthentication.Services.TrustworthyMachinesService

Imports Microsoft.Data.SqlClient

Imports Lanletia.GalveTor.[Shared].Libraries
Imports Lanletia.GalveTor.[Shared].Libraries.Exceptions

Namespace TwoFactorAuthentication.Services
	Public Class TrustworthyMachinesService
		''' <summary>
		''' Used both in every query and as the DataSet table name that FillDataSet fills and the
		''' later lookups read.
		''' </summary>
		Private Const TableName As String = "Utilizador2FAMaq"

#Region "Acessos BD - LEITURA"
		''' <summary>
		''' Passes the ID as a filter and takes the first match. An ID owned by another user yields
		''' Nothing, but id = 0 returns the user's first machine, because the query treats 0 as no
		''' filter.
		''' </summary>
		Public Shared Function GetTrustworthyMachine(transaction As SqlTransaction, userId As Integer, id As Integer) As TrustworthyMachine
			Return GetTrustworthyMachines(transaction, userId, New Filter() With {.ID = id}).FirstOrDefault()
		End Function
		Public Shared Function GetTrustworthyMachine(connectionString As String, userId As Integer, id As Integer) As TrustworthyMachine
			Return GetTrustworthyMachines(connectionString, userId, New Filter() With {.ID = id}).FirstOrDefault()
		End Function
		''' <summary>
		''' Errors are not thrown from here: any exception rolls the transaction back and leaves
		''' result as Nothing, so callers must check for Nothing.
		''' </summary>
		Public Shared Function GetTrustworthyMachines(connectionString As String, userId As Integer, filter As Filter) As List(Of TrustworthyMachine)
			Dim result As List(Of TrustworthyMachine) = Nothing
			' PersistSecurityInfo = True keeps the credentials in the opened connection's
			' ConnectionString, which the write and delete paths read back from
			' transaction.Connection to build their own adapters.
			Dim ConnBuilder As New SqlConnectionStringBuilder(connectionString) With {.PersistSecurityInfo = True}
			Dim transaction As SqlTransaction = Nothing
			Dim cn As SqlConnection = Nothing

			Try
				cn = New SqlConnection(ConnBuilder.ConnectionString)
				cn.Open()

				transaction = cn.BeginTransaction()

				result = GetTrustworthyMachines(transaction, userId, filter)

				' Reading changes nothing, so the transaction is rolled back rather than
				' committed.
				transaction.Rollback()
			Catch ex As Exception
				transaction?.Rollback()
			Finally
				cn.Close()
				transaction = Nothing
			End Try

			Return result
		End Function
		''' <summary>
		''' Any failure while querying or mapping is wrapped in BErrorException, so callers of this
		''' overload must handle the exception.
		''' </summary>
		Public Shared Function GetTrustworthyMachines(transaction As SqlTransaction, userId As Integer, filter As Filter) As List(Of TrustworthyMachine)
			Dim ds As New DataSet

			Try
				Dim parameters() As Object = Nothing
				DBHelper.LimpaParametros(parameters)
				DBHelper.AdicionaParametros(parameters, "@ID", SqlDbType.Int, BUtils.ACNullableInt(filter.ID))
				DBHelper.AdicionaParametros(parameters, "@UserID", SqlDbType.Int, userId)

				Dim sCmd As New Text.StringBuilder
				sCmd.Append("select ")
				sCmd.Append("	* ")
				sCmd.Append("from  ")
				sCmd.AppendFormat("	{0} ", TableName)
				sCmd.Append(" where ")
				' An ID of 0 or null disables the ID condition, while UserID always applies; for
				' example ID = 0 and UserID = 7 returns every machine of user 7.
				sCmd.Append("	(ID=@ID or @ID is null or @ID = 0)")
				sCmd.Append("	and UserID=@UserID")

				DBHelper.FillDataSet(transaction, sCmd.ToString(), parameters, ds, TableName)

				With ds.Tables(TableName)
					Dim rows() As DataRow = .Select()

					' Each column goes through a BUtils conversion, so the model gets typed
					' values.
					Return rows.Select(Function(currentRow) New TrustworthyMachine() With {
						.ID = BUtils.ACInt(currentRow("ID")),
						.UserID = BUtils.ACInt(currentRow("UserID")),
						.Maquina = BUtils.ACStr(currentRow("Maquina")),
						.DataValidade = BUtils.ACDate(currentRow("DataValidade"))
					}).ToList()
				End With
			Catch ex As Exception
				Throw New BErrorException(ex)
			End Try
		End Function
		''' <summary>
		''' ID defaults to 0, which the read query treats as "all machines of the user".
		''' </summary>
		Public Class Filter
			Public Property ID As Integer
		End Class
#End Region

#Region "Acessos BD - ESCRITA"
		''' <summary>
		''' With a one-item list, the batch path also sets the record ID and reports CreatedRecord
		''' or EditedRecord.
		''' </summary>
		Public Shared Function SetTrustworthyMachine(connectionString As String, trustworthyMachine As TrustworthyMachine) As BError
			Dim result As New BError()
			Dim trustworthyMachineList = New List(Of TrustworthyMachine)
			trustworthyMachineList.Add(trustworthyMachine)

			result.Merge(SetTrustworthyMachines(connectionString, trustworthyMachineList))

			Return result
		End Function
		''' <summary>
		''' Commits only when the batch reports no errors. An exception rolls back and is recorded
		''' in the returned BError rather than thrown.
		''' </summary>
		Public Shared Function SetTrustworthyMachines(connectionString As String, trustworthyMachines As List(Of TrustworthyMachine)) As BError
			Dim result As New BError
			Dim ConnBuilder As New SqlConnectionStringBuilder(connectionString) With {.PersistSecurityInfo = True}
			Dim transaction As SqlTransaction = Nothing
			Dim cn As SqlConnection = Nothing

			Try
				cn = New SqlConnection(ConnBuilder.ConnectionString)
				cn.Open()

				transaction = cn.BeginTransaction()

				result.Merge(SetTrustworthyMachines(transaction, trustworthyMachines))

				If Not result.HasErrors Then
					transaction.Commit()
				Else
					transaction.Rollback()
				End If

			Catch ex As Exception
				transaction?.Rollback()
				result.SetError(ex)
			Finally
				cn.Close()
				transaction = Nothing
			End Try

			Return result
		End Function
		Public Shared Function SetTrustworthyMachines(transaction As SqlTransaction, trustworthyMachines As List(Of TrustworthyMachine)) As BError
			Dim ret As New BError
			Try
				If trustworthyMachines IsNot Nothing AndAlso
				trustworthyMachines.Count > 0 AndAlso
				ret.HasNoErrors Then
					' IDs are quoted and de-duplicated for the IN list; for example IDs 5, 5 and 0
					' become '5', '0'.
					Dim ids As List(Of String) = trustworthyMachines.Select(Function(s) $"'{s.ID}'").Distinct.ToList()

					Dim dsTrustworthyMachines As New DataSet
					Dim daTrustworthyMachines As New Dictionary(Of String, SqlDataAdapter)

					' SetDataAdapter registers adapters in the dictionary, keyed by table name,
					' and every registered adapter later pushes the changes.
					DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, daTrustworthyMachines, dsTrustworthyMachines, TableName)

					Dim parameters() As Object = Nothing
					DBHelper.LimpaParametros(parameters)

					' Loads the existing rows for the given IDs so that each machine can be
					' classified as an insert or an update.
					DBHelper.FillDataSet(transaction.Connection.ConnectionString, $"select * from {TableName} where ID in ({String.Join(", ", ids)})", parameters, dsTrustworthyMachines, TableName)

					For Each machine In trustworthyMachines
						'determinar se é updade ou insert
						Dim bInsert As Boolean =
						machine.ID = 0 OrElse
						dsTrustworthyMachines.Tables(0).Select(String.Format($"ID = {machine.ID}")).Count = 0

						Dim currentRow As DataRow = Nothing

						' A machine is inserted when its ID is 0 or when no loaded row has its ID;
						' for example ID 12 absent from the table is inserted as 12.
						If bInsert Then
							currentRow = dsTrustworthyMachines.Tables(TableName).NewRow
							If machine.ID = 0 Then
								' The new ID is the highest numeric ID plus one (a max of 41 gives
								' 42, an empty table gives 1). The updlock and holdlock hints keep
								' that range locked until the transaction ends, so concurrent
								' inserts wait. The ID is written back to the caller's machine
								' object.
								currentRow("ID") = CStr(DBHelper.ExecuteScalar(transaction, $"Select isnull(max(convert(numeric, ID)), 0)+1 from {TableName} with (updlock, holdlock) where IsNumeric(ID)= 1", parameters))
								machine.ID = currentRow("ID")
							Else
								currentRow("ID") = machine.ID
							End If

							' Inserted machines expire 30 days after the database server's current
							' date, overwriting any DataValidade passed in. Updates keep the
							' caller's value.
							machine.DataValidade = DBHelper.GetDataBD(transaction).AddDays(30)
						Else
							currentRow = dsTrustworthyMachines.Tables(TableName).Select(String.Format($"ID = {machine.ID}")).First()
						End If

						'campos
						With machine
							currentRow("ID") = BUtils.ACInt(.ID)
							currentRow("UserID") = BUtils.ACInt(.UserID)
							currentRow("Maquina") = BUtils.ACStr(.Maquina)
							currentRow("DataValidade") = BUtils.ACDate(.DataValidade)
						End With

						If bInsert Then
							dsTrustworthyMachines.Tables(TableName).Rows.Add(currentRow)
						Else
							dsTrustworthyMachines.Tables(TableName).Select(String.Format($"ID = {machine.ID}")).First().ItemArray = currentRow.ItemArray
						End If

						' Per-record ID and success are reported only for a single-machine batch.
						' Larger batches get one EditedRecord at the end.
						If trustworthyMachines IsNot Nothing AndAlso trustworthyMachines.Count = 1 Then
							ret.SetID(machine.ID)

							If bInsert Then
								ret.SetSuccess(BError.enumOperSuccess.CreatedRecord, CStr(machine.ID))
							Else
								ret.SetSuccess(BError.enumOperSuccess.EditedRecord, CStr(machine.ID))
							End If
						End If
					Next

					If Not ret.HasErrors Then
						' The adapters are bound to the caller's transaction before Update, so the
						' writes commit or roll back together with it.
						daTrustworthyMachines.Keys.ToList().ForEach(Sub(k) DBHelper.SetDataAdapterTransaction(daTrustworthyMachines(k), transaction))

						' GetChanges keeps only the added and modified rows, so Update sends just
						' those.
						Dim dsChanges As DataSet = dsTrustworthyMachines.GetChanges

						For Each c As String In daTrustworthyMachines.Keys
							daTrustworthyMachines(c).Update(dsChanges)
						Next

						If ret.HasErrors Then
							Return ret
						End If

						If trustworthyMachines IsNot Nothing AndAlso
						trustworthyMachines.Count <> 1 Then
							ret.SetSuccess(BError.enumOperSuccess.EditedRecord)
						End If
					End If
				End If

			Catch ex As Exception
				' Exceptions are recorded in ret, so the connection-string overload sees HasErrors
				' and rolls back.
				ret.SetError(ex)
			End Try
			Return ret
		End Function
		''' <summary>
		''' Commits only when the delete reports no errors. Exceptions are rolled back and returned
		''' in the BError.
		''' </summary>
		Public Shared Function DeleteTrustworthyMachine(connectionString As String, userId As Integer, trustworthyMachine As TrustworthyMachine) As BError
			Dim result As New BError()
			Dim ConnBuilder As New SqlConnectionStringBuilder(connectionString) With {.PersistSecurityInfo = True}
			Dim transaction As SqlTransaction = Nothing
			Dim cn As SqlConnection = Nothing

			Try
				cn = New SqlConnection(ConnBuilder.ConnectionString)
				cn.Open()

				transaction = cn.BeginTransaction()

				result.Merge(DeleteTrustworthyMachine(transaction, userId, trustworthyMachine))

				If Not result.HasErrors Then
					transaction.Commit()
				Else
					transaction.Rollback()
				End If
			Catch ex As Exception
				transaction?.Rollback()
				result.SetError(ex)
			Finally
				cn.Close()
				transaction = Nothing
			End Try

			Return result
		End Function
		''' <summary>
		''' The row is looked up by both ID and userId, so a machine belonging to another user is
		''' not found and nothing is removed.
		''' </summary>
		Public Shared Function DeleteTrustworthyMachine(transaction As SqlTransaction, userId As Integer, trustworthyMachine As TrustworthyMachine) As BError
			Dim result As New BError

			Dim parameters() As Object = Nothing
			DBHelper.LimpaParametros(parameters)
			DBHelper.AdicionaParametros(parameters, "@ID", SqlDbType.Int, BUtils.ACInt(trustworthyMachine.ID))
			DBHelper.AdicionaParametros(parameters, "@UserID", SqlDbType.Int, userId)

			If result.HasNoErrors Then
				Dim dsTrustworthyMachines As New DataSet
				Dim daTrustworthyMachines As New Dictionary(Of String, SqlDataAdapter)

				DBHelper.SetDataAdapter(transaction.Connection.ConnectionString, daTrustworthyMachines, dsTrustworthyMachines, TableName)

				DBHelper.FillDataSet(transaction.Connection.ConnectionString, $"select * from {TableName} where ID=@ID and UserID=@UserID", parameters, dsTrustworthyMachines, TableName)

				' A non-zero row count converts to True, so the delete runs only when a row
				' matched.
				If dsTrustworthyMachines.Tables(TableName).Rows.Count Then
					dsTrustworthyMachines.Tables(TableName).Rows(0).Delete()
					' Any other tables that SetDataAdapter registered have all their loaded rows
					' marked deleted as well.
					daTrustworthyMachines.Keys.ToList().ForEach(Sub(k)
														   If k <> TableName Then
															   dsTrustworthyMachines.Tables(k).Select().ToList().ForEach(Sub(r) r.Delete())
														   End If
													   End Sub)
				End If

				' The adapters are bound to the caller's transaction, so the delete commits or
				' rolls back with it.
				daTrustworthyMachines.Keys.ToList().ForEach(Sub(k) DBHelper.SetDataAdapterTransaction(daTrustworthyMachines(k), transaction))

				Dim dsChanges As DataSet = dsTrustworthyMachines.GetChanges

				' GetChanges gives Nothing when no row matched, and then there is nothing to send.
				If dsChanges IsNot Nothing Then
					For Each k As String In daTrustworthyMachines.Keys
						daTrustworthyMachines(k).Update(dsChanges)
					Next
				End If

				If result.HasErrors Then
					Return result
				End If

				' DeletedRecord is reported even when no row matched, because that case only skips
				' Update and sets no error.
				result.SetID(trustworthyMachine.ID)
				result.SetSuccess(BError.enumOperSuccess.DeletedRecord, CStr(trustworthyMachine.ID))
			End If

			Return result
		End Function
#End Region
	End Class
End Namespace
