<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PicSignature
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PicSignature))
        Me.PictureCanvas1 = New RalraVan.CommonComponents.PictureCanvas()
        Me.txtOkCancelOperation = New RalraVan.CommonComponents.OkCancelOperation()
        Me.btnLimpar = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.PictureCanvas1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureCanvas1
        '
        Me.PictureCanvas1.Cursor = System.Windows.Forms.Cursors.Cross
        Me.PictureCanvas1.EditValue = CType(resources.GetObject("PictureCanvas1.EditValue"), Object)
        Me.PictureCanvas1.Location = New System.Drawing.Point(12, 12)
        Me.PictureCanvas1.Name = "PictureCanvas1"
        Me.PictureCanvas1.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.PictureCanvas1.Size = New System.Drawing.Size(490, 189)
        Me.PictureCanvas1.TabIndex = 0
        '
        'txtOkCancelOperation
        '
        Me.txtOkCancelOperation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOkCancelOperation.BackColor = System.Drawing.Color.Transparent
        Me.txtOkCancelOperation.CancelIcon = CType(resources.GetObject("txtOkCancelOperation.CancelIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.CancelText = "Cancelar"
        Me.txtOkCancelOperation.ConfirmOnCancel = False
        Me.txtOkCancelOperation.HasCalcelButton = True
        Me.txtOkCancelOperation.HasSaveButton = True
        Me.txtOkCancelOperation.Location = New System.Drawing.Point(331, 217)
        Me.txtOkCancelOperation.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Normal
        Me.txtOkCancelOperation.Name = "txtOkCancelOperation"
        Me.txtOkCancelOperation.SaveIcon = CType(resources.GetObject("txtOkCancelOperation.SaveIcon"), System.Drawing.Image)
        Me.txtOkCancelOperation.SaveText = "Ok"
        Me.txtOkCancelOperation.Size = New System.Drawing.Size(171, 27)
        Me.txtOkCancelOperation.TabIndex = 39
        '
        'btnLimpar
        '
        Me.btnLimpar.ImageOptions.Image = CType(resources.GetObject("btnLimpar.ImageOptions.Image"), System.Drawing.Image)
        Me.btnLimpar.Location = New System.Drawing.Point(12, 217)
        Me.btnLimpar.Name = "btnLimpar"
        Me.btnLimpar.Size = New System.Drawing.Size(105, 27)
        Me.btnLimpar.TabIndex = 40
        Me.btnLimpar.Text = "Limpar"
        '
        'PicSignature
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(514, 256)
        Me.Controls.Add(Me.btnLimpar)
        Me.Controls.Add(Me.txtOkCancelOperation)
        Me.Controls.Add(Me.PictureCanvas1)
        Me.IconOptions.ShowIcon = False
        Me.MaximizeBox = False
        Me.Name = "PicSignature"
        Me.Text = "Assinatura"
        CType(Me.PictureCanvas1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PictureCanvas1 As RalraVan.CommonComponents.PictureCanvas
    Friend WithEvents txtOkCancelOperation As RalraVan.CommonComponents.OkCancelOperation
    Friend WithEvents btnLimpar As DevExpress.XtraEditors.SimpleButton
End Class
