Imports System.Security.Cryptography
Imports Lanletia.GalveTor.Shared.Libraries.Cryptography

Public Class CryptographyTests

    <Fact>
    Public Sub AES256GCM_RoundTrips_AndRefusesAnotherKey()
        Dim chave(31) As Byte
        Dim outraChave(31) As Byte
        ' Two independent random 32-byte (256-bit) keys, so the second almost surely differs from
        ' the first.
        RandomNumberGenerator.Create().GetBytes(chave)
        RandomNumberGenerator.Create().GetBytes(outraChave)

        Dim cifrado = AES256GCM.Encriptar("Data Source=servidor;Password=segredo", chave)

        Assert.Equal("Data Source=servidor;Password=segredo", AES256GCM.Desencriptar(cifrado, chave))
        ' GCM authenticates the ciphertext, so a wrong key makes decryption throw instead of
        ' returning altered text; any exception type passes.
        Assert.ThrowsAny(Of Exception)(Function() AES256GCM.Desencriptar(cifrado, outraChave))
    End Sub

    <Fact>
    Public Sub UtilidadesEncriptacaoDbConfig_RoundTrips_WithFreshSaltEachTime()
        Dim a = UtilidadesEncriptacaoDbConfig.Encriptar("texto", "senha")
        Dim b = UtilidadesEncriptacaoDbConfig.Encriptar("texto", "senha")

        ' Two encryptions of the same text under the same password differ because each call uses a
        ' new salt.
        Assert.NotEqual(a, b)
        Assert.Equal("texto", UtilidadesEncriptacaoDbConfig.Desencriptar(a, "senha"))
        ' Decrypting with a wrong password throws instead of returning text.
        Assert.ThrowsAny(Of Exception)(Function() UtilidadesEncriptacaoDbConfig.Desencriptar(a, "outra"))
    End Sub

    <Fact>
    Public Sub CryptGalveTorConnection_RoundTrips_AndGivesSectionSignForBadInput()
        Dim crypt As New CryptGalveTorConnection()

        Dim cifrado = crypt.Encripta("Initial Catalog=Lanletia")

        Assert.NotEqual("Initial Catalog=Lanletia", cifrado)
        Assert.Equal("Initial Catalog=Lanletia", crypt.DesEncripta(cifrado))
        ' Input that is not Base64 gives "§" instead of an exception.
        Assert.Equal("§", crypt.DesEncripta("isto não é base64"))
    End Sub

End Class
