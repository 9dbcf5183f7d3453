Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.Utils.Drawing

''' <summary>
''' Interface to implement shapes, line, rectangular, ellipse and shapeheader.
''' </summary>
Public Interface IDrawShapes
    ''' <summary>
    ''' Gets or sets the shape outline color.
    ''' </summary>
    Property ForeColor As Color
    ''' <summary>
    ''' Gets or sets the width of the shape outline.
    ''' </summary>
    Property BorderWidth As Single

    ''' <summary>
    ''' Defines an start point of the shape.
    ''' </summary>
    Sub StartDrawing(ByVal location As Point)
    ''' <summary>
    ''' Defines an end point of the shape.
    ''' </summary>
    Sub EndDrawing(ByVal location As Point)
    ''' <summary>
    ''' Draws the shape.
    ''' </summary>
    ''' <param name="graphics">The surface on which the shape is drawn.</param>
    Sub Draw(ByVal graphics As Graphics)
End Interface
