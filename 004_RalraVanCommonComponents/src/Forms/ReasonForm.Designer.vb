Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReasonForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReasonForm))
        Me.txtReason = New DevExpress.XtraEditors.MemoEdit()
        Me.txtOkCancelOperation = New Global.RalraVan.CommonComponents.OkCancelOperation()
        CType(Me.txtReason.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtReason
        '
        resources.ApplyResources(Me.txtReason, "txtReason")
        Me.txtReason.Name = "txtReason"
        '
        'txtOkCancelOperation
        '
        resources.ApplyResources(Me.txtOkCancelOperation, "txtOkCancelOperation")
        Me.txtOkCancelOperation.BackColor = System.Drawing.Color.Transparent
        Me.txtOkCancelOperation.CancelText = "Cancelar"
        Me.txtOkCancelOperation.ConfirmOnCancel = True
        Me.txtOkCancelOperation.HasCalcelButton = True
        Me.txtOkCancelOperation.HasSaveButton = True
        Me.txtOkCancelOperation.Mode = CType(0, Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode)
        Me.txtOkCancelOperation.Name = "txtOkCancelOperation"
        Me.txtOkCancelOperation.SaveText = "OK"
        '
        'ReasonForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtOkCancelOperation)
        Me.Controls.Add(Me.txtReason)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ReasonForm"
        CType(Me.txtReason.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtReason As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents txtOkCancelOperation As Global.RalraVan.CommonComponents.OkCancelOperation
End Class
End Namespace
