''' <summary>
''' Checks that CryptDecrypt turns its own output back into the plain text, gives "§" when
''' decrypting with a different pass phrase, and leaves an empty input empty. It also checks that
''' the two UtilidadesEncriptacaoDbConfig classes, in two namespaces, each read what the other
''' writes.
''' </summary>
Public Class CryptographyTests

    <Fact>
    Public Sub CryptDecrypt_RoundTrips_AndGivesSectionSignForWrongPassPhrase()
        Dim cifrado = New CryptDecrypt().Cryptar("utilizador=admin")

        Assert.NotEqual("utilizador=admin", cifrado)
        Assert.Equal("utilizador=admin", New CryptDecrypt().Descryptar(cifrado))
        Assert.Equal("§", New CryptDecrypt("outra frase").Descryptar(cifrado))
        Assert.Equal("", New CryptDecrypt().Cryptar(""))
    End Sub

    <Fact>
    Public Sub UtilidadesEncriptacaoDbConfig_ReadsWhatTheSharedLibraryWrites()
        Dim cifrado = Lanletia.GalveTor.Shared.Libraries.UtilidadesEncriptacaoDbConfig.Encriptar("Data Source=x", "segredo")

        Assert.Equal("Data Source=x", UtilidadesEncriptacaoDbConfig.Desencriptar(cifrado, "segredo"))
        ' Same round trip in the other direction: the local class encrypts and the shared-library
        ' class decrypts.
        Assert.Equal("Data Source=y", Lanletia.GalveTor.Shared.Libraries.UtilidadesEncriptacaoDbConfig.Desencriptar(UtilidadesEncriptacaoDbConfig.Encriptar("Data Source=y", "segredo"), "segredo"))
    End Sub

End Class
