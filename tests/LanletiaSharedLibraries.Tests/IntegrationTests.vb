Imports Lanletia.GalveTor.Shared.Libraries.Cryptography

''' <summary>Integration links of part 003 (AMS_Integra), through the SQL Server stand-in.</summary>
Public Class IntegrationTests

    <Fact>
    Public Sub EncryptedConnectionString_IsReadDecryptedAndUsed()
        ' The connection string is stored encrypted, so the read below has to decrypt it for the
        ' equality check to pass.
        Dim cifrada = New CryptGalveTorConnection().Encripta(Conexao)
        Executa("delete from AMS_Integra where Id=6501; insert into AMS_Integra (Id, ConnectionString, IntegraAgenda, IntegraEntidades) values (6501, @p0, 0, 1)", cifrada)

        ' Reading row 6501 back has to give the plain connection string and the entity flag that
        ' was written as 1.
        Dim integra = Integration.GetAmsIntegra(Conexao, 1, 6501)
        Assert.Equal(Conexao, integra.ConnectionString)
        Assert.True(integra.IntegraEntidades)
        ' Opening a connection with the decrypted string shows that it works and is not only equal
        ' to the original.
        Using cn As New SqlConnection(integra.ConnectionString), cmd As New SqlCommand("select count(1) from AMS_Integra where Id=6501", cn)
            cn.Open()
            Assert.Equal(1, CInt(cmd.ExecuteScalar()))
        End Using

        ' An Id with no row gives Nothing, not an exception.
        Assert.Null(Integration.GetAmsIntegra(Conexao, 1, 6599))
    End Sub

End Class
