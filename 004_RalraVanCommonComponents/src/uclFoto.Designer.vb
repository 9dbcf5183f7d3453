<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uclFoto
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uclFoto))
      Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
      Me.btnAdd = New Infragistics.Win.Misc.UltraButton
      Me.btnDel = New Infragistics.Win.Misc.UltraButton
      Me.btnZoom = New Infragistics.Win.Misc.UltraButton
      Me.picFoto = New Infragistics.Win.UltraWinEditors.UltraPictureBox
      Me.SuspendLayout()
      '
      'OpenFileDialog1
      '
      Me.OpenFileDialog1.FileName = "OpenFileDialog1"
      '
      'btnAdd
      '
      resources.ApplyResources(Me.btnAdd, "btnAdd")
      Appearance1.FontData.BoldAsString = resources.GetString("resource.BoldAsString")
      Appearance1.FontData.ItalicAsString = resources.GetString("resource.ItalicAsString")
      Appearance1.FontData.Name = resources.GetString("resource.Name")
      Appearance1.FontData.SizeInPoints = CType(resources.GetObject("resource.SizeInPoints"), Single)
      Appearance1.ImageBackground = CType(resources.GetObject("Appearance1.ImageBackground"), System.Drawing.Image)
      Appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
      Appearance1.ImageVAlign = Infragistics.Win.VAlign.Middle
      Me.btnAdd.Appearance = Appearance1
      Me.btnAdd.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2003Button
      Me.btnAdd.ImageSize = New System.Drawing.Size(32, 30)
      Me.btnAdd.Name = "btnAdd"
      Me.btnAdd.ShowFocusRect = False
      Me.btnAdd.ShowOutline = False
      Me.btnAdd.UseAppStyling = False
      Me.btnAdd.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'btnDel
      '
      resources.ApplyResources(Me.btnDel, "btnDel")
      Appearance2.FontData.BoldAsString = resources.GetString("resource.BoldAsString1")
      Appearance2.FontData.ItalicAsString = resources.GetString("resource.ItalicAsString1")
      Appearance2.FontData.Name = resources.GetString("resource.Name1")
      Appearance2.FontData.SizeInPoints = CType(resources.GetObject("resource.SizeInPoints1"), Single)
      Appearance2.ImageBackground = CType(resources.GetObject("Appearance2.ImageBackground"), System.Drawing.Image)
      Appearance2.ImageHAlign = Infragistics.Win.HAlign.Center
      Appearance2.ImageVAlign = Infragistics.Win.VAlign.Middle
      Me.btnDel.Appearance = Appearance2
      Me.btnDel.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2003Button
      Me.btnDel.ImageSize = New System.Drawing.Size(32, 30)
      Me.btnDel.Name = "btnDel"
      Me.btnDel.ShowFocusRect = False
      Me.btnDel.ShowOutline = False
      Me.btnDel.UseAppStyling = False
      Me.btnDel.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'btnZoom
      '
      resources.ApplyResources(Me.btnZoom, "btnZoom")
      Appearance3.FontData.BoldAsString = resources.GetString("resource.BoldAsString2")
      Appearance3.FontData.ItalicAsString = resources.GetString("resource.ItalicAsString2")
      Appearance3.FontData.Name = resources.GetString("resource.Name2")
      Appearance3.FontData.SizeInPoints = CType(resources.GetObject("resource.SizeInPoints2"), Single)
      Appearance3.ImageBackground = CType(resources.GetObject("Appearance3.ImageBackground"), System.Drawing.Image)
      Appearance3.ImageHAlign = Infragistics.Win.HAlign.Center
      Appearance3.ImageVAlign = Infragistics.Win.VAlign.Middle
      Me.btnZoom.Appearance = Appearance3
      Me.btnZoom.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2003Button
      Me.btnZoom.ImageSize = New System.Drawing.Size(32, 30)
      Me.btnZoom.Name = "btnZoom"
      Me.btnZoom.ShowFocusRect = False
      Me.btnZoom.ShowOutline = False
      Me.btnZoom.UseAppStyling = False
      Me.btnZoom.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'picFoto
      '
      resources.ApplyResources(Me.picFoto, "picFoto")
      Appearance4.BackColor = System.Drawing.Color.White
      Appearance4.BorderColor = System.Drawing.Color.Black
      Appearance4.BorderColor2 = System.Drawing.Color.Black
      Me.picFoto.Appearance = Appearance4
      Me.picFoto.BackColor = System.Drawing.Color.White
      Me.picFoto.BorderShadowColor = System.Drawing.Color.Empty
      Me.picFoto.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted
      Me.picFoto.Name = "picFoto"
      '
      'uclFoto
      '
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
      Me.BackColor = System.Drawing.Color.Transparent
      Me.Controls.Add(Me.btnDel)
      Me.Controls.Add(Me.btnZoom)
      Me.Controls.Add(Me.picFoto)
      Me.Controls.Add(Me.btnAdd)
      Me.ForeColor = System.Drawing.Color.White
      Me.Name = "uclFoto"
      resources.ApplyResources(Me, "$this")
      Me.ResumeLayout(False)

  End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnAdd As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnDel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnZoom As Infragistics.Win.Misc.UltraButton
    Friend WithEvents picFoto As Infragistics.Win.UltraWinEditors.UltraPictureBox

End Class
