Namespace Extensibility
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddGroup
    Inherits RalraVan.CommonComponents.APopUpForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddGroup))
        Me.txtOkCancelOperation = New RalraVan.CommonComponents.OkCancelOperation()
        Me.txtGroup = New RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit()
        Me.txtGroupView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.lblGroup = New DevExpress.XtraEditors.LabelControl()
        CType(Me.txtGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtOkCancelOperation
        '
        resources.ApplyResources(Me.txtOkCancelOperation, "txtOkCancelOperation")
        Me.txtOkCancelOperation.CancelText = "Cancelar"
        Me.txtOkCancelOperation.ConfirmOnCancel = True
        Me.txtOkCancelOperation.HasCalcelButton = True
        Me.txtOkCancelOperation.HasSaveButton = True
        Me.txtOkCancelOperation.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.Edit
        Me.txtOkCancelOperation.Name = "txtOkCancelOperation"
        Me.txtOkCancelOperation.SaveText = "OK"
        '
        'txtGroup
        '
        Me.txtGroup.Atributo = Nothing
        Me.txtGroup.BError = Nothing
        Me.txtGroup.CampoObrigatorio = False
        Me.txtGroup.EmConsulta = False
        Me.txtGroup.EmPesquisa = False
        Me.txtGroup.Entidade = Nothing
        Me.txtGroup.EntradaId = ""
        resources.ApplyResources(Me.txtGroup, "txtGroup")
        Me.txtGroup.ModuleInput = ""
        Me.txtGroup.ModuleLinkAction = CType(0, Short)
        Me.txtGroup.ModuleModuloID = 0
        Me.txtGroup.ModuleName = Nothing
        Me.txtGroup.Name = "txtGroup"
        Me.txtGroup.Pesquisa = False
        Me.txtGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("txtGroup.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.txtGroup.Properties.View = Me.txtGroupView
        Me.txtGroup.State = True
        Me.txtGroup.StConnection = ""
        Me.txtGroup.TipoCampo = RalraVan.CommonComponents.TpCampos.Texto
        Me.txtGroup.UtilizadorId = 0
        Me.txtGroup.ValorDefeito = Nothing
        Me.txtGroup.Value = Nothing
        '
        'txtGroupView
        '
        Me.txtGroupView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.txtGroupView.Name = "txtGroupView"
        Me.txtGroupView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.txtGroupView.OptionsView.ShowGroupPanel = False
        '
        'lblGroup
        '
        resources.ApplyResources(Me.lblGroup, "lblGroup")
        Me.lblGroup.Name = "lblGroup"
        '
        'AddGroup
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lblGroup)
        Me.Controls.Add(Me.txtGroup)
        Me.Controls.Add(Me.txtOkCancelOperation)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AddGroup"
        CType(Me.txtGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtOkCancelOperation As RalraVan.CommonComponents.OkCancelOperation
    Friend WithEvents txtGroup As RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit
    Friend WithEvents txtGroupView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents lblGroup As DevExpress.XtraEditors.LabelControl
End Class
End Namespace
