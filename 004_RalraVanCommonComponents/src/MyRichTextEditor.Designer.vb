<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MyRichTextEditor

    'Descartar substituições para limpar a lista de componentes.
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

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The editor fills the control under its ribbon; the ribbon has one page with the illustrations and styles
    ''' groups that the constructor finds by name.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtEditText = New DevExpress.XtraRichEdit.RichEditControl()
        Me.txtRibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.IllustrationsRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.IllustrationsRibbonPageGroup()
        Me.StylesRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.StylesRibbonPageGroup()
        Me.BehaviorManager1 = New DevExpress.Utils.Behaviors.BehaviorManager(Me.components)
        Me.SpellChecker1 = New DevExpress.XtraSpellChecker.SpellChecker(Me.components)
        Dim paginaInserir As New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.SuspendLayout()
        '
        'IllustrationsRibbonPageGroup1, StylesRibbonPageGroup1
        '
        Me.IllustrationsRibbonPageGroup1.Name = "IllustrationsRibbonPageGroup1"
        Me.StylesRibbonPageGroup1.Name = "StylesRibbonPageGroup1"
        paginaInserir.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.IllustrationsRibbonPageGroup1, Me.StylesRibbonPageGroup1})
        '
        'txtRibbonControl
        '
        Me.txtRibbonControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtRibbonControl.Name = "txtRibbonControl"
        Me.txtRibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {paginaInserir})
        '
        'txtEditText
        '
        Me.txtEditText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEditText.Name = "txtEditText"
        '
        'MyRichTextEditor
        '
        Me.Controls.Add(Me.txtEditText)
        Me.Controls.Add(Me.txtRibbonControl)
        Me.Name = "MyRichTextEditor"
        Me.Size = New System.Drawing.Size(400, 300)
        Me.ResumeLayout(False)
    End Sub

End Class
