<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdministrationCheck
    Inherits DevExpress.XtraEditors.XtraUserControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdministrationCheck))
        Me.txtPin = New DevExpress.XtraEditors.TextEdit
        CType(Me.txtPin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtPin
        '
        resources.ApplyResources(Me.txtPin, "txtPin")
        Me.txtPin.Name = "txtPin"
        Me.txtPin.Properties.AdvancedModeOptions.Label = resources.GetString("txtPin.Properties.AdvancedModeOptions.Label")
        Me.txtPin.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.True
        '
        'AdministrationCheck
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtPin)
        Me.Name = "AdministrationCheck"
        CType(Me.txtPin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtPin As DevExpress.XtraEditors.TextEdit
End Class
