<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MyRating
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MyRating))
        Me.ILStars = New System.Windows.Forms.ImageList(Me.components)
        Me.e5 = New System.Windows.Forms.PictureBox
        Me.e4 = New System.Windows.Forms.PictureBox
        Me.e3 = New System.Windows.Forms.PictureBox
        Me.e2 = New System.Windows.Forms.PictureBox
        Me.e1 = New System.Windows.Forms.PictureBox
        CType(Me.e5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.e4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.e3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.e2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.e1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ILStars
        '
        Me.ILStars.ImageStream = CType(resources.GetObject("ILStars.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ILStars.TransparentColor = System.Drawing.Color.Transparent
        Me.ILStars.Images.SetKeyName(0, "star_grey.png")
        Me.ILStars.Images.SetKeyName(1, "star_yellow.png")
        '
        'e5
        '
        Me.e5.BackgroundImage = CType(resources.GetObject("e5.BackgroundImage"), System.Drawing.Image)
        Me.e5.Location = New System.Drawing.Point(67, -1)
        Me.e5.Name = "e5"
        Me.e5.Size = New System.Drawing.Size(17, 17)
        Me.e5.TabIndex = 14
        Me.e5.TabStop = False
        '
        'e4
        '
        Me.e4.BackgroundImage = CType(resources.GetObject("e4.BackgroundImage"), System.Drawing.Image)
        Me.e4.Location = New System.Drawing.Point(50, -1)
        Me.e4.Name = "e4"
        Me.e4.Size = New System.Drawing.Size(17, 17)
        Me.e4.TabIndex = 13
        Me.e4.TabStop = False
        '
        'e3
        '
        Me.e3.BackgroundImage = CType(resources.GetObject("e3.BackgroundImage"), System.Drawing.Image)
        Me.e3.Location = New System.Drawing.Point(33, -1)
        Me.e3.Name = "e3"
        Me.e3.Size = New System.Drawing.Size(17, 17)
        Me.e3.TabIndex = 12
        Me.e3.TabStop = False
        '
        'e2
        '
        Me.e2.BackgroundImage = CType(resources.GetObject("e2.BackgroundImage"), System.Drawing.Image)
        Me.e2.Location = New System.Drawing.Point(16, -1)
        Me.e2.Name = "e2"
        Me.e2.Size = New System.Drawing.Size(17, 17)
        Me.e2.TabIndex = 11
        Me.e2.TabStop = False
        '
        'e1
        '
        Me.e1.BackgroundImage = CType(resources.GetObject("e1.BackgroundImage"), System.Drawing.Image)
        Me.e1.Location = New System.Drawing.Point(-1, -1)
        Me.e1.Name = "e1"
        Me.e1.Size = New System.Drawing.Size(17, 17)
        Me.e1.TabIndex = 10
        Me.e1.TabStop = False
        '
        'MyRating
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.e5)
        Me.Controls.Add(Me.e4)
        Me.Controls.Add(Me.e3)
        Me.Controls.Add(Me.e2)
        Me.Controls.Add(Me.e1)
        Me.MaximumSize = New System.Drawing.Size(82, 15)
        Me.MinimumSize = New System.Drawing.Size(82, 15)
        Me.Name = "MyRating"
        Me.Size = New System.Drawing.Size(82, 15)
        CType(Me.e5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.e4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.e3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.e2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.e1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ILStars As System.Windows.Forms.ImageList
    Friend WithEvents e5 As System.Windows.Forms.PictureBox
    Friend WithEvents e4 As System.Windows.Forms.PictureBox
    Friend WithEvents e3 As System.Windows.Forms.PictureBox
    Friend WithEvents e2 As System.Windows.Forms.PictureBox
    Friend WithEvents e1 As System.Windows.Forms.PictureBox

End Class
