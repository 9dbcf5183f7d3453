Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Each instance holds fixed key-derivation settings from its constructor, and Cryptar and
''' Descryptar pass them to the shared Encrypt and Decrypt. A value only decrypts with an instance
''' built with the same passphrase.
''' </summary>
Public Class CryptDecrypt
    'Declarando variaveis
    Dim plainText As String
    Dim cipherText As String
    Dim passPhrase As String   'pode ser qualquer string
    Dim saltValue As String    'pode ser qualquer string
    Dim hashAlgorithm As String   'pode ser SHA1, MD5
    Dim passwordIterations As Integer    'pode ser qualquer número
    ''' <summary>
    ''' RijndaelManaged uses a 128-bit block by default, so CreateEncryptor and CreateDecryptor need
    ''' an IV of exactly 16 bytes.
    ''' </summary>
    Dim initVector As String   'deve ter exatamente 16 ASCII caracters de long.
    ''' <summary>
    ''' The size is in bits and is divided by 8 when the key is derived, so 256 gives a 32-byte key.
    ''' </summary>
    Dim keySize As Integer    'pode ser 128, 192, 256
    ''' <summary>
    ''' Only the passphrase differs from the parameterless constructor, so the salt, hash,
    ''' iterations, IV and key size match across both.
    ''' </summary>
    Public Sub New(ByVal passPhrase As String)
        Me.passPhrase = passPhrase
        Me.saltValue = "s@1tValue"
        Me.hashAlgorithm = "SHA1"
        Me.passwordIterations = 2
        Me.initVector = "@1B2c3D4e5F6g7H8"
        Me.keySize = 256
    End Sub
    Public Sub New()
        Me.passPhrase = "Pas5pr@se"        'pode ser qualquer string
        Me.saltValue = "s@1tValue"        'pode ser qualquer string
        Me.hashAlgorithm = "SHA1"             'pode ser SHA1, MD5
        Me.passwordIterations = 2                  'pode ser qualquer número
        Me.initVector = "@1B2c3D4e5F6g7H8" 'deve ter exatamente 16 ASCII caracters de long.
        Me.keySize = 256                'pode ser 128, 192, 256
    End Sub
    'ENCRIPTACAO
    Private Shared Function Encrypt(ByVal plainText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal hashAlgorithm As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
        Dim initVectorBytes As Byte()
        ' Encoding.ASCII turns any non-ASCII character into '?', so the IV and salt strings must
        ' stay plain ASCII to keep their meaning.
        initVectorBytes = Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte()
        saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
        Dim plainTextBytes As Byte()
        ' The text is encoded as UTF-8 here and Decrypt decodes it as UTF-8, so any Unicode text
        ' round-trips.
        plainTextBytes = Encoding.UTF8.GetBytes(plainText)
        Dim password As PasswordDeriveBytes
        ' The derivation is deterministic: the same passphrase, salt, hash name and iteration
        ' count give the same bytes. This lets Decrypt rebuild the key without it ever being
        ' stored.
        password = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        Dim keyBytes As Byte()
        ' VB "/" yields a Double that is implicitly converted to Integer, so 256 / 8 asks for 32
        ' bytes.
        keyBytes = password.GetBytes(keySize / 8)
        Dim symmetricKey As RijndaelManaged
        symmetricKey = New RijndaelManaged
        ' With CBC and the default PKCS7 padding, output is a multiple of 16 bytes. For example, 5
        ' bytes of text give 16 cipher bytes, which become 24 Base64 characters.
        symmetricKey.Mode = CipherMode.CBC
        Dim encryptor As ICryptoTransform
        encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)
        Dim memoryStream As MemoryStream
        memoryStream = New MemoryStream
        Dim cryptoStream As CryptoStream
        cryptoStream = New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        ' This writes the padded last block. Without it, the memory stream would be missing the
        ' final block, and Decrypt would fail.
        cryptoStream.FlushFinalBlock()
        Dim cipherTextBytes As Byte()
        cipherTextBytes = memoryStream.ToArray
        memoryStream.Close()
        cryptoStream.Close()
        Return Convert.ToBase64String(cipherTextBytes)
    End Function
    'DECRIPTACAO
    Private Shared Function Decrypt(ByVal cipherText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal hashAlgorithm As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
        Dim initVectorBytes As Byte()
        initVectorBytes = Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte()
        saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
        Dim cipherTextBytes As Byte()
        ' Invalid Base64 throws a FormatException here, which Descryptar catches.
        cipherTextBytes = Convert.FromBase64String(cipherText)
        Dim password As PasswordDeriveBytes
        password = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        Dim keyBytes As Byte()
        keyBytes = password.GetBytes(keySize / 8)
        Dim symmetricKey As RijndaelManaged
        symmetricKey = New RijndaelManaged
        symmetricKey.Mode = CipherMode.CBC
        Dim decryptor As ICryptoTransform
        decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)
        Dim memoryStream As MemoryStream
        memoryStream = New MemoryStream(cipherTextBytes)
        Dim cryptoStream As CryptoStream
        cryptoStream = New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)
        Dim plainTextBytes As Byte()
        ' ReDim with Length creates Length + 1 elements. Decrypted text is never longer than its
        ' padded ciphertext, so the buffer can hold it.
        ReDim plainTextBytes(cipherTextBytes.Length)
        Dim decryptedByteCount As Integer
        ' The returned count excludes padding and unused buffer bytes, so the UTF-8 decode below
        ' reads only real plaintext.
        decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)
        memoryStream.Close()
        cryptoStream.Close()
        Return Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
    End Function
    'Encriptação, Chamada desde fora da classe
    Public Function Cryptar(ByVal St As String) As String
        ' An empty string, or Nothing, which VB treats as equal to "", is returned unchanged
        ' without encrypting, and Descryptar does the same.
        If St = "" Then
            Return St
        Else
            Return Encrypt(St, Me.passPhrase, Me.saltValue, Me.hashAlgorithm, Me.passwordIterations, Me.initVector, Me.keySize)
        End If
    End Function
    'Desencriptação, Chamada desde fora da classe
    Public Function Descryptar(ByVal St As String) As String
        Dim res As String
        Try
            If St = "" Then
                Return St
            Else
                Return Decrypt(St, Me.passPhrase, Me.saltValue, Me.hashAlgorithm, Me.passwordIterations, Me.initVector, Me.keySize)
            End If
        Catch ex As Exception
            ' Any failure, such as bad Base64 or a wrong key that breaks the padding check,
            ' returns "§" instead of throwing.
            res = "§"
        End Try

        ' This line is reached only after an exception, because both successful branches return
        ' inside the Try.
        Return res
    End Function
End Class
