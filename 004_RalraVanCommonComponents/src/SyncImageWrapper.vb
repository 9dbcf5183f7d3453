Imports System.Drawing
Imports System.Runtime.Remoting.Contexts


''' <summary>
''' Thread-safe wrapper for DevExpress ImageResourceCache
''' Image lookups are serialized so that only one thread at a time
''' runs DevExpress image operations.
''' </summary>
<Synchronization()> _
Public Class SyncImageWrapper
    ''' <summary>
    ''' One shared lock for the whole process, so every caller's lookup runs one at a time.
    ''' </summary>
    Private Shared ReadOnly imageLock As New Object()

    ''' <summary>
    ''' Thread-safe method for getting images from ImageResourceCache
    ''' </summary>
    Public Shared Function GetImage(ByVal imagePath As String) As Image
        SyncLock imageLock
            Try
                Return DevExpress.Images.ImageResourceCache.Default.GetImage(imagePath)
            Catch ex As Exception
                ' Log first, then rethrow, so the caller still sees the failure.
                Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(ex)
                Throw ex
            End Try
        End SyncLock
    End Function
End Class
