' Looks up an icon image by name. A PNG on disk beside the running assembly takes priority, and an
' embedded resource is the fallback. Each enum member's name is the key for both the file and the
' resource. enumIcons repeats the document icons and adds UserWaiting and Link. Both GetIcon
' overloads run the same steps and differ only in the enum they accept.
Imports System.IO
Imports System.Reflection

Public Class IconManager

    Public Enum enumDocIcons
        NewDoc
        DocAdd
        DocCertif
        DocCheckedOut
        DocCheckIn
        DocDelete
        DocDownload
        DocEdit
        DocExchange
        DocFind
        DocForbidden
        DocInfo
        DocNew
        DocUndo
        DocWaiting
    End Enum

    Public Enum enumIcons
        NewDoc
        DocAdd
        DocCertif
        DocCheckedOut
        DocCheckIn
        DocDelete
        DocDownload
        DocEdit
        DocExchange
        DocFind
        DocForbidden
        DocInfo
        DocNew
        DocUndo
        DocWaiting
        UserWaiting
        Link
    End Enum

    Public Shared Function GetIcon(ByVal TipoIcon As enumDocIcons) As Image
        Try
            ' The enum name becomes the file name, so DocEdit resolves to Icons\DocEdit.png in the
            ' assembly's folder, and a loose file there overrides the built-in resource.
            Dim sPath As String = Path.Combine(New FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName, "Icons", TipoIcon.ToString & ".png")

            If File.Exists(sPath) Then
                Return Image.FromFile(sPath)
            Else
                ' ResourceManager.GetObject returns Nothing when no resource has that name, so an
                ' unknown icon yields Nothing here rather than the Empty image.
                Return My.Resources.ResourceManager.GetObject(TipoIcon.ToString)
            End If

        Catch ex As System.Exception
            ' Any failure, such as an unreadable or invalid PNG file, falls back to the Empty
            ' resource image.
            Return My.Resources.Empty
        End Try
    End Function

    Public Shared Function GetIcon(ByVal TipoIcon As enumIcons) As Image
        Try
            Dim sPath As String = Path.Combine(New FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName, "Icons", TipoIcon.ToString & ".png")

            If File.Exists(sPath) Then
                Return Image.FromFile(sPath)
            Else
                Return My.Resources.ResourceManager.GetObject(TipoIcon.ToString)
            End If
        Catch ex As System.Exception
            Return My.Resources.Empty
        End Try
    End Function
End Class
