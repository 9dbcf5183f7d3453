' Reads every row of the Databases table through DBHelper and turns each row into a Credential
' whose profile is already logged in with the caller's user name and password. All the work
' happens in the constructor, so Credentials is filled once, at creation.
Imports Lanletia.GalveTor.Shared.Libraries

Namespace Authentication

	Public Class CredentialManager

		Public Property Credentials As List(Of Credential)

		Private Property ConnectionString As String

		Private Property UserName As String
		Private Property Password As String
		Public Sub New(ConnectionString As String, UserName As String, Password As String)
			Credentials = New List(Of Credential)
			Dim ds As New DataSet
			Dim cmdt As New Text.StringBuilder
			cmdt.Append("select ")
			cmdt.Append(vbTab & "* ")
			cmdt.Append("from ")
			cmdt.Append(vbTab & "Databases ")
			' Each row must have Server, BD, username, password and Name columns, or the row
			' lookups below throw.
			DBHelper.FillDataSet(ConnectionString, cmdt.ToString, ds, "Databases")
			Credentials.AddRange(ds.Tables(0).Select.AsEnumerable.ToList.Select(Function(r)
																					 Dim c As New Credential() With {
																						 .ConnectionString = getConnectionString(r("Server"), r("BD"), r("username"), r("password")),
																						 .Name = r("Name")
																					 }
																					 ' The BD value also serves as the profile database's
																					 ' description, and the profile reuses the connection
																					 ' string built above.
																					 c.Profile = New GalveTor.Profile(New GalveTor.ProfileDatabase(r("BD"), c.ConnectionString))
																					 c.Profile.SetLogin(UserName, Password)
																					 Return c
																				 End Function).AsEnumerable)
		End Sub

		Private Function getConnectionString(server As String, database As String, username As String, password As String) As String
			' Persist Security Info=True keeps the password in the connection string after the
			' connection opens.
			Return $"Data Source={server};Initial Catalog={database};User ID={username};Password={password};Persist Security Info=True;"
		End Function

		Public Class Credential

			Public Property Name As String
			Public Property ConnectionString As String
			Public Property Profile As IProfile
		End Class
	End Class

End Namespace
