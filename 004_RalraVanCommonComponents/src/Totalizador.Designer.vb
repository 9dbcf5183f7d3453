<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Totalizador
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Totalizador))
        Me.LabelText = New DevExpress.XtraEditors.LabelControl()
        Me.LabelCount = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.BehaviorManager1 = New DevExpress.Utils.Behaviors.BehaviorManager(Me.components)
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelText
        '
        Me.LabelText.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelText.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelText.Appearance.BorderColor = System.Drawing.Color.Transparent
        Me.LabelText.Appearance.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelText.Appearance.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LabelText.Appearance.Options.UseBackColor = True
        Me.LabelText.Appearance.Options.UseBorderColor = True
        Me.LabelText.Appearance.Options.UseFont = True
        Me.LabelText.Appearance.Options.UseForeColor = True
        Me.LabelText.AutoEllipsis = True
        Me.LabelText.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.LabelText.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelText.Location = New System.Drawing.Point(3, 55)
        Me.LabelText.Name = "LabelText"
        Me.LabelText.Size = New System.Drawing.Size(98, 15)
        Me.LabelText.TabIndex = 113
        Me.LabelText.Text = "Label Totalizador"
        '
        'LabelCount
        '
        Me.LabelCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelCount.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelCount.Appearance.Font = New System.Drawing.Font("Tahoma", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCount.Appearance.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LabelCount.Appearance.Options.UseBackColor = True
        Me.LabelCount.Appearance.Options.UseFont = True
        Me.LabelCount.Appearance.Options.UseForeColor = True
        Me.LabelCount.Appearance.Options.UseTextOptions = True
        Me.LabelCount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelCount.AutoEllipsis = True
        Me.LabelCount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelCount.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelCount.Location = New System.Drawing.Point(41, 3)
        Me.LabelCount.Name = "LabelCount"
        Me.LabelCount.Size = New System.Drawing.Size(126, 39)
        Me.LabelCount.TabIndex = 114
        Me.LabelCount.Text = "000"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl1.Appearance.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LabelControl1.Appearance.Options.UseBackColor = True
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Appearance.Options.UseForeColor = True
        Me.LabelControl1.AutoEllipsis = True
        Me.LabelControl1.ImageOptions.Image = CType(resources.GetObject("LabelControl1.ImageOptions.Image"), System.Drawing.Image)
        Me.LabelControl1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelControl1.Location = New System.Drawing.Point(3, 6)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(32, 32)
        Me.LabelControl1.TabIndex = 115
        '
        'Totalizador
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.LabelCount)
        Me.Controls.Add(Me.LabelText)
        Me.Name = "Totalizador"
        Me.Size = New System.Drawing.Size(179, 72)
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelText As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BehaviorManager1 As DevExpress.Utils.Behaviors.BehaviorManager
End Class
