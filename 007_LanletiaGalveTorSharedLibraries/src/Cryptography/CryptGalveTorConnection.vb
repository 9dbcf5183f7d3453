Imports Microsoft.Practices.EnterpriseLibrary.Security.Cryptography
Imports System.Web
Imports System.IO
Imports System.Text

Namespace Cryptography
Public Class CryptGalveTorConnection

    ''' <summary>
    ''' Plain key text that CreateKeys protects and writes to the key file before each operation.
    ''' </summary>
    Const key As String = "CHAVE_PLACEHOLDER"

    ''' <summary>
    ''' Shared lock because every instance writes and deletes the same per-process key file, so
    ''' encrypt and decrypt calls run one at a time.
    ''' </summary>
    Private Shared ReadOnly keyFileLock As New Object()

    Private Sub CreateKeys()

        Dim ProtectedKeysFileName As String
        ' The file name is only the process id under the application base directory, so it is the
        ' same for every instance in the process.
        ProtectedKeysFileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Process.GetCurrentProcess().Id)

        'Verificar se ficheiro existe, se existir apaga-o
        If File.Exists(ProtectedKeysFileName) Then
            File.Delete(ProtectedKeysFileName)
        End If

        Dim protectedKey As ProtectedKey
        ' The key is wrapped with Windows data protection for the current user before KeyManager
        ' writes it to the file.
        protectedKey = ProtectedKey.CreateFromPlaintextKey(Encoding.UTF8.GetBytes(key), System.Security.Cryptography.DataProtectionScope.CurrentUser)

        Using fs As New FileStream(ProtectedKeysFileName, FileMode.Create)
            KeyManager.Write(fs, protectedKey)
        End Using

    End Sub

    Public Function Encripta(texto As Object) As String

        SyncLock keyFileLock
            Try
                CreateKeys()
                ' "RC2CryptoServiceProvider" names the symmetric provider instance that the
                ' Cryptographer resolves from configuration.
                Encripta = Cryptographer.EncryptSymmetric("RC2CryptoServiceProvider", texto)
            Finally
                ' Deleting in Finally means the key file exists only while the lock is held, even
                ' when encryption throws.
                RemoveCryptKeyFile()
            End Try
        End SyncLock

    End Function

    Public Function DesEncripta(texto As Object) As String

        ' Unlike Encripta, any failure here is logged through BError and returned as "§" instead
        ' of thrown, so callers must test for that value.
        Try

            SyncLock keyFileLock
                Try
                    CreateKeys()
                    DesEncripta = Cryptographer.DecryptSymmetric("RC2CryptoServiceProvider", texto)
                Finally
                    RemoveCryptKeyFile()
                End Try
            End SyncLock

        Catch ex As Exception
            BError.LogSystemError(ex)
            Return "§"
        End Try

    End Function

    ' Remover o ficheiro de configuração que contém as chaves
    Private Sub RemoveCryptKeyFile()
        Dim strFilePath As String
        strFilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Process.GetCurrentProcess().Id)

        'Verificar se ficheiro existe, se existir apaga-o
        If File.Exists(strFilePath) Then
            File.Delete(strFilePath)
        End If

    End Sub

End Class
End Namespace
