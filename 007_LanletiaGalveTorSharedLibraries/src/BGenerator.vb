Imports System.Security.Cryptography

''' <summary>
''' Generates a random key: KeyChars letters followed by KeyNumbers digits (e.g. a SQL parameter name).
''' </summary>
Public Class BGenerator

    Public Property KeyChars As Integer
    Public Property KeyNumbers As Integer

    Private Const Letters As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
    Private Const Digits As String = "0123456789"

    Public Function Generate() As String
        Dim sb As New Text.StringBuilder
        Using rng = RandomNumberGenerator.Create()
            ' The upper bound is inclusive, hence the -1. For example, KeyChars 3 and KeyNumbers 4
            ' give 7 bytes and a key of three letters followed by four digits.
            Dim bytes(KeyChars + KeyNumbers - 1) As Byte
            rng.GetBytes(bytes)
            For i = 0 To bytes.Length - 1
                If i < KeyChars Then
                    ' Each byte (0 to 255) is taken modulo 52 to pick a letter. For example, byte
                    ' 60 gives index 8, which is "i".
                    sb.Append(Letters(bytes(i) Mod Letters.Length))
                Else
                    sb.Append(Digits(bytes(i) Mod Digits.Length))
                End If
            Next
        End Using
        Return sb.ToString()
    End Function

End Class
