' Fills a panel showing a label, an icon and a count, setting the background colour and optionally
' the text colour of both labels. Four Initialize overloads cover bitmap or SVG icons, with or
' without a text colour. AtualizaContador later changes only the shown count, so the icon, label
' and colours come from Initialize.
Imports DevExpress.Utils.Svg

Public Class Totalizador

    Public Sub Initialize(ByVal label As String, ByVal icon As Image, ByVal contador As Integer, ByVal corFundo As Color)
        ' The Integer is converted implicitly to its text form, so 42 is shown as "42".
        LabelCount.Text = contador
        LabelText.Text = label
        LabelControl1.ImageOptions.Image = icon
        Me.BackColor = corFundo
    End Sub

    Public Sub Initialize(ByVal label As String, ByVal icon As SvgImage, ByVal contador As Integer, ByVal corFundo As Color)
        LabelCount.Text = contador
        LabelText.Text = label
        LabelControl1.ImageOptions.SvgImage = icon
        Me.BackColor = corFundo
    End Sub

    Public Sub Initialize(ByVal label As String, ByVal icon As Image, ByVal contador As Integer, ByVal corFundo As Color, ByVal corTexto As Color)
        LabelCount.Text = contador
        LabelText.Text = label
        LabelControl1.ImageOptions.Image = icon
        Me.BackColor = corFundo
        ' Both labels get the same colour; the overloads without corTexto leave the label colours
        ' unchanged.
        LabelCount.ForeColor = corTexto
        LabelText.ForeColor = corTexto
    End Sub

    Public Sub Initialize(ByVal label As String, ByVal icon As SvgImage, ByVal contador As Integer, ByVal corFundo As Color, ByVal corTexto As Color)
        LabelCount.Text = contador
        LabelText.Text = label
        LabelControl1.ImageOptions.SvgImage = icon
        Me.BackColor = corFundo
        LabelCount.ForeColor = corTexto
        LabelText.ForeColor = corTexto
    End Sub

    ''' <summary>
    ''' Touches only the count label, so it can be called repeatedly after Initialize.
    ''' </summary>
    Public Sub AtualizaContador(ByVal total As Integer)
        LabelCount.Text = total
    End Sub
End Class
