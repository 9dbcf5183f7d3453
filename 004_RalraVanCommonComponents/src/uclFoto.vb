' A user control that holds one photo as a full-size image plus a 128x128 thumbnail, shows it in
' picFoto, and converts both to and from byte arrays for storage. Images arrive through the Add
' button's file dialog, the image properties or the byte properties, and Limpar clears all of
' them. Zoom, picture hover and popup click all work through the nfrm field, which holds at most
' one borderless popup showing the full-size image. The close paths dispose that popup and reset
' nfrm to Nothing so the next request builds a fresh one. Estado switches the buttons between
' read-only and editable.
Imports System.IO

Public Class uclFoto

    Private _ConString As String
    Private _MdiParent As Object

    Private nfrm As Form
    Public WriteOnly Property MdiParent() As Object
        Set(ByVal value As Object)
            _MdiParent = value
        End Set
    End Property

    ''' <summary>
    ''' True whenever a full-size image is set; a thumbnail on its own does not count.
    ''' </summary>
    Public ReadOnly Property HasImage()
        Get
            If _FotoFullSize Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private _FotoFullSize As Image
    Public Property FotoFullSize() As Image
        Get
            Return _FotoFullSize
        End Get

        Set(ByVal Value As Image)
            ' Setting through this property also refreshes the displayed picture, which writing
            ' the field or the thumbnail does not.
            _FotoFullSize = Value
            picFoto.Image = _FotoFullSize
        End Set
    End Property

    Private _FotoThumb As Image
    Public Property FotoThumb() As Image
        Get
            Return _FotoThumb
        End Get

        Set(ByVal value As Image)
            _FotoThumb = value
        End Set
    End Property

    Public Property FotoFullSize_Bytes() As Byte()
        ' Ignore errors and return a Nothing value if the Image property cannot be serialized.
        Get
            Try
                ' Type 0 re-encodes the full image in its own RawFormat, so a photo loaded from a
                ' JPEG file comes back as JPEG bytes.
                Return imageToByteArray(_FotoFullSize, 0)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get

        Set(ByVal value As Byte())
            ' Ignore errors and return a Nothing value if the Image property cannot be serialized.
            Try
                ' Goes through FotoFullSize so picFoto shows the decoded image; undecodable bytes
                ' clear the picture instead.
                FotoFullSize = byteArrayToImage(value)
            Catch ex As Exception
                FotoFullSize = Nothing
            End Try
        End Set
    End Property

    Public Property FotoThumb_Bytes() As Byte()
        ' Ignore errors and return a Nothing value if the Image property cannot be serialized.
        Get
            Try
                ' These bytes are generated from the full-size image as a 128x128 PNG rather than
                ' read from _FotoThumb, so they are Nothing when no full-size image is set even if
                ' FotoThumb holds one.
                Return imageToByteArray(_FotoFullSize, 1)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get

        Set(ByVal value As Byte())
            ' Ignore errors and return a Nothing value if the Image property cannot be serialized.
            Try
                ' Only the thumbnail field changes; the full-size image and the displayed picture
                ' stay as they are.
                FotoThumb = byteArrayToImage(value)
            Catch ex As Exception
                FotoThumb = Nothing
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The MemoryStream is left undisposed because an Image made by Image.FromStream needs its
    ''' source stream for as long as the image is used. Invalid data throws here, which the byte
    ''' setters catch.
    ''' </summary>
    Private Function byteArrayToImage(ByVal byteArrayIn As Byte()) As Image
        If byteArrayIn Is Nothing Then 'If there is nothing, return nothing.
            Return Nothing
        End If

        ' Put the byte array into a stream and rewind it to the beginning.
        Dim ms As New MemoryStream(byteArrayIn)

        ' Build and return an Image from the stream.
        Return Image.FromStream(ms)
    End Function

    ''' <summary>
    ''' imgType 0 saves the image unchanged; any other value saves a thumbnail. Errors while saving
    ''' are swallowed, so the caller gets whatever bytes were written, possibly an empty array,
    ''' instead of an exception.
    ''' </summary>
    Private Function imageToByteArray(ByVal img As Image, ByVal imgType As Integer) As Byte()
        Using ms As New MemoryStream()
            Try
                If img Is Nothing OrElse img Is DBNull.Value Then
                    Return Nothing
                End If

                ' Get an image format, then prepare a conversion buffer.
                If imgType = 0 Then
                    img.Save(ms, img.RawFormat)
                Else
                    ' GetThumbnailImage scales to exactly 128x128, so a 640x480 photo is squeezed
                    ' into a square rather than keeping its proportions.
                    Using thumb As Image = img.GetThumbnailImage(128, 128, Nothing, Nothing)
                        thumb.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                    End Using
                End If
            Catch exc As Exception
            End Try
            ' Return the buffered byte array.
            ms.Close()

            ' MemoryStream.ToArray still returns the buffered bytes after Close.
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Clears the images only; an open zoom popup stays on screen.
    ''' </summary>
    Public Sub Limpar()
        _FotoThumb = Nothing
        _FotoFullSize = Nothing
        picFoto.Image = Nothing
    End Sub

    ''' <summary>
    ''' "RO" hides and disables Add and Delete, and "RW" shows and enables them. Any other value
    ''' leaves the buttons as they were, and Zoom is available in both modes.
    ''' </summary>
    Public Sub Estado(ByVal pEstado As String)
        Select Case pEstado
            Case "RO"
                btnAdd.Enabled = False
                btnDel.Enabled = False
                btnDel.Visible = False
                btnAdd.Visible = False

            Case "RW"
                btnAdd.Enabled = True
                btnDel.Enabled = True
                btnDel.Visible = True
                btnAdd.Visible = True
        End Select
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        OpenFileDialog1.Filter = "Images (*.PNG;*.JPG;*.BMP;*.GIF)|*.PNG;*.BMP;*.JPG;*.GIF|All files (*.*)|*.*"
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.Title = "Foto"

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Multiselect is off, so this loop runs once, for the single chosen file.
            For Each FileName As String In OpenFileDialog1.FileNames
                Try
                    ' If loading fails, the earlier image and thumbnail stay in place because the
                    ' assignments that follow never run.
                    _FotoFullSize = Image.FromFile(FileName)
                    _FotoThumb = FotoFullSize.GetThumbnailImage(128, 128, Nothing, Nothing)
                    picFoto.Image = _FotoFullSize

                Catch ees As Security.SecurityException
                    ' The user lacks appropriate permissions to read files, discover paths, etc.
                    MessageBox.Show("Security error. Please contact your administrator for details." & vbLf & vbLf & _
                                    "Error message: " & ees.Message & vbLf & vbLf & _
                                    "Details (send to Support):" & vbLf & vbLf & ees.StackTrace)

                Catch ex As Exception
                    ' Could not load the image - probably related to Windows file system permissions.
                    MessageBox.Show("Cannot display the image: " & IO.Path.GetFileName(FileName) _
                        & ". You may not have permission to read the file, or " & _
                        "it may be corrupt." & vbLf & vbLf & "Reported error: " & ex.Message)
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Acts as a toggle: it closes an open popup, and otherwise opens one only when there is a
    ''' full-size image to show.
    ''' </summary>
    Private Sub btnZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoom.Click
        If Not nfrm Is Nothing Then
            nfrm.Close()
            nfrm.Dispose()

            nfrm = Nothing
        Else
            If Not _FotoFullSize Is Nothing Then
                DisplayFullImage(_FotoFullSize)
            End If
        End If
    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        Limpar()
    End Sub

    Public Function DisplayFullImage(ByVal img As System.Drawing.Image)
        ' The earlier popup is closed before nfrm is pointed at the new form, so only one popup is
        ' tracked at a time.
        If Not nfrm Is Nothing Then
            nfrm.Close()
        End If

        nfrm = New System.Windows.Forms.Form

        nfrm.AutoScaleDimensions = New System.Drawing.SizeF(img.Width, img.Height)
        nfrm.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        nfrm.Name = "Foto"

        ' The client area matches the image in pixels, so an 800x600 photo gives an 800x600
        ' borderless window centred on screen. AutoScaleMode None keeps it from being rescaled.
        nfrm.ClientSize = New System.Drawing.Size(img.Width, img.Height)
        nfrm.ControlBox = False
        nfrm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        nfrm.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        nfrm.BackColor = System.Drawing.Color.White
        nfrm.BackgroundImage = img

        nfrm.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        nfrm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

        ' A click anywhere on the popup closes and disposes it through formPopUp_Close.
        AddHandler nfrm.Click, AddressOf formPopUp_Close

        nfrm.Show()

        ' Always returns True; callers get no signal of failure from the result.
        Return True
    End Function

    Private Sub formPopUp_Close(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not nfrm Is Nothing Then
            nfrm.Close()
            nfrm.Dispose()
            nfrm = Nothing
        End If
    End Sub

    Private Sub picFoto_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not _FotoFullSize Is Nothing Then
            ' Opens a popup only when none exists, so repeated hover events do not stack windows.
            If nfrm Is Nothing Then
                DisplayFullImage(_FotoFullSize)
            End If
        End If
    End Sub

    Private Sub picFoto_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Closes whichever popup is open, including one opened by the Zoom button.
        If Not nfrm Is Nothing Then
            nfrm.Close()
            nfrm.Dispose()
            nfrm = Nothing
        End If
    End Sub
End Class
