<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAcercaEvreDex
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAcercaEvreDex))
        Me.lblPartnershipCert = New DevExpress.XtraEditors.LabelControl()
        Me.lblNomeClienteVal = New DevExpress.XtraEditors.LabelControl()
        Me.lblVersionNr = New DevExpress.XtraEditors.LabelControl()
        Me.lblNomeCliente = New DevExpress.XtraEditors.LabelControl()
        Me.lblAssemblyVersion = New DevExpress.XtraEditors.LabelControl()
        Me.lblASOFT = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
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
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = CType(resources.GetObject("LabelControl1.Appearance.Font"), System.Drawing.Font)
        Me.LabelControl1.Appearance.ForeColor = System.Drawing.Color.Black
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Appearance.Options.UseForeColor = True
        Me.LabelControl1.Appearance.Options.UseTextOptions = True
        Me.LabelControl1.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.LabelControl1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        resources.ApplyResources(Me.LabelControl1, "LabelControl1")
        Me.LabelControl1.Name = "LabelControl1"
        '
        'frmAcercaEvreDex
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.lblASOFT)
        Me.Controls.Add(Me.lblPartnershipCert)
        Me.Controls.Add(Me.lblNomeClienteVal)
        Me.Controls.Add(Me.lblVersionNr)
        Me.Controls.Add(Me.lblNomeCliente)
        Me.Controls.Add(Me.lblAssemblyVersion)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmAcercaEvreDex"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblPartnershipCert As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblNomeClienteVal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblVersionNr As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblNomeCliente As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblAssemblyVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblASOFT As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
End Class
