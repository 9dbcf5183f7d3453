<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NotificationForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NotificationForm))
        Dim OptionsSpelling7 As DevExpress.XtraSpellChecker.OptionsSpelling = New DevExpress.XtraSpellChecker.OptionsSpelling()
        Dim OptionsSpelling8 As DevExpress.XtraSpellChecker.OptionsSpelling = New DevExpress.XtraSpellChecker.OptionsSpelling()
        Dim OptionsSpelling3 As DevExpress.XtraSpellChecker.OptionsSpelling = New DevExpress.XtraSpellChecker.OptionsSpelling()
        Dim OptionsSpelling4 As DevExpress.XtraSpellChecker.OptionsSpelling = New DevExpress.XtraSpellChecker.OptionsSpelling()
        Dim OptionsSpelling1 As DevExpress.XtraSpellChecker.OptionsSpelling = New DevExpress.XtraSpellChecker.OptionsSpelling()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.btnTemplate = New DevExpress.XtraEditors.SimpleButton()
        Me.btnAccounts = New DevExpress.XtraEditors.SimpleButton()
        Me.txtTemplateID = New RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit()
        Me.txtBarManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.btnDelete = New DevExpress.XtraBars.BarButtonItem()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.txtAccountID = New RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit()
        Me.MySearchlookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.btnSeeSuggestedContacts = New DevExpress.XtraEditors.SimpleButton()
        Me.grdAttachments = New DevExpress.XtraGrid.GridControl()
        Me.grdAttachmentsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.txtIDLingua = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.txtMessage = New DevExpress.XtraRichEdit.RichEditControl()
        Me.txtSpellChecker = New DevExpress.XtraSpellChecker.SpellChecker(Me.components)
        Me.txtSubject = New DevExpress.XtraEditors.TextEdit()
        Me.txtTo = New DevExpress.XtraEditors.TextEdit()
        Me.txtCC = New DevExpress.XtraEditors.TextEdit()
        Me.txtBCC = New DevExpress.XtraEditors.TextEdit()
        Me.btnAttachment = New DevExpress.XtraEditors.SimpleButton()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem8 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem9 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem10 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem11 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.contasEnvio = New DevExpress.XtraLayout.LayoutControlItem()
        Me.templatesMensagem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem16 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem12 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem13 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.txtPopupMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.txtImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.txtTemplateID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBarManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MySearchlookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdAttachments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdAttachmentsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIDLingua.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCC.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBCC.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.contasEnvio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.templatesMensagem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPopupMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.btnCancel)
        Me.LayoutControl1.Controls.Add(Me.btnSave)
        Me.LayoutControl1.Controls.Add(Me.btnTemplate)
        Me.LayoutControl1.Controls.Add(Me.btnAccounts)
        Me.LayoutControl1.Controls.Add(Me.txtTemplateID)
        Me.LayoutControl1.Controls.Add(Me.txtAccountID)
        Me.LayoutControl1.Controls.Add(Me.btnSeeSuggestedContacts)
        Me.LayoutControl1.Controls.Add(Me.grdAttachments)
        Me.LayoutControl1.Controls.Add(Me.txtIDLingua)
        Me.LayoutControl1.Controls.Add(Me.txtMessage)
        Me.LayoutControl1.Controls.Add(Me.txtSubject)
        Me.LayoutControl1.Controls.Add(Me.txtBCC)
        Me.LayoutControl1.Controls.Add(Me.txtCC)
        Me.LayoutControl1.Controls.Add(Me.txtTo)
        Me.LayoutControl1.Controls.Add(Me.btnAttachment)
        resources.ApplyResources(Me.LayoutControl1, "LayoutControl1")
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.ImageOptions.Image = CType(resources.GetObject("btnCancel.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.StyleController = Me.LayoutControl1
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.ImageOptions.Image = CType(resources.GetObject("btnSave.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.StyleController = Me.LayoutControl1
        '
        'btnTemplate
        '
        resources.ApplyResources(Me.btnTemplate, "btnTemplate")
        Me.btnTemplate.ImageOptions.Image = CType(resources.GetObject("btnTemplate.ImageOptions.Image"), System.Drawing.Image)
        Me.btnTemplate.Name = "btnTemplate"
        Me.btnTemplate.StyleController = Me.LayoutControl1
        '
        'btnAccounts
        '
        resources.ApplyResources(Me.btnAccounts, "btnAccounts")
        Me.btnAccounts.ImageOptions.Image = CType(resources.GetObject("btnAccounts.ImageOptions.Image"), System.Drawing.Image)
        Me.btnAccounts.Name = "btnAccounts"
        Me.btnAccounts.StyleController = Me.LayoutControl1
        '
        'txtTemplateID
        '
        resources.ApplyResources(Me.txtTemplateID, "txtTemplateID")
        Me.txtTemplateID.Atributo = Nothing
        Me.txtTemplateID.BError = Nothing
        Me.txtTemplateID.CampoObrigatorio = False
        Me.txtTemplateID.EmConsulta = False
        Me.txtTemplateID.EmPesquisa = False
        Me.txtTemplateID.Entidade = Nothing
        Me.txtTemplateID.EntradaId = ""
        Me.txtTemplateID.HasReloadOption = False
        Me.txtTemplateID.MenuManager = Me.txtBarManager
        Me.txtTemplateID.ModuleInput = ""
        Me.txtTemplateID.ModuleLinkAction = Global.Lanletia.GalveTor.Shared.Libraries.BUtils.enCorrelationLinkOptions.Opcional
        Me.txtTemplateID.ModuleModuloID = 0
        Me.txtTemplateID.ModuleName = Nothing
        Me.txtTemplateID.Name = "txtTemplateID"
        Me.txtTemplateID.Pesquisa = False
        Me.txtTemplateID.Properties.AdvancedModeOptions.Label = resources.GetString("txtTemplateID.Properties.AdvancedModeOptions.Label")
        Me.txtTemplateID.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("txtTemplateID.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.txtTemplateID.Properties.PopupView = Me.GridView1
        Me.txtTemplateID.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtTemplateID.State = True
        Me.txtTemplateID.StConnection = ""
        Me.txtTemplateID.StyleController = Me.LayoutControl1
        Me.txtTemplateID.TipoCampo = Global.RalraVan.CommonComponents.TpCampos.Texto
        Me.txtTemplateID.UtilizadorId = 0
        Me.txtTemplateID.ValorDefeito = Nothing
        Me.txtTemplateID.Value = Nothing
        '
        'txtBarManager
        '
        Me.txtBarManager.DockControls.Add(Me.barDockControlTop)
        Me.txtBarManager.DockControls.Add(Me.barDockControlBottom)
        Me.txtBarManager.DockControls.Add(Me.barDockControlLeft)
        Me.txtBarManager.DockControls.Add(Me.barDockControlRight)
        Me.txtBarManager.Form = Me
        Me.txtBarManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.btnDelete})
        Me.txtBarManager.MaxItemId = 1
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        resources.ApplyResources(Me.barDockControlTop, "barDockControlTop")
        Me.barDockControlTop.Manager = Me.txtBarManager
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        resources.ApplyResources(Me.barDockControlBottom, "barDockControlBottom")
        Me.barDockControlBottom.Manager = Me.txtBarManager
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        resources.ApplyResources(Me.barDockControlLeft, "barDockControlLeft")
        Me.barDockControlLeft.Manager = Me.txtBarManager
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        resources.ApplyResources(Me.barDockControlRight, "barDockControlRight")
        Me.barDockControlRight.Manager = Me.txtBarManager
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Id = 0
        Me.btnDelete.ImageOptions.Image = CType(resources.GetObject("btnDelete.ImageOptions.Image"), System.Drawing.Image)
        Me.btnDelete.ImageOptions.LargeImage = CType(resources.GetObject("btnDelete.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.btnDelete.Name = "btnDelete"
        '
        'GridView1
        '
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'txtAccountID
        '
        resources.ApplyResources(Me.txtAccountID, "txtAccountID")
        Me.txtAccountID.Atributo = Nothing
        Me.txtAccountID.BError = Nothing
        Me.txtAccountID.CampoObrigatorio = False
        Me.txtAccountID.EmConsulta = False
        Me.txtAccountID.EmPesquisa = False
        Me.txtAccountID.Entidade = Nothing
        Me.txtAccountID.EntradaId = ""
        Me.txtAccountID.HasReloadOption = False
        Me.txtAccountID.MenuManager = Me.txtBarManager
        Me.txtAccountID.ModuleInput = ""
        Me.txtAccountID.ModuleLinkAction = Global.Lanletia.GalveTor.Shared.Libraries.BUtils.enCorrelationLinkOptions.Opcional
        Me.txtAccountID.ModuleModuloID = 0
        Me.txtAccountID.ModuleName = Nothing
        Me.txtAccountID.Name = "txtAccountID"
        Me.txtAccountID.Pesquisa = False
        Me.txtAccountID.Properties.AdvancedModeOptions.Label = resources.GetString("txtAccountID.Properties.AdvancedModeOptions.Label")
        Me.txtAccountID.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("txtAccountID.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.txtAccountID.Properties.PopupView = Me.MySearchlookUpEdit1View
        Me.txtAccountID.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtAccountID.State = True
        Me.txtAccountID.StConnection = ""
        Me.txtAccountID.StyleController = Me.LayoutControl1
        Me.txtAccountID.TipoCampo = Global.RalraVan.CommonComponents.TpCampos.Texto
        Me.txtAccountID.UtilizadorId = 0
        Me.txtAccountID.ValorDefeito = Nothing
        Me.txtAccountID.Value = Nothing
        '
        'MySearchlookUpEdit1View
        '
        Me.MySearchlookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.MySearchlookUpEdit1View.Name = "MySearchlookUpEdit1View"
        Me.MySearchlookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.MySearchlookUpEdit1View.OptionsView.ShowGroupPanel = False
        '
        'btnSeeSuggestedContacts
        '
        resources.ApplyResources(Me.btnSeeSuggestedContacts, "btnSeeSuggestedContacts")
        Me.btnSeeSuggestedContacts.ImageOptions.Image = CType(resources.GetObject("btnSeeSuggestedContacts.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSeeSuggestedContacts.Name = "btnSeeSuggestedContacts"
        Me.btnSeeSuggestedContacts.StyleController = Me.LayoutControl1
        '
        'grdAttachments
        '
        resources.ApplyResources(Me.grdAttachments, "grdAttachments")
        Me.grdAttachments.MainView = Me.grdAttachmentsView
        Me.grdAttachments.Name = "grdAttachments"
        Me.grdAttachments.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdAttachmentsView})
        '
        'grdAttachmentsView
        '
        Me.grdAttachmentsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colName})
        Me.grdAttachmentsView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus
        Me.grdAttachmentsView.GridControl = Me.grdAttachments
        Me.grdAttachmentsView.Name = "grdAttachmentsView"
        Me.grdAttachmentsView.OptionsBehavior.Editable = False
        Me.grdAttachmentsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.grdAttachmentsView.OptionsView.RowAutoHeight = True
        Me.grdAttachmentsView.OptionsView.ShowGroupPanel = False
        Me.grdAttachmentsView.OptionsView.ShowIndicator = False
        Me.grdAttachmentsView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        '
        'colName
        '
        resources.ApplyResources(Me.colName, "colName")
        Me.colName.FieldName = "Name"
        Me.colName.Name = "colName"
        '
        'txtIDLingua
        '
        resources.ApplyResources(Me.txtIDLingua, "txtIDLingua")
        Me.txtIDLingua.MenuManager = Me.txtBarManager
        Me.txtIDLingua.Name = "txtIDLingua"
        Me.txtIDLingua.Properties.AdvancedModeOptions.Label = resources.GetString("txtIDLingua.Properties.AdvancedModeOptions.Label")
        Me.txtIDLingua.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("txtIDLingua.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.txtIDLingua.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtIDLingua.StyleController = Me.LayoutControl1
        '
        'txtMessage
        '
        resources.ApplyResources(Me.txtMessage, "txtMessage")
        Me.txtMessage.MenuManager = Me.txtBarManager
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Options.HorizontalRuler.ShowLeftIndent = False
        Me.txtMessage.Options.HorizontalRuler.ShowRightIndent = False
        Me.txtMessage.Options.HorizontalRuler.ShowTabs = False
        Me.txtMessage.Options.HorizontalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
        Me.txtMessage.Options.VerticalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
        Me.txtMessage.SpellChecker = Me.txtSpellChecker
        Me.txtSpellChecker.SetSpellCheckerOptions(Me.txtMessage, OptionsSpelling7)
        Me.txtMessage.Views.DraftView.Padding = New DevExpress.Portable.PortablePadding(15, 0, 0, 0)
        Me.txtSpellChecker.Culture = New System.Globalization.CultureInfo("pt-PT")
        Me.txtSpellChecker.ParentContainer = Nothing
        '
        'txtSubject
        '
        resources.ApplyResources(Me.txtSubject, "txtSubject")
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Properties.AdvancedModeOptions.Label = resources.GetString("txtSubject.Properties.AdvancedModeOptions.Label")
        Me.txtSubject.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtSpellChecker.SetShowSpellCheckMenu(Me.txtSubject, True)
        Me.txtSpellChecker.SetSpellCheckerOptions(Me.txtSubject, OptionsSpelling8)
        Me.txtSubject.StyleController = Me.LayoutControl1
        '
        'txtTo
        '
        resources.ApplyResources(Me.txtTo, "txtTo")
        Me.txtTo.Name = "txtTo"
        Me.txtTo.Properties.AdvancedModeOptions.Label = resources.GetString("txtTo.Properties.AdvancedModeOptions.Label")
        Me.txtTo.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtSpellChecker.SetShowSpellCheckMenu(Me.txtTo, True)
        Me.txtSpellChecker.SetSpellCheckerOptions(Me.txtTo, OptionsSpelling3)
        Me.txtTo.StyleController = Me.LayoutControl1
        '
        'txtCC
        '
        resources.ApplyResources(Me.txtCC, "txtCC")
        Me.txtCC.Name = "txtCC"
        Me.txtCC.Properties.AdvancedModeOptions.Label = resources.GetString("txtCC.Properties.AdvancedModeOptions.Label")
        Me.txtCC.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtSpellChecker.SetShowSpellCheckMenu(Me.txtCC, True)
        Me.txtSpellChecker.SetSpellCheckerOptions(Me.txtCC, OptionsSpelling4)
        Me.txtCC.StyleController = Me.LayoutControl1
        '
        'txtBCC
        '
        resources.ApplyResources(Me.txtBCC, "txtBCC")
        Me.txtBCC.Name = "txtBCC"
        Me.txtBCC.Properties.AdvancedModeOptions.Label = resources.GetString("txtBCC.Properties.AdvancedModeOptions.Label")
        Me.txtBCC.Properties.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.txtSpellChecker.SetShowSpellCheckMenu(Me.txtBCC, True)
        Me.txtSpellChecker.SetSpellCheckerOptions(Me.txtBCC, OptionsSpelling1)
        Me.txtBCC.StyleController = Me.LayoutControl1
        '
        'btnAttachment
        '
        resources.ApplyResources(Me.btnAttachment, "btnAttachment")
        Me.btnAttachment.ImageOptions.Image = CType(resources.GetObject("btnAttachment.ImageOptions.Image"), System.Drawing.Image)
        Me.btnAttachment.Name = "btnAttachment"
        Me.btnAttachment.StyleController = Me.LayoutControl1
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem7, Me.LayoutControlItem5, Me.LayoutControlItem6, Me.LayoutControlItem4, Me.LayoutControlItem8, Me.LayoutControlItem9, Me.LayoutControlItem10, Me.LayoutControlItem11, Me.LayoutControlItem2, Me.contasEnvio, Me.templatesMensagem, Me.EmptySpaceItem1, Me.LayoutControlItem16, Me.LayoutControlItem12, Me.LayoutControlItem13})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(2047, 706)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.txtMessage
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 156)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(2027, 490)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.grdAttachments
        Me.LayoutControlItem7.Location = New System.Drawing.Point(1804, 0)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(223, 116)
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem7.TextVisible = False
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.txtIDLingua
        Me.LayoutControlItem5.Location = New System.Drawing.Point(1601, 76)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(203, 40)
        resources.ApplyResources(Me.LayoutControlItem5, "LayoutControlItem5")
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem5.TextVisible = False
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.txtCC
        Me.LayoutControlItem6.Location = New System.Drawing.Point(0, 40)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(1601, 38)
        resources.ApplyResources(Me.LayoutControlItem6, "LayoutControlItem6")
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem6.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.txtBCC
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 78)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(1601, 38)
        resources.ApplyResources(Me.LayoutControlItem4, "LayoutControlItem4")
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = False
        '
        'LayoutControlItem8
        '
        Me.LayoutControlItem8.Control = Me.txtTo
        Me.LayoutControlItem8.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem8.Name = "LayoutControlItem8"
        Me.LayoutControlItem8.Size = New System.Drawing.Size(1559, 40)
        resources.ApplyResources(Me.LayoutControlItem8, "LayoutControlItem8")
        Me.LayoutControlItem8.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem8.TextVisible = False
        '
        'LayoutControlItem9
        '
        Me.LayoutControlItem9.Control = Me.btnSeeSuggestedContacts
        Me.LayoutControlItem9.Location = New System.Drawing.Point(1559, 0)
        Me.LayoutControlItem9.Name = "LayoutControlItem9"
        Me.LayoutControlItem9.Size = New System.Drawing.Size(42, 40)
        Me.LayoutControlItem9.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem9.TextVisible = False
        '
        'LayoutControlItem10
        '
        Me.LayoutControlItem10.Control = Me.txtAccountID
        Me.LayoutControlItem10.Location = New System.Drawing.Point(1601, 0)
        Me.LayoutControlItem10.Name = "LayoutControlItem10"
        Me.LayoutControlItem10.Size = New System.Drawing.Size(203, 38)
        resources.ApplyResources(Me.LayoutControlItem10, "LayoutControlItem10")
        Me.LayoutControlItem10.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem10.TextVisible = False
        '
        'LayoutControlItem11
        '
        Me.LayoutControlItem11.Control = Me.txtTemplateID
        Me.LayoutControlItem11.Location = New System.Drawing.Point(1601, 38)
        Me.LayoutControlItem11.Name = "LayoutControlItem11"
        Me.LayoutControlItem11.Size = New System.Drawing.Size(203, 38)
        resources.ApplyResources(Me.LayoutControlItem11, "LayoutControlItem11")
        Me.LayoutControlItem11.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem11.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.txtSubject
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 116)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(1804, 40)
        resources.ApplyResources(Me.LayoutControlItem2, "LayoutControlItem2")
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'contasEnvio
        '
        Me.contasEnvio.Control = Me.btnAccounts
        Me.contasEnvio.Location = New System.Drawing.Point(0, 646)
        Me.contasEnvio.Name = "contasEnvio"
        Me.contasEnvio.Size = New System.Drawing.Size(164, 40)
        Me.contasEnvio.TextSize = New System.Drawing.Size(0, 0)
        Me.contasEnvio.TextVisible = False
        '
        'templatesMensagem
        '
        Me.templatesMensagem.Control = Me.btnTemplate
        Me.templatesMensagem.Location = New System.Drawing.Point(164, 646)
        Me.templatesMensagem.Name = "templatesMensagem"
        Me.templatesMensagem.Size = New System.Drawing.Size(190, 40)
        Me.templatesMensagem.TextSize = New System.Drawing.Size(0, 0)
        Me.templatesMensagem.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(354, 646)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(1353, 40)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem16
        '
        Me.LayoutControlItem16.Control = Me.btnSave
        Me.LayoutControlItem16.Location = New System.Drawing.Point(1707, 646)
        Me.LayoutControlItem16.Name = "LayoutControlItem16"
        Me.LayoutControlItem16.Size = New System.Drawing.Size(156, 40)
        Me.LayoutControlItem16.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem16.TextVisible = False
        '
        'LayoutControlItem12
        '
        Me.LayoutControlItem12.Control = Me.btnCancel
        Me.LayoutControlItem12.Location = New System.Drawing.Point(1863, 646)
        Me.LayoutControlItem12.Name = "LayoutControlItem12"
        Me.LayoutControlItem12.Size = New System.Drawing.Size(164, 40)
        Me.LayoutControlItem12.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem12.TextVisible = False
        '
        'LayoutControlItem13
        '
        Me.LayoutControlItem13.Control = Me.btnAttachment
        resources.ApplyResources(Me.LayoutControlItem13, "LayoutControlItem13")
        Me.LayoutControlItem13.Location = New System.Drawing.Point(1804, 116)
        Me.LayoutControlItem13.Name = "LayoutControlItem13"
        Me.LayoutControlItem13.Size = New System.Drawing.Size(223, 40)
        Me.LayoutControlItem13.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem13.TextVisible = False
        '
        'txtPopupMenu
        '
        Me.txtPopupMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btnDelete)})
        Me.txtPopupMenu.Manager = Me.txtBarManager
        Me.txtPopupMenu.Name = "txtPopupMenu"
        '
        'txtImageCollection
        '
        Me.txtImageCollection.ImageStream = CType(resources.GetObject("txtImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.txtImageCollection.InsertGalleryImage("delete_16x16.png", "images/edit/delete_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/edit/delete_16x16.png"), 0)
        Me.txtImageCollection.Images.SetKeyName(0, "delete_16x16.png")
        '
        'NotificationForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LayoutControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.ShowIcon = False
        Me.Name = "NotificationForm"
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.txtTemplateID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBarManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MySearchlookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdAttachments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdAttachmentsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIDLingua.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCC.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBCC.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.contasEnvio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.templatesMensagem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPopupMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtSubject As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtTo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtCC As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtMessage As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents txtSpellChecker As DevExpress.XtraSpellChecker.SpellChecker
    Friend WithEvents grdAttachments As DevExpress.XtraGrid.GridControl
    Friend WithEvents grdAttachmentsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents txtBCC As DevExpress.XtraEditors.TextEdit
    Friend WithEvents colName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents txtBarManager As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents btnDelete As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents txtPopupMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents btnAccounts As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtImageCollection As DevExpress.Utils.ImageCollection
    Friend WithEvents btnTemplate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSeeSuggestedContacts As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtAccountID As ComponentesVisuais.MySearchlookUpEdit
    Friend WithEvents MySearchlookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents txtTemplateID As ComponentesVisuais.MySearchlookUpEdit
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents txtIDLingua As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem8 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem9 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem10 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem11 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents contasEnvio As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents templatesMensagem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem16 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem12 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents btnAttachment As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem13 As DevExpress.XtraLayout.LayoutControlItem
End Class
