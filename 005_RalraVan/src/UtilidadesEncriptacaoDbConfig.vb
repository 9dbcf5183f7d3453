Imports System.Security.Cryptography
Imports System.Text

Public Class UtilidadesEncriptacaoDbConfig
    Public Const ChaveSecreta As String = "SUA_CHAVE_SECRETA_AQUI"

    Private Shared Function GenerateRandomSalt(length As Integer) As Byte()
        ' New Byte(length - 1) gives exactly length elements, all filled from the cryptographic
        ' random generator.
        Dim salt = New Byte(length - 1) {}

        Using provider As New RNGCryptoServiceProvider()
            provider.GetBytes(salt)
        End Using

        Return salt
    End Function

    ''' <summary>
    ''' This is PBKDF2 with HMAC-SHA256, and keySize here counts bytes, not bits, so 32 gives a
    ''' 256-bit key.
    ''' </summary>
    Private Shared Function DeriveKeyFromPassword(password As String, salt As Byte(), iterations As Integer, keySize As Integer) As Byte()
        Return New Rfc2898DeriveBytes(password, salt, iterations, HashAlgorithmName.SHA256).GetBytes(keySize)
    End Function

    Public Shared Function Encriptar(plaintext As String, segredo As String) As String

        ' A fresh random salt on each call means the same text and secret give a different output
        ' each time. The salt is stored in the output so Desencriptar can derive the key again.
        Dim salt As Byte() = GenerateRandomSalt(16)
        Dim keyBytes As Byte() = DeriveKeyFromPassword(segredo, salt, 100000, 32)

        Dim encryptedTextBase64 As String = AES256GCM.Encriptar(plaintext, keyBytes)

        ' The result is laid out as 16 salt bytes followed by the Base64-decoded AES256GCM output,
        ' for a total of 16 + N bytes.
        Dim combined As Byte() = New Byte(salt.Length + Convert.FromBase64String(encryptedTextBase64).Length - 1) {}
        Array.Copy(salt, 0, combined, 0, salt.Length)
        Array.Copy(Convert.FromBase64String(encryptedTextBase64), 0, combined, salt.Length, Convert.FromBase64String(encryptedTextBase64).Length)

        Return Convert.ToBase64String(combined)
    End Function

    Public Shared Function Desencriptar(encryptedCombinedBase64 As String, segredo As String) As String

        Dim combined As Byte() = Convert.FromBase64String(encryptedCombinedBase64)

        ' The 16 must match the salt length in Encriptar. Input shorter than that fails with an
        ' exception while the arrays are built or copied.
        Dim salt As Byte() = New Byte(15) {}
        Dim encryptedTextBase64Bytes As Byte() = New Byte(combined.Length - salt.Length - 1) {}
        Array.Copy(combined, 0, salt, 0, salt.Length)
        Array.Copy(combined, salt.Length, encryptedTextBase64Bytes, 0, encryptedTextBase64Bytes.Length)

        ' The iteration count and key length must match Encriptar's, or stored values can no
        ' longer be decrypted.
        Dim keyBytes As Byte() = DeriveKeyFromPassword(segredo, salt, 100000, 32)

        ' The remaining bytes are encoded back to Base64 because AES256GCM.Desencriptar takes a
        ' Base64 string.
        Return AES256GCM.Desencriptar(Convert.ToBase64String(encryptedTextBase64Bytes), keyBytes)

    End Function

End Class
