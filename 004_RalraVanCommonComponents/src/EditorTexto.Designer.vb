<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class EditorTexto
    Inherits APopUpForm

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditorTexto))
        Me.editObservacoes = New RalraVan.CommonComponents.MyRichTextEditor()
        Me.SuspendLayout()
        '
        'editObservacoes
        '
        Me.editObservacoes.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.Simple
        Me.editObservacoes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.editObservacoes.EnterMode = RalraVan.CommonComponents.MyRichTextEditor.enumEnterMode.Enter
        Me.editObservacoes.HideToolbarOnLeavecontrol = True
        Me.editObservacoes.HtmlText = resources.GetString("editObservacoes.HtmlText")
        Me.editObservacoes.Location = New System.Drawing.Point(0, 0)
        Me.editObservacoes.MenuItemList = Nothing
        Me.editObservacoes.Name = "editObservacoes"
        Me.editObservacoes.ReadOnly = False
        Me.editObservacoes.RtfText = resources.GetString("editObservacoes.RtfText")
        Me.editObservacoes.Size = New System.Drawing.Size(594, 358)
        Me.editObservacoes.TabIndex = 101
        Me.editObservacoes.ToolbarVisible = True
        '
        'frmRichTextEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(594, 358)
        Me.Controls.Add(Me.editObservacoes)
        Me.Name = "frmRichTextEditor"
        Me.Text = "Descrição"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents editObservacoes As MyRichTextEditor
End Class
