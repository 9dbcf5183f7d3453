' Keeps the form's client area at the constantWidth:constantHeight ratio, which is 1:1 as
' initialised, while the user drags its border. WndProc intercepts WM_SIZING and reads the
' proposed window rectangle. It subtracts chromeWidth and chromeHeight to get the client size,
' then moves one side so the other dimension matches. The changed rectangle is written back before
' the base handler runs.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class FormularioQuadrado
    ' Fields '
    Private constantWidth As Single = 1.0F
    Private constantHeight As Single = 1.0F
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    Private chromeWidth As Integer
    Private chromeHeight As Integer

    ' Methods '
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Maximizing does not go through WM_SIZING, so it is disabled to keep the ratio.
        MaximizeBox = False
    End Sub

    Private Const WM_SIZING As Integer = 532
    ' Constants '
    Private Const WMSZ_LEFT As Integer = 1
    Private Const WMSZ_RIGHT As Integer = 2
    Private Const WMSZ_TOP As Integer = 3
    Private Const WMSZ_BOTTOM As Integer = 6

    Protected Overrides Sub WndProc(ByRef m As Message)
        If (m.Msg = WM_SIZING) Then
            Dim rect As FormularioQuadrado.RECT = DirectCast(Marshal.PtrToStructure(m.LParam, GetType(FormularioQuadrado.RECT)), FormularioQuadrado.RECT)
            Dim larguraCliente As Integer = ((rect.Right - rect.Left) - Me.chromeWidth)
            Dim alturaCliente As Integer = ((rect.Bottom - rect.Top) - Me.chromeHeight)
            ' WParam is the dragged edge or corner. Corners 4 and 7 derive the width from the
            ' height by moving Left. Corners 5 and 8 derive the height from the width by moving
            ' Top or Bottom.
            Select Case m.WParam.ToInt32()
                Case WMSZ_LEFT, WMSZ_RIGHT
                    ' Example with a 1:1 ratio and zero chrome: Top 0, Left 0 and Right 300 give
                    ' Bottom 300.
                    rect.Bottom = (rect.Top + Me.chromeHeight) + CInt((Me.constantHeight * larguraCliente) / Me.constantWidth)
                    Exit Select
                Case WMSZ_TOP, WMSZ_BOTTOM
                    rect.Right = (rect.Left + Me.chromeWidth) + CInt((Me.constantWidth * alturaCliente) / Me.constantHeight)
                    Exit Select
                Case 4, 7
                    rect.Left = (rect.Right - Me.chromeWidth) - CInt((Me.constantWidth * alturaCliente) / Me.constantHeight)
                    Exit Select
                Case 5
                    rect.Top = (rect.Bottom - Me.chromeHeight) - CInt((Me.constantHeight * larguraCliente) / Me.constantWidth)
                    Exit Select
                Case 8
                    rect.Bottom = (rect.Top + Me.chromeHeight) + CInt((Me.constantHeight * larguraCliente) / Me.constantWidth)
                    Exit Select
            End Select
            Marshal.StructureToPtr(rect, m.LParam, True)
        End If
        MyBase.WndProc(m)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

End Class
