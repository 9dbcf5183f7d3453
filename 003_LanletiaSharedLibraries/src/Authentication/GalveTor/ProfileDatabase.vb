' Extends the QuavaTia profile database and passes every argument straight to the base class.
Namespace Authentication.GalveTor

	Public Class ProfileDatabase
		Inherits QuavaTia.ProfileDatabase

		Public Sub New(descricao As String, connectionString As String)
			MyBase.New(descricao, connectionString)

		End Sub

		Public Sub New(applicationType As IProfile.enumApplicationType, descricao As String, connectionString As String)
			MyBase.New(applicationType, descricao, connectionString)
			' Only this constructor sets NrTentativas to 3; the other constructor keeps the base
			' value.
			Me.NrTentativas = 3
		End Sub
	End Class

End Namespace
