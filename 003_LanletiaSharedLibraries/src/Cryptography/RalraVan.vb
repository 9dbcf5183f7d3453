Namespace Cryptography

    ''' <summary>
    ''' RalraVan's encryption of short texts behind one entry point: it hands on to RalraVan's CryptDecrypt.
    ''' </summary>
    Public Class RalraVan

        Public Enum WorkType
            Encrypt
            Decrypt
        End Enum

        Public Enum EncType
            mineToPhone
        End Enum

        Public Function SecureData(valor As String, trabalho As WorkType, tipo As EncType) As String
            Dim cripto As New Global.RalraVan.CryptDecrypt()
            Return If(trabalho = WorkType.Encrypt, cripto.Cryptar(valor), cripto.Descryptar(valor))
        End Function

    End Class

End Namespace
