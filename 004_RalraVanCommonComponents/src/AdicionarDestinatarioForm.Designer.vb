Partial Public Class AdicionarDestinatarioForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents UltraExplorerBarContainerControl1 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarContainerControl
    Friend WithEvents UltraExplorerBarContainerControl2 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarContainerControl
    Friend WithEvents TreeResponsabilidades As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents UltraButton1 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ColabGrid1 As ColabGrid
    Friend WithEvents UltraExplorerBarContainerControl3 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarContainerControl
    Friend WithEvents UltraTree1 As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents TreeUtilizadores As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents UltraExplorerBarContainerControl4 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarContainerControl
    Friend WithEvents TreeSetores As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents EditResp As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EditColaboradores As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EditUtilizadores As DevExpress.XtraEditors.TextEdit
    Friend WithEvents editSec As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UltraExplorerBar1 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ScrollBarLook16 As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook
        Dim ScrollBarLook17 As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook
        Dim ScrollBarLook18 As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook
        Dim Group1 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim Group2 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim Group3 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim Group4 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup
        Dim ScrollBarLook12 As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdicionarDestinatarioForm))
        Me.UltraExplorerBarContainerControl2 = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarContainerControl
        Me.TreeResponsabilidades = New Infragistics.Win.UltraWinTree.UltraTree
        Me.UltraExplorerBarContainerControl1 = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarContainerControl
        Me.ColabGrid1 = New ColabGrid
        Me.UltraExplorerBarContainerControl3 = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarContainerControl
        Me.TreeUtilizadores = New Infragistics.Win.UltraWinTree.UltraTree
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.UltraExplorerBarContainerControl4 = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarContainerControl
        Me.TreeSetores = New Infragistics.Win.UltraWinTree.UltraTree
        Me.UltraExplorerBar1 = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar
        Me.UltraButton1 = New Infragistics.Win.Misc.UltraButton
        Me.UltraTree1 = New Infragistics.Win.UltraWinTree.UltraTree
        Me.EditResp = New DevExpress.XtraEditors.TextEdit
        Me.EditColaboradores = New DevExpress.XtraEditors.TextEdit
        Me.EditUtilizadores = New DevExpress.XtraEditors.TextEdit
        Me.editSec = New DevExpress.XtraEditors.TextEdit
        Me.UltraExplorerBarContainerControl2.SuspendLayout()
        CType(Me.TreeResponsabilidades, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraExplorerBarContainerControl1.SuspendLayout()
        Me.UltraExplorerBarContainerControl3.SuspendLayout()
        CType(Me.TreeUtilizadores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraExplorerBarContainerControl4.SuspendLayout()
        CType(Me.TreeSetores, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraExplorerBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraExplorerBar1.SuspendLayout()
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EditResp.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EditColaboradores.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EditUtilizadores.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.editSec.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraExplorerBarContainerControl2
        '
        Me.UltraExplorerBarContainerControl2.Controls.Add(Me.EditResp)
        Me.UltraExplorerBarContainerControl2.Controls.Add(Me.TreeResponsabilidades)
        resources.ApplyResources(Me.UltraExplorerBarContainerControl2, "UltraExplorerBarContainerControl2")
        Me.UltraExplorerBarContainerControl2.Name = "UltraExplorerBarContainerControl2"
        '
        'TreeResponsabilidades
        '
        resources.ApplyResources(Me.TreeResponsabilidades, "TreeResponsabilidades")
        Me.TreeResponsabilidades.Name = "TreeResponsabilidades"
        ScrollBarLook16.ScrollBarArrowStyle = Infragistics.Win.UltraWinScrollBar.ScrollBarArrowStyle.BothAtRightBottom
        Me.TreeResponsabilidades.ScrollBarLook = ScrollBarLook16
        '
        'UltraExplorerBarContainerControl1
        '
        Me.UltraExplorerBarContainerControl1.Controls.Add(Me.EditColaboradores)
        Me.UltraExplorerBarContainerControl1.Controls.Add(Me.ColabGrid1)
        resources.ApplyResources(Me.UltraExplorerBarContainerControl1, "UltraExplorerBarContainerControl1")
        Me.UltraExplorerBarContainerControl1.Name = "UltraExplorerBarContainerControl1"
        '
        'ColabGrid1
        '
        resources.ApplyResources(Me.ColabGrid1, "ColabGrid1")
        Me.ColabGrid1.estadoCampo = True
        Me.ColabGrid1.ExpandOnMouseOver = False
        Me.ColabGrid1.GridStyle = ColabGrid.enumGridStyle.RegularView
        Me.ColabGrid1.Name = "ColabGrid1"
        Me.ColabGrid1.ShowHeaders = False
        Me.ColabGrid1.StConnection = Nothing
        Me.ColabGrid1.stSQL = ""
        '
        'UltraExplorerBarContainerControl3
        '
        Me.UltraExplorerBarContainerControl3.Controls.Add(Me.EditUtilizadores)
        Me.UltraExplorerBarContainerControl3.Controls.Add(Me.TreeUtilizadores)
        resources.ApplyResources(Me.UltraExplorerBarContainerControl3, "UltraExplorerBarContainerControl3")
        Me.UltraExplorerBarContainerControl3.Name = "UltraExplorerBarContainerControl3"
        '
        'TreeUtilizadores
        '
        resources.ApplyResources(Me.TreeUtilizadores, "TreeUtilizadores")
        Me.TreeUtilizadores.ImageList = Me.ImageList1
        Me.TreeUtilizadores.Name = "TreeUtilizadores"
        ScrollBarLook17.ScrollBarArrowStyle = Infragistics.Win.UltraWinScrollBar.ScrollBarArrowStyle.BothAtRightBottom
        Me.TreeUtilizadores.ScrollBarLook = ScrollBarLook17
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        '
        'UltraExplorerBarContainerControl4
        '
        Me.UltraExplorerBarContainerControl4.Controls.Add(Me.editSec)
        Me.UltraExplorerBarContainerControl4.Controls.Add(Me.TreeSetores)
        resources.ApplyResources(Me.UltraExplorerBarContainerControl4, "UltraExplorerBarContainerControl4")
        Me.UltraExplorerBarContainerControl4.Name = "UltraExplorerBarContainerControl4"
        '
        'TreeSetores
        '
        resources.ApplyResources(Me.TreeSetores, "TreeSetores")
        Me.TreeSetores.ImageList = Me.ImageList1
        Me.TreeSetores.Name = "TreeSetores"
        ScrollBarLook18.ScrollBarArrowStyle = Infragistics.Win.UltraWinScrollBar.ScrollBarArrowStyle.BothAtRightBottom
        Me.TreeSetores.ScrollBarLook = ScrollBarLook18
        '
        'UltraExplorerBar1
        '
        Me.UltraExplorerBar1.AcceptsFocus = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraExplorerBar1.AllowDrop = True
        Me.UltraExplorerBar1.AnimationSpeed = Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Fast
        Me.UltraExplorerBar1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.UltraExplorerBar1.Controls.Add(Me.UltraExplorerBarContainerControl1)
        Me.UltraExplorerBar1.Controls.Add(Me.UltraExplorerBarContainerControl2)
        Me.UltraExplorerBar1.Controls.Add(Me.UltraExplorerBarContainerControl3)
        Me.UltraExplorerBar1.Controls.Add(Me.UltraExplorerBarContainerControl4)
        resources.ApplyResources(Me.UltraExplorerBar1, "UltraExplorerBar1")
        Group1.Container = Me.UltraExplorerBarContainerControl2
        Group1.Key = "grpResp"
        resources.ApplyResources(Group1, "UltraExplorerBarGroup1")
        Group1.ForceApplyResources = ""
        Group2.Container = Me.UltraExplorerBarContainerControl1
        Group2.Key = "grpColab"
        resources.ApplyResources(Group2, "UltraExplorerBarGroup2")
        Group2.ForceApplyResources = ""
        Group3.Container = Me.UltraExplorerBarContainerControl3
        Group3.Key = "grpUtil"
        resources.ApplyResources(Group3, "UltraExplorerBarGroup3")
        Group3.ForceApplyResources = ""
        Group4.Container = Me.UltraExplorerBarContainerControl4
        Group4.Key = "grpSec"
        resources.ApplyResources(Group4, "UltraExplorerBarGroup4")
        Group4.ForceApplyResources = ""
        Me.UltraExplorerBar1.Groups.AddRange(New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup() {Group1, Group2, Group3, Group4})
        Me.UltraExplorerBar1.GroupSettings.AllowDrag = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraExplorerBar1.GroupSettings.Style = Infragistics.Win.UltraWinExplorerBar.GroupStyle.ListView
        Me.UltraExplorerBar1.ItemSettings.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraExplorerBar1.Name = "UltraExplorerBar1"
        Me.UltraExplorerBar1.ShowDefaultContextMenu = False
        Me.UltraExplorerBar1.Style = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle.VisualStudio2005Toolbox
        Me.UltraExplorerBar1.ViewStyle = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarViewStyle.Office2003
        '
        'UltraButton1
        '
        Me.UltraButton1.BackColorInternal = System.Drawing.Color.Transparent
        Me.UltraButton1.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.UltraButton1, "UltraButton1")
        Me.UltraButton1.Name = "UltraButton1"
        '
        'UltraTree1
        '
        resources.ApplyResources(Me.UltraTree1, "UltraTree1")
        Me.UltraTree1.Name = "UltraTree1"
        ScrollBarLook12.ScrollBarArrowStyle = Infragistics.Win.UltraWinScrollBar.ScrollBarArrowStyle.BothAtRightBottom
        Me.UltraTree1.ScrollBarLook = ScrollBarLook12
        '
        'EditResp
        '
        resources.ApplyResources(Me.EditResp, "EditResp")
        Me.EditResp.Name = "EditResp"
        Me.EditResp.BackColor = System.Drawing.Color.White
        Me.EditResp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'EditColaboradores
        '
        resources.ApplyResources(Me.EditColaboradores, "EditColaboradores")
        Me.EditColaboradores.Name = "EditColaboradores"
        Me.EditColaboradores.BackColor = System.Drawing.Color.White
        Me.EditColaboradores.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'EditUtilizadores
        '
        resources.ApplyResources(Me.EditUtilizadores, "EditUtilizadores")
        Me.EditUtilizadores.Name = "EditUtilizadores"
        Me.EditUtilizadores.BackColor = System.Drawing.Color.White
        Me.EditUtilizadores.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'editSec
        '
        resources.ApplyResources(Me.editSec, "editSec")
        Me.editSec.Name = "editSec"
        Me.editSec.BackColor = System.Drawing.Color.White
        Me.editSec.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'AdicionarDestinatarioForm
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.UltraButton1)
        Me.Controls.Add(Me.UltraExplorerBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdicionarDestinatarioForm"
        Me.ShowInTaskbar = False
        Me.UltraExplorerBarContainerControl2.ResumeLayout(False)
        CType(Me.TreeResponsabilidades, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraExplorerBarContainerControl1.ResumeLayout(False)
        Me.UltraExplorerBarContainerControl3.ResumeLayout(False)
        CType(Me.TreeUtilizadores, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraExplorerBarContainerControl4.ResumeLayout(False)
        CType(Me.TreeSetores, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraExplorerBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraExplorerBar1.ResumeLayout(False)
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EditResp.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EditColaboradores.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EditUtilizadores.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.editSec.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
