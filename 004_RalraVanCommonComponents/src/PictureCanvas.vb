''' <summary>
''' Picture editor to sign on: dragging with the left mouse button draws a line on a white canvas of the control's
''' size. Clear starts a new canvas; GetAssinatura gives the drawing.
''' </summary>
Public Class PictureCanvas
    Inherits DevExpress.XtraEditors.PictureEdit

    Private tela As Bitmap
    Private ultimoPonto As Point?

    Public Sub New()
        MyBase.New()
        Liga(Me)
        For Each filho As Control In Controls
            Liga(filho)
        Next
        AddHandler ControlAdded, Sub(s, e) Liga(e.Control)
    End Sub

    ''' <summary>The picture may be shown by a child control, so its mouse events are followed too.</summary>
    Private Sub Liga(controlo As Control)
        AddHandler controlo.MouseDown, Sub(s, e) If e.Button = MouseButtons.Left Then ultimoPonto = e.Location
        AddHandler controlo.MouseMove, AddressOf Desenha
        AddHandler controlo.MouseUp, Sub(s, e) ultimoPonto = Nothing
    End Sub

    Private Sub Desenha(sender As Object, e As MouseEventArgs)
        If Not ultimoPonto.HasValue OrElse e.Button <> MouseButtons.Left Then Exit Sub
        If tela Is Nothing Then Clear()
        Using g = Graphics.FromImage(tela), caneta As New Pen(Color.Black, 2)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.DrawLine(caneta, ultimoPonto.Value, e.Location)
        End Using
        ultimoPonto = e.Location
        Image = tela
        For Each filho As Control In Controls
            filho.Invalidate()
        Next
        Invalidate()
    End Sub

    ''' <summary>A new, white canvas of the control's size.</summary>
    Public Sub Clear()
        tela = New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
        Using g = Graphics.FromImage(tela)
            g.Clear(Color.White)
        End Using
        Image = tela
    End Sub

    ''' <summary>A copy of the canvas; Nothing before the first stroke or Clear.</summary>
    Public Function GetAssinatura() As Image
        If tela Is Nothing Then Return Nothing
        Return CType(tela.Clone(), Image)
    End Function

End Class
