Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Crypto.Engines
Imports Org.BouncyCastle.Crypto.Modes
Imports Org.BouncyCastle.Crypto.Parameters
Imports System
Imports System.Text
Imports System.Web
Imports System.Security.Cryptography
Public Class AES256GCM
    ' Constantes para tamanhos das chaves e nonces
    Private Const KeySize As Integer = 32 ' 256 bits
    Private Const NonceSize As Integer = 12 ' 96 bits
    Private Const TagSize As Integer = 16 ' 128 bits
    ' Método para encriptar os dados com AES256GCM
    Public Shared Function Encriptar(textoAEncripar As String, chavePrivada As Byte()) As String
        ' Gerar um nonce aleatório
        Dim nonce As Byte() = New Byte(NonceSize - 1) {}
        Using rng = New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(nonce)
        End Using

        ' Converter o texto para bytes
        Dim InputBytes As Byte() = Encoding.UTF8.GetBytes(textoAEncripar)

        ' Preparar o buffer de saída com espaço para os bytes do texto cifrado e o tamanho da tag de autenticação
        Dim outputBytes As Byte() = New Byte(InputBytes.Length + TagSize - 1) {}

        ' Cifrar os bytes com AES256GCM usando o buffer de saída
        Dim cipher As GcmBlockCipher
        Dim parameters As AeadParameters
        cipher = New GcmBlockCipher(New AesEngine())
        parameters = New AeadParameters(New KeyParameter(chavePrivada), TagSize * 8, nonce, Nothing)
        cipher.Init(True, parameters)
        Dim len As Integer = cipher.ProcessBytes(InputBytes, 0, InputBytes.Length, outputBytes, 0)
        cipher.DoFinal(outputBytes, len)

        ' Combinar nonce e texto cifrado em um único array de bytes
        Dim resultBytes As Byte() = New Byte((NonceSize + outputBytes.Length) - 1) {}
        Array.Copy(nonce, 0, resultBytes, 0, NonceSize) ' Copia o nonce para o início do resultBytes
        Array.Copy(outputBytes, 0, resultBytes, NonceSize, outputBytes.Length) ' Copia o texto cifrado para o resultBytes após o nonce

        ' Converter os bytes combinados em um texto Base64
        Return Convert.ToBase64String(resultBytes)
    End Function

    ' Método para desencriptar os dados com AES256GCM. Adicionalmente, remove os caracteres nulos no fim com TrimEnd.
    Public Shared Function Desencriptar(textoADesencriptarBase64 As String, chavePrivada As Byte()) As String
        ' Converter o texto Base64 para bytes

        Dim combinedBytes As Byte() = Convert.FromBase64String(textoADesencriptarBase64)

        ' Extrair o nonce dos bytes combinados
        Dim nonce As Byte() = New Byte(NonceSize - 1) {}
        Array.Copy(combinedBytes, 0, nonce, 0, NonceSize) ' Copia o nonce do início dos combinedBytes para o array nonce

        ' Extrair o texto cifrado dos bytes combinados
        Dim cipherText As Byte() = New Byte(combinedBytes.Length - NonceSize - 1) {}
        Array.Copy(combinedBytes, NonceSize, cipherText, 0, cipherText.Length) ' Copia o texto cifrado dos combinedBytes para o array cipherText

        ' Desencriptar os bytes com AES256GCM usando o nonce e a parte do texto cifrado
        Dim cipher = New GcmBlockCipher(New AesEngine())
        Dim parameters = New AeadParameters(New KeyParameter(chavePrivada), TagSize * 8, nonce, Nothing)
        cipher.Init(False, parameters)

        ' Preparar o buffer de saída para os bytes do texto claro
        Dim plainTextBytes As Byte() = New Byte(cipher.GetOutputSize(cipherText.Length) - 1) {}

        ' Processar o texto cifrado e obter o texto claro
        Dim len = cipher.ProcessBytes(cipherText, 0, cipherText.Length, plainTextBytes, 0)
        cipher.DoFinal(plainTextBytes, len)

        ' Converter o texto claro de bytes para string
        Return Encoding.UTF8.GetString(plainTextBytes).TrimEnd(vbNullChar)
    End Function
End Class
