<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FindAndReplaceForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FindAndReplaceForm))
        Me.textLocalizar = New DevExpress.XtraEditors.TextEdit()
        Me.textSubstituir = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.buttonReplaceAll = New DevExpress.XtraEditors.SimpleButton()
        Me.buttonReplace = New DevExpress.XtraEditors.SimpleButton()
        Me.buttonFindAll = New DevExpress.XtraEditors.SimpleButton()
        Me.buttonFind = New DevExpress.XtraEditors.SimpleButton()
        Me.checkCaseSensitive = New DevExpress.XtraEditors.CheckEdit()
        Me.checkPalavraCompleta = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.textLocalizar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.textSubstituir.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkCaseSensitive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkPalavraCompleta.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'textLocalizar
        '
        resources.ApplyResources(Me.textLocalizar, "textLocalizar")
        Me.textLocalizar.Name = "textLocalizar"
        '
        'textSubstituir
        '
        resources.ApplyResources(Me.textSubstituir, "textSubstituir")
        Me.textSubstituir.Name = "textSubstituir"
        '
        'LabelControl1
        '
        resources.ApplyResources(Me.LabelControl1, "LabelControl1")
        Me.LabelControl1.Name = "LabelControl1"
        '
        'LabelControl2
        '
        resources.ApplyResources(Me.LabelControl2, "LabelControl2")
        Me.LabelControl2.Name = "LabelControl2"
        '
        'buttonReplaceAll
        '
        resources.ApplyResources(Me.buttonReplaceAll, "buttonReplaceAll")
        Me.buttonReplaceAll.Name = "buttonReplaceAll"
        '
        'buttonReplace
        '
        resources.ApplyResources(Me.buttonReplace, "buttonReplace")
        Me.buttonReplace.Name = "buttonReplace"
        '
        'buttonFindAll
        '
        resources.ApplyResources(Me.buttonFindAll, "buttonFindAll")
        Me.buttonFindAll.Name = "buttonFindAll"
        '
        'buttonFind
        '
        resources.ApplyResources(Me.buttonFind, "buttonFind")
        Me.buttonFind.Name = "buttonFind"
        '
        'checkCaseSensitive
        '
        resources.ApplyResources(Me.checkCaseSensitive, "checkCaseSensitive")
        Me.checkCaseSensitive.Name = "checkCaseSensitive"
        Me.checkCaseSensitive.Properties.Caption = resources.GetString("checkCaseSensitive.Properties.Caption")
        '
        'checkPalavraCompleta
        '
        resources.ApplyResources(Me.checkPalavraCompleta, "checkPalavraCompleta")
        Me.checkPalavraCompleta.Name = "checkPalavraCompleta"
        Me.checkPalavraCompleta.Properties.Caption = resources.GetString("checkPalavraCompleta.Properties.Caption")
        '
        'FindAndReplaceForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.checkPalavraCompleta)
        Me.Controls.Add(Me.checkCaseSensitive)
        Me.Controls.Add(Me.buttonFind)
        Me.Controls.Add(Me.buttonFindAll)
        Me.Controls.Add(Me.buttonReplace)
        Me.Controls.Add(Me.buttonReplaceAll)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.textSubstituir)
        Me.Controls.Add(Me.textLocalizar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FindAndReplaceForm"
        Me.ShowInTaskbar = False
        CType(Me.textLocalizar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.textSubstituir.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkCaseSensitive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkPalavraCompleta.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents textLocalizar As DevExpress.XtraEditors.TextEdit
    Friend WithEvents textSubstituir As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents buttonReplaceAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents buttonReplace As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents buttonFindAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents buttonFind As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents checkCaseSensitive As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents checkPalavraCompleta As DevExpress.XtraEditors.CheckEdit
End Class
