<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAcerca
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAcerca))
        Me.ListBoxControl1 = New DevExpress.XtraEditors.ListBoxControl()
        Me.lblPartnershipCert = New DevExpress.XtraEditors.LabelControl()
        Me.lblNomeClienteVal = New DevExpress.XtraEditors.LabelControl()
        Me.lblVersionNr = New DevExpress.XtraEditors.LabelControl()
        Me.lblNomeCliente = New DevExpress.XtraEditors.LabelControl()
        Me.lblAssemblyVersion = New DevExpress.XtraEditors.LabelControl()
        Me.lblASOFT = New DevExpress.XtraEditors.LabelControl()
        Me.picAppLogo = New System.Windows.Forms.PictureBox()
        Me.txtLogoLanletia = New System.Windows.Forms.PictureBox()
        CType(Me.ListBoxControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picAppLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLogoLanletia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ListBoxControl1
        '
        Me.ListBoxControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        resources.ApplyResources(Me.ListBoxControl1, "ListBoxControl1")
        Me.ListBoxControl1.Name = "ListBoxControl1"
        Me.ListBoxControl1.SelectionMode = System.Windows.Forms.SelectionMode.None
        '
        'lblPartnershipCert
        '
        Me.lblPartnershipCert.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblPartnershipCert.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblPartnershipCert, "lblPartnershipCert")
        Me.lblPartnershipCert.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblPartnershipCert.Name = "lblPartnershipCert"
        '
        'lblNomeClienteVal
        '
        Me.lblNomeClienteVal.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblNomeClienteVal.Appearance.Options.UseForeColor = True
        Me.lblNomeClienteVal.Appearance.Options.UseTextOptions = True
        Me.lblNomeClienteVal.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        resources.ApplyResources(Me.lblNomeClienteVal, "lblNomeClienteVal")
        Me.lblNomeClienteVal.Name = "lblNomeClienteVal"
        '
        'lblVersionNr
        '
        Me.lblVersionNr.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblVersionNr.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblVersionNr, "lblVersionNr")
        Me.lblVersionNr.Name = "lblVersionNr"
        '
        'lblNomeCliente
        '
        Me.lblNomeCliente.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblNomeCliente.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblNomeCliente, "lblNomeCliente")
        Me.lblNomeCliente.Name = "lblNomeCliente"
        '
        'lblAssemblyVersion
        '
        Me.lblAssemblyVersion.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblAssemblyVersion.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblAssemblyVersion, "lblAssemblyVersion")
        Me.lblAssemblyVersion.Name = "lblAssemblyVersion"
        '
        'lblASOFT
        '
        Me.lblASOFT.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblASOFT.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblASOFT, "lblASOFT")
        Me.lblASOFT.Name = "lblASOFT"
        '
        'picAppLogo
        '
        Me.picAppLogo.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picAppLogo, "picAppLogo")
        Me.picAppLogo.Name = "picAppLogo"
        Me.picAppLogo.TabStop = False
        '
        'txtLogoLanletia
        '
        Me.txtLogoLanletia.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.txtLogoLanletia, "txtLogoLanletia")
        Me.txtLogoLanletia.Name = "txtLogoLanletia"
        Me.txtLogoLanletia.TabStop = False
        '
        'frmAcerca
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtLogoLanletia)
        Me.Controls.Add(Me.picAppLogo)
        Me.Controls.Add(Me.lblASOFT)
        Me.Controls.Add(Me.lblPartnershipCert)
        Me.Controls.Add(Me.lblNomeClienteVal)
        Me.Controls.Add(Me.lblVersionNr)
        Me.Controls.Add(Me.lblNomeCliente)
        Me.Controls.Add(Me.lblAssemblyVersion)
        Me.Controls.Add(Me.ListBoxControl1)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmAcerca"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        CType(Me.ListBoxControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picAppLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLogoLanletia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ListBoxControl1 As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents lblPartnershipCert As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblNomeClienteVal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblVersionNr As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblNomeCliente As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblAssemblyVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblASOFT As DevExpress.XtraEditors.LabelControl
    Friend WithEvents picAppLogo As System.Windows.Forms.PictureBox
    Friend WithEvents txtLogoLanletia As System.Windows.Forms.PictureBox
End Class
