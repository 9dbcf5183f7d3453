' A profile variant that runs the base constructor first. It then takes the customer name from the
' loaded application record and allows three login attempts; one constructor also forces an
' explicit application type.
Namespace Authentication.QuavaTia
Public Class ProfileDatabase
    Inherits Authentication.ProfileDatabase
    Public Sub New(ByVal descricao As String, ByVal connectionString As String)
        MyBase.New(descricao, connectionString)
        NomeCliente = GetCustomerName()
        NrTentativas = 3
    End Sub
    Public Sub New(ByVal applicationType As IProfile.enumApplicationType, ByVal descricao As String, ByVal connectionString As String)
        Me.New(descricao, connectionString)
        ' Runs after the base AppType mapping, so the given type replaces whatever the mapping
        ' chose.
        Me.ApplicationType = applicationType
    End Sub
    Protected Overrides Function GetApplicationType() As IProfile.enumApplicationType
        Return _Application.AppType
    End Function
    Protected Overrides Function GetCustomerName() As String
        Return If(_Application IsNot Nothing, _Application.AppName, Nothing)
    End Function
End Class
End Namespace
