' Represents a freehand stroke as an ordered list of points and draws it as a connected line in
' the current colour and width. StartDrawing and EndDrawing append to Points, so Points must
' already hold a list before either is called.
Imports System.Drawing.Drawing2D

Public NotInheritable Class Freehand
    Implements IDrawShapes

    Public Property ForeColor() As Color Implements IDrawShapes.ForeColor

    Public Property BorderWidth() As Single Implements IDrawShapes.BorderWidth

    Public Property Points() As IList(Of Point)

    Public Sub New()
        Me.ForeColor = Color.Black
        Me.BorderWidth = 1.0F
    End Sub

    Public Sub StartDrawing(ByVal location As Point) Implements IDrawShapes.StartDrawing
        Me.Points.Add(location)
    End Sub

    Public Sub EndDrawing(ByVal location As Point) Implements IDrawShapes.EndDrawing
        Me.Points.Add(location)
    End Sub

    Public Sub Draw(ByVal graphics As Graphics) Implements IDrawShapes.Draw
        ' At least two points are needed to form a segment; with fewer, or with no list, nothing
        ' is drawn.
        If Me.Points IsNot Nothing AndAlso Me.Points.Count >= 2 Then
            ' Each point is joined to the one before it, so four points give three segments (0-1,
            ' 1-2, 2-3).
            For i As Integer = 1 To Me.Points.Count - 1
                Using pen = New System.Drawing.Pen(Me.ForeColor, Me.BorderWidth)
                    graphics.SmoothingMode = SmoothingMode.HighQuality
                    graphics.DrawLine(pen, Me.Points(i - 1), Me.Points(i))
                End Using
            Next i
        End If
    End Sub
End Class
