Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Classe de utilidades respoansáveis por encriptar e desencriptar cadeias de caracteres utilizando AES256. 
''' </summary>
Public Class UtilidadesEncriptacaoDbConfig

    Public Const ChaveSecreta As String = "<SECRET_KEY>"

    ''' <summary>
    ''' Encripta a string <paramref name="plaintext"/> utilizando uma chave derivada a partir de uma senha (<paramref name="segredo"/>).
    ''' </summary>
    ''' <param name="plaintext">A string a ser encriptada.</param>
    ''' <param name="segredo">Senha a partir da qual será derivado a chave utilizada para encriptar a string <paramref name="plaintext"/>. 
    ''' Este será o segredo utilizado para posteriormente desencriptar a string encriptada por este método.</param>
    ''' <returns>Retorna a string encriptada.</returns>
    Public Shared Function Encriptar(plaintext As String, segredo As String) As String
        ' A new random 16-byte salt is made on every call, so the same text and password give
        ' different output each time. Desencriptar reads the salt back from the first 16
        ' bytes, so these two sizes must stay equal.
        Dim salt As Byte() = GenerateRandomSalt(16)
        ' The iteration count (100000) and key size (32 bytes) must match the values in
        ' Desencriptar. If either changes, the derived key differs and old data can no longer
        ' be decrypted.
        Dim key As Byte() = DeriveKeyFromPassword(segredo, salt, 100000, 32)
        Dim encryptedData As String = AES256GCM.Encriptar(plaintext, key)


        ' Output layout is the salt followed by the decoded AES256GCM result. For example, a
        ' 40-byte result gives 16 + 40 = 56 bytes before Base64.
        Dim combined = New Byte(salt.Length + Convert.FromBase64String(encryptedData).Length - 1) {}
        Array.Copy(salt, 0, combined, 0, salt.Length)
        Array.Copy(Convert.FromBase64String(encryptedData), 0, combined, salt.Length, Convert.FromBase64String(encryptedData).Length)

        Return Convert.ToBase64String(combined)
    End Function


    ''' <summary>
    ''' Desencripta a string <paramref name="encryptedCombinedBase64"/> utilizando a chave derivada a partir da senha <paramref name="segredo"/>.
    ''' </summary>
    ''' <param name="encryptedCombinedBase64">String a ser desencriptada.</param>
    ''' <param name="segredo">Senha utilizada para encriptar. Este parâmetro foi utilizado para encriptar a string <paramref name="encryptedCombinedBase64"/> utilizada 
    ''' no método Encriptar()</param>
    ''' <returns>Retorna a string desencriptada.</returns>
    Public Shared Function Desencriptar(encryptedCombinedBase64 As String, segredo As String) As String
        ' Input that is not valid Base64 throws here, before any key is derived.
        Dim combined As Byte() = Convert.FromBase64String(encryptedCombinedBase64)
        Dim salt As Byte() = New Byte(15) {}
        ' Fewer than 16 decoded bytes makes this size invalid and throws. Exactly 16 bytes
        ' passes an empty ciphertext on.
        Dim encryptedData As Byte() = New Byte(combined.Length - 16 - 1) {}
        Array.Copy(combined, 0, salt, 0, 16)
        Array.Copy(combined, 16, encryptedData, 0, encryptedData.Length)

        Dim key As Byte() = DeriveKeyFromPassword(segredo, salt, 100000, 32)
        Return AES256GCM.Desencriptar(Convert.ToBase64String(encryptedData), key)
    End Function

    Private Shared Function DeriveKeyFromPassword(password As String, salt As Byte(), iterations As Integer, keySize As Integer) As Byte()
        ' Uses PBKDF2 with HMAC-SHA256, so the key depends on password, salt and iteration
        ' count together.
        Return New Rfc2898DeriveBytes(password, salt, iterations, HashAlgorithmName.SHA256).GetBytes(keySize)
    End Function

    Private Shared Function GenerateRandomSalt(length As Integer) As Byte()

        Dim salt As Byte() = New Byte(length - 1) {}
        ' Uses a cryptographic random generator, not System.Random, for the salt bytes.
        Using rng = New RNGCryptoServiceProvider()
            rng.GetBytes(salt)
        End Using
        Return salt
    End Function
End Class
