''' <summary>
''' Argon2id password hashes in the PHC string form: $argon2id$v=19$m=...,t=...,p=...$salt$hash (Base64 without padding).
''' Verificar reads the cost values from the stored hash, so hashes made with other costs still verify.
''' </summary>
Public Class Argon2idHasher

    ''' <summary>
    ''' Cost values for new hashes. Hash writes them into every string it returns, so changing them
    ''' later still lets Verificar check older hashes, because it reads the costs back from the
    ''' stored string.
    ''' </summary>
    Private Const Memoria As Integer = 19456, Iteracoes As Integer = 2, Paralelismo As Integer = 1

    Public Shared Function Hash(password As String) As String
        ' Indexes 0 to 15 give a 16-byte salt from the cryptographic generator. Each call draws a
        ' new salt, so the same password gives a different string each time.
        Dim salt(15) As Byte
        Using rng = Security.Cryptography.RandomNumberGenerator.Create() : rng.GetBytes(salt) : End Using
        Dim h = Calcula(password, salt, Memoria, Iteracoes, Paralelismo, 32)
        Return $"$argon2id$v=19$m={Memoria},t={Iteracoes},p={Paralelismo}${B64(salt)}${B64(h)}"
    End Function

    ''' <summary>False for an empty, malformed or other-algorithm hash.</summary>
    Public Shared Function Verificar(hash As String, password As String) As Boolean
        ' The string starts with $, so splitting a well-formed hash gives six parts: an empty
        ' part, argon2id, v=19, the costs, the salt and the hash. A Nothing hash becomes an empty
        ' string, which splits into one part, so the method returns False.
        Dim partes = If(hash, "").Split("$"c)
        If partes.Length <> 6 OrElse partes(1) <> "argon2id" OrElse password Is Nothing Then Return False
        Try
            ' "m=19456,t=2,p=1" becomes {m:19456, t:2, p:1}. A part without "=", a non-numeric
            ' value or a repeated key throws. A missing m, t or p key throws at the lookup below.
            ' Each of these ends in the Catch, which returns False.
            Dim custos = partes(3).Split(","c).ToDictionary(Function(p) p.Split("="c)(0), Function(p) CInt(p.Split("="c)(1)))
            Dim salt = DeB64(partes(4)), esperado = DeB64(partes(5))
            ' The output length comes from the stored hash, so the recomputed bytes line up
            ' one-to-one with esperado.
            Dim h = Calcula(password, salt, custos("m"), custos("t"), custos("p"), esperado.Length)
            Dim diferenca = 0
            ' The loop ORs every byte difference together instead of stopping at the first
            ' mismatch, so it runs the full length whatever the input.
            For i = 0 To h.Length - 1 : diferenca = diferenca Or (h(i) Xor esperado(i)) : Next
            Return diferenca = 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function Calcula(password As String, salt As Byte(), memoria As Integer, iteracoes As Integer, paralelismo As Integer, tamanho As Integer) As Byte()
        Using argon = New Konscious.Security.Cryptography.Argon2id(System.Text.Encoding.UTF8.GetBytes(password)) With {.Salt = salt, .MemorySize = memoria, .Iterations = iteracoes, .DegreeOfParallelism = paralelismo}
            Return argon.GetBytes(tamanho)
        End Using
    End Function

    Private Shared Function B64(b As Byte()) As String
        Return Convert.ToBase64String(b).TrimEnd("="c)
    End Function

    Private Shared Function DeB64(s As String) As Byte()
        ' This restores the padding that B64 trimmed. A 16-byte salt is 22 characters, which gets
        ' (4 - 22 Mod 4) Mod 4 = 2 "=" signs. A 32-byte hash is 43 characters and gets 1. A length
        ' already divisible by 4 gets none.
        Return Convert.FromBase64String(s.PadRight(s.Length + (4 - s.Length Mod 4) Mod 4, "="c))
    End Function

End Class
