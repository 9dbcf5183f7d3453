<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MyTemplateEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MyTemplateEditor))
        Me.Layout = New System.Windows.Forms.TableLayoutPanel()
        Me.editor = New RalraVan.CommonComponents.MyRichTextEditor()
        Me.Tree = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.Layout.SuspendLayout()
        CType(Me.Tree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Layout
        '
        Me.Layout.ColumnCount = 2
        Me.Layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.Layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 85.0!))
        Me.Layout.Controls.Add(Me.editor, 1, 0)
        Me.Layout.Controls.Add(Me.Tree, 0, 0)
        Me.Layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Layout.Location = New System.Drawing.Point(0, 0)
        Me.Layout.Name = "Layout"
        Me.Layout.RowCount = 1
        Me.Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Layout.Size = New System.Drawing.Size(784, 357)
        Me.Layout.TabIndex = 0
        '
        'editor
        '
        Me.editor.Cursor = System.Windows.Forms.Cursors.Help
        Me.editor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.editor.HideToolbarOnLeavecontrol = True
        Me.editor.HtmlText = resources.GetString("editor.HtmlText")
        Me.editor.Location = New System.Drawing.Point(120, 3)
        Me.editor.Name = "editor"
        Me.editor.RtfText = resources.GetString("editor.RtfText")
        Me.editor.Size = New System.Drawing.Size(661, 351)
        Me.editor.TabIndex = 1
        Me.editor.ToolbarVisible = True
        '
        'Tree
        '
        Me.Tree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tree.Location = New System.Drawing.Point(3, 3)
        Me.Tree.Name = "Tree"
        Me.Tree.Size = New System.Drawing.Size(111, 351)
        Me.Tree.TabIndex = 2
        '
        'MyTemplateEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Layout)
        Me.Name = "MyTemplateEditor"
        Me.Size = New System.Drawing.Size(784, 357)
        Me.Layout.ResumeLayout(False)
        CType(Me.Tree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Layout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents editor As MyRichTextEditor = New MyRichTextEditor()
    Friend WithEvents Tree As Infragistics.Win.UltraWinTree.UltraTree

End Class
