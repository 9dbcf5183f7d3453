<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdditionalFieldsForm
    Inherits APopUpForm

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdditionalFieldsForm))
        Me.txtExtensibility = New RalraVan.CommonComponents.Extensibility.Extensibility()
        Me.btnSaveCancel = New RalraVan.CommonComponents.OkCancelOperation()
        Me.SuspendLayout()
        '
        'txtExtensibility
        '
        Me.txtExtensibility.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExtensibility.Location = New System.Drawing.Point(2, 2)
        Me.txtExtensibility.Name = "txtExtensibility"
        Me.txtExtensibility.ReadOnly = False
        Me.txtExtensibility.Size = New System.Drawing.Size(796, 413)
        Me.txtExtensibility.TabIndex = 0
        '
        'btnSaveCancel
        '
        Me.btnSaveCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveCancel.BackColor = System.Drawing.Color.Transparent
        Me.btnSaveCancel.CancelIcon = CType(resources.GetObject("btnSaveCancel.CancelIcon"), System.Drawing.Image)
        Me.btnSaveCancel.CancelText = "Cancelar"
        Me.btnSaveCancel.ConfirmOnCancel = True
        Me.btnSaveCancel.HasCalcelButton = True
        Me.btnSaveCancel.HasSaveButton = True
        Me.btnSaveCancel.Location = New System.Drawing.Point(626, 420)
        Me.btnSaveCancel.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Edit
        Me.btnSaveCancel.Name = "btnSaveCancel"
        Me.btnSaveCancel.SaveIcon = CType(resources.GetObject("btnSaveCancel.SaveIcon"), System.Drawing.Image)
        Me.btnSaveCancel.SaveText = "OK"
        Me.btnSaveCancel.Size = New System.Drawing.Size(171, 27)
        Me.btnSaveCancel.TabIndex = 1
        '
        'AdditionalFieldsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.btnSaveCancel)
        Me.Controls.Add(Me.txtExtensibility)
        Me.IconOptions.ShowIcon = False
        Me.Name = "AdditionalFieldsForm"
        Me.Text = "AdditionalFieldsForm"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents txtExtensibility As Extensibility.Extensibility
    Friend WithEvents btnSaveCancel As OkCancelOperation
End Class
